Namespace My.Resources
    ''' <summary>
    ''' The program's own resources: the icon App and the toolbar image mFileProj.
    ''' </summary>
    Friend Module Resources
        Private resourceMan As Global.System.Resources.ResourceManager

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If resourceMan Is Nothing Then
                    resourceMan = New Global.System.Resources.ResourceManager("GALNEVIA.Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property
        Friend ReadOnly Property App() As System.Drawing.Icon
            Get
                Return CType(ResourceManager.GetObject("App"), System.Drawing.Icon)
            End Get
        End Property
        Friend ReadOnly Property mFileProj() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("mFileProj"), System.Drawing.Bitmap)
            End Get
        End Property
    End Module
End Namespace
