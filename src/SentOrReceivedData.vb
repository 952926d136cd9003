''' <summary>
''' Bajty odebrane przez gniazdo w GraSieciowa.
''' </summary>
Public Structure SentOrReceivedData
    Public ActualBytes As Byte()
End Structure
