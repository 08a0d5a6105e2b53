Imports System.Runtime.InteropServices

''' <summary>
''' Magick.NET's native library (DPX here, PSD through the Graphics Mill stand-in) carries its own GLib
''' and fontconfig. Mono loads native libraries into the global symbol scope, where these copies clash
''' with those of GDI+ (libgdiplus): the process aborts, or GDI+ finds no fonts. Loaded first, with its
''' own symbols ahead of the global ones (RTLD_DEEPBIND), the library keeps to its copies.
''' </summary>
Module MagickNative

    <DllImport("libdl.so.2")>
    Private Function dlopen(ByVal fileName As String, ByVal flags As Integer) As IntPtr
    End Function

    Private Const RTLD_NOW As Integer = 2
    Private Const RTLD_DEEPBIND As Integer = 8

    Public Sub Load()
        If Environment.OSVersion.Platform <> PlatformID.Unix Then Exit Sub
        Dim arch As String = If(RuntimeInformation.ProcessArchitecture = Architecture.Arm64, "arm64", "x64")
        ' The library lies beside Magick.NET's assembly, where Mono looks for it.
        Dim folder As String = IO.Path.GetDirectoryName(GetType(ImageMagick.MagickImage).Assembly.Location)
        dlopen(IO.Path.Combine(folder, "libMagick.Native-Q8-" & arch & ".dll.so"), RTLD_NOW Or RTLD_DEEPBIND)
    End Sub

End Module
