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
                    resourceMan = New Global.System.Resources.ResourceManager("WelmeZo.Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        Friend ReadOnly Property BG() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("BG"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property BG_wide() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("BG_wide"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Batching() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Batching"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property refresh() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("refresh"), Global.System.Drawing.Bitmap)
            End Get
        End Property

    End Module

End Namespace
