''' <summary>
''' Panel planszy i jej pól, rysowany z podwójnym buforowaniem, żeby nie migał.
''' </summary>
Public Class DoubleBufferPanel
    Inherits Panel

    Public Sub New()
        Me.DoubleBuffered = True
    End Sub
End Class
