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
                    resourceMan = New Global.System.Resources.ResourceManager("PB_Matrix_Patcher.Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        Friend ReadOnly Property arrow() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("arrow"), Global.System.Drawing.Bitmap)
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

        Friend ReadOnly Property rotate() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("rotate"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property scale() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("scale"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property hand() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("hand"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property patch() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("patch"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property add_array() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("add_array"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property V_CENTER() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("V_CENTER"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property H_CENTER() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("H_CENTER"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property LEFT() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("LEFT"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property RIGHT() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("RIGHT"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property TOP() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("TOP"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property BOTTOM() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("BOTTOM"), Global.System.Drawing.Bitmap)
            End Get
        End Property

    End Module
End Namespace
