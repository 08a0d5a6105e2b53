Namespace My.Resources

    ''' <summary>
    ''' The images of My Project/Resources.resx, read through one ResourceManager.
    ''' </summary>
    <Global.Microsoft.VisualBasic.HideModuleName()>
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If resourceMan Is Nothing Then
                    resourceMan = New Global.System.Resources.ResourceManager("PandorasBoxSplitter.Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        Friend ReadOnly Property BG() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("BG"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property _stop() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("_stop"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property pause() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("pause"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property play() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("play"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property add() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("add"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property move() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("move"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property hand() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("hand"), Global.System.Drawing.Bitmap)
            End Get
        End Property

    End Module

End Namespace
