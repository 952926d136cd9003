Namespace My.Resources

    '''<summary>
    '''  Obrazy z My Project/Resources.resx (lampka stanu połączenia w GraSieciowa).
    '''</summary>
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), Global.Microsoft.VisualBasic.HideModuleNameAttribute()> _
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If resourceMan Is Nothing Then
                    resourceMan = New Global.System.Resources.ResourceManager("Trojkaty_gra.Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        Friend ReadOnly Property ledCornerGray() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("ledCornerGray"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property ledCornerRed() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("ledCornerRed"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property ledCornerOrange() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("ledCornerOrange"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property ledCornerGreen() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("ledCornerGreen"), System.Drawing.Bitmap)
            End Get
        End Property
    End Module
End Namespace
