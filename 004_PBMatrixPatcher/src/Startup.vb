''' <summary>
''' Holds process-wide start settings that the save code reads and updates: the start mode, server
''' domain, project and file paths, and the local IP. It also offers a helper that brings the main
''' window to the foreground.
''' </summary>
Module Startup

    Public Enum StartModes
        None
        Create
        Edit
        Info
        Copy
    End Enum

    ''' <summary>
    ''' -1 is the starting value; PBStartDomain is passed unchanged to AutoInitializeTCP when
    ''' connecting.
    ''' </summary>
    Public PBStartDomain As Integer = -1
    Public PBStartProjectPath As String = ""
    Public PBStartFilePath As String = ""
    Public PBLocalIP As String = ""
    Public StartMode As StartModes = StartModes.None
    Public LocalIP As System.Net.IPAddress

    Public Sub SetFocusToMain()
        ' The window is found by Main's current title text, so this depends on Main.Text being up
        ' to date. The 200 ms sleep blocks the calling thread.
        SendKeysToWindow.SetForegroundWindow(SendKeysToWindow.FindWindow(Nothing, Main.Text))
        Main.Invalidate()
        System.Threading.Thread.Sleep(200)
    End Sub

End Module
