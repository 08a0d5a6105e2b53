Namespace My.Resources

    ''' <summary>
    ''' The images in My Project/Resources.resx.
    ''' </summary>
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    resourceMan = New Global.System.Resources.ResourceManager("PandorasBoxAlrinor3DDisto.Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        Friend ReadOnly Property Alrinor3DDisto() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Alrinor3DDisto"), Global.System.Drawing.Bitmap)
            End Get
        End Property

    End Module

End Namespace
