Partial Public Class Main
    Inherits Form


        ''' <summary>
        ''' When passed to Control.Invoke, wrap the array as New Object() {msg}; a bare String() is
        ''' spread into separate arguments.
        ''' </summary>
        Public Delegate Sub DoGuiUpdates(ByVal msg As String())

        ''' <summary>
        ''' Members take implicit values 0 to 21 in declaration order, matching the GDI+ Status
        ''' codes; reordering or inserting a member breaks that match.
        ''' </summary>
        Private Enum Status
            OK 'Method call was successful
            GenericError 'Generic method call error
            InvalidParameter 'One of the arguments passed to the method was not valid
            OutOfMemory 'The operating system is out of memory; this error might also means that GDI+ has temporarily disallowed a JPEG operation (due to image alteration restrictions)
            ObjectBusy 'One of the arguments in the call is already in use
            InsufficientBuffer 'A buffer is not large enough
            NotImplemented 'The method is not implemented
            Win32Error 'The method generated a Microsoft Win32 error
            WrongState 'The object is in an invalid state to satisfy the API call
            Aborted 'The method was aborted
            FileNotFound 'The specified image file or metafile cannot be found
            ValueOverflow 'The method produced a numeric overflow
            AccessDenied 'A write operation is not allowed on the specified file
            UnknownImageFormat  'The specified image file format is not known
            FontFamilyNotFound 'The specified font family cannot be found. Either the font family name is incorrect or the font family is not installed.
            FontStyleNotFound 'The specified style is not available for specified font
            NotTrueTypeFont 'The font retrieved is not a TrueType font
            UnsupportedGdiplusVersion 'The installed GDI+ version is incompatible
            GdiplusNotInitialized 'The GDI+ API is not in an initialized state; call GdiplusStartup first
            PropertyNotFound 'The specified property does not exist in the image
            PropertyNotSupported 'The specified property is not supported; only tags and properties supported by GDI+ can be retrieved.
            ProfileNotFound 'The color profile required to save an image in CMYK format was not found
        End Enum
End Class
