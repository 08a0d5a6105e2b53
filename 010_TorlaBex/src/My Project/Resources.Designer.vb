Namespace My.Resources

    ''' <summary>
    ''' The images of My Project/Resources.resx: tool cursors, brush and network-state images, the
    ''' default texture and the splash logos.
    ''' </summary>
    <Global.Microsoft.VisualBasic.HideModuleName()>
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If resourceMan Is Nothing Then
                    resourceMan = New Global.System.Resources.ResourceManager("TorlaBex.Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        Friend ReadOnly Property Grid() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Grid"), Global.System.Drawing.Bitmap)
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

        Friend ReadOnly Property move() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("move"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property marker() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("marker"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property marker_target() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("marker_target"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property zoom() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("zoom"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property hand() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("hand"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property paintbrush() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("paintbrush"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property fill() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("fill"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property rubber() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("rubber"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property softcircle() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("softcircle"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property hardcircle() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("hardcircle"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property hardsquare() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("hardsquare"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property softsquare() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("softsquare"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property connected() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("connected"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property waiting() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("waiting"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property none() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("none"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property sellaza() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("sellaza"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property PB() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("PB"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property refresh() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("refresh"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property ProjectorLocation() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("ProjectorLocation"), Global.System.Drawing.Bitmap)
            End Get
        End Property

    End Module

End Namespace
