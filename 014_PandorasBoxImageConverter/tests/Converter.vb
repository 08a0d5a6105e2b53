Imports System.Reflection

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' The program as it runs: its main form (the default instance that the settings module and the export
''' dialogs use), started on a settings file, with its message boxes recorded and closed and its file
''' dialogs answered.
''' </summary>
Friend Module Converter

    Public Const SettingsFile As String = "ImageConverterSettings.dat"
    Public ReadOnly Messages As New List(Of String)
    ''' <summary>
    ''' The file name the next file dialog is answered with, as typed into its name box (Nothing: none
    ''' is awaited).
    ''' </summary>
    Public DialogAnswer As String
    Private WithEvents answerer As Timer
    Private running As Main

    ''' <summary>
    ''' Shows the main form on these settings (Nothing: on none, or on the file as it is if kept) and waits
    ''' until it is shown.
    ''' </summary>
    Function Start(Optional ByVal settings As String() = Nothing, Optional ByVal keep As Boolean = False) As Main
        If settings IsNot Nothing Then
            File.WriteAllText(SettingsFile, String.Join(vbLf, settings) & vbLf, Text.Encoding.Unicode)
        ElseIf Not keep Then
            File.Delete(SettingsFile)
        End If
        Messages.Clear()
        If answerer Is Nothing Then
            answerer = New Timer With {.Interval = 100}
            answerer.Start()
        End If
        Dim m As Main = Global.PandorasBoxImageConverter.My.MyProject.Forms.Main
        running = m
        Dim shown As Boolean = False
        AddHandler m.Shown, Sub() shown = True
        m.Show()
        Pump(Function() shown)
        Return m
    End Function

    ''' <summary>
    ''' Closes the main form (which saves the settings) and every other form, and removes the settings file.
    ''' </summary>
    Sub Finish()
        Dim m As Main = running
        If m Is Nothing Then Return
        running = Nothing
        For Each f As Form In Application.OpenForms.Cast(Of Form).Where(Function(x) x IsNot m).ToArray()
            f.Dispose()
        Next
        Global.PandorasBoxImageConverter.My.MyProject.Forms.ExportAviDialog = Nothing
        Global.PandorasBoxImageConverter.My.MyProject.Forms.ExportMpegDialog = Nothing
        If Not m.IsDisposed Then m.Close()
        Pump(Function() m.IsDisposed)
        File.Delete(SettingsFile)
    End Sub

    Sub Pump(ByVal done As Func(Of Boolean), Optional ByVal seconds As Integer = 60)
        Dim until As DateTime = Now.AddSeconds(seconds)
        Do Until done() OrElse Now > until
            Application.DoEvents()
            Threading.Thread.Sleep(10)
        Loop
        Assert.True(done(), "timed out")
    End Sub

    Sub Idle(ByVal milliseconds As Integer)
        Dim until As DateTime = Now.AddMilliseconds(milliseconds)
        Do Until Now > until
            Application.DoEvents()
            Threading.Thread.Sleep(10)
        Loop
    End Sub

    ''' <summary>
    ''' The width of a picture file, 0 while it can't be read.
    ''' </summary>
    Function WidthOf(ByVal file As String) As Integer
        Try
            Using image As Image = Image.FromFile(file)
                Return image.Width
            End Using
        Catch ex As Exception
            Return 0
        End Try
    End Function

    Sub Wait(ByVal message As String, Optional ByVal seconds As Integer = 60)
        Pump(Function() Messages.Contains(message), seconds)
    End Sub

    Private Sub answerer_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles answerer.Tick
        For Each f As Form In Application.OpenForms.Cast(Of Form).ToArray()
            Dim text As FieldInfo = f.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)
            If text IsNot Nothing Then
                Messages.Add(CStr(text.GetValue(f)))
                f.Close()
            End If
            Dim name As Label = f.Controls.OfType(Of Label)().FirstOrDefault(Function(l) l.Text = "File name:")
            If DialogAnswer IsNot Nothing AndAlso name IsNot Nothing Then
                f.Controls.OfType(Of ComboBox)().First(Function(c) c.Top = name.Top).Text = DialogAnswer
                DialogAnswer = Nothing
                f.Controls.OfType(Of Button)().First(Function(b) b.Top = name.Top).PerformClick()
            End If
        Next
    End Sub

    ''' <summary>
    ''' The 24 lines of the settings file, in the order LoadSettings reads them; threads 0 is one thread.
    ''' </summary>
    Function Settings(ByVal input As String, ByVal output As String, ByVal format As String, Optional ByVal threads As Integer = 0,
                      Optional ByVal subFolders As Boolean = False, Optional ByVal overwrite As Boolean = False,
                      Optional ByVal closeAfter As Boolean = False, Optional ByVal oddOnly As Boolean = False) As String()
        Return {"", input, output, "False", subFolders, "False", oddOnly, "False", threads > 0, Math.Max(threads, 2), overwrite,
                closeAfter, format, "False", "0", "0", "0", "False", "False", "False", "1024", "1024", "HighQualityBilinear", "HighQuality"}.Select(Function(v) CStr(v)).ToArray()
    End Function

    Function Folder(ParamArray subFolders As String()) As String
        Dim root As String = Path.Combine(Path.GetTempPath(), "pbic-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(root)
        For Each s As String In subFolders
            Directory.CreateDirectory(Path.Combine(root, s))
        Next
        Return root
    End Function

    ''' <summary>
    ''' A w x h picture whose red rises to the right and blue downwards (shade sets green); with alpha, its
    ''' right half is half transparent. Saved by its extension as PNG, 24-bit BMP, JPEG or GIF.
    ''' </summary>
    Function Picture(ByVal file As String, ByVal w As Integer, ByVal h As Integer, Optional ByVal alpha As Boolean = False, Optional ByVal shade As Integer = 0) As Bitmap
        Dim b As New Bitmap(w, h, If(alpha, Imaging.PixelFormat.Format32bppArgb, Imaging.PixelFormat.Format24bppRgb))
        For y As Integer = 0 To h - 1
            For x As Integer = 0 To w - 1
                b.SetPixel(x, y, Color.FromArgb(If(alpha And x >= w \ 2, 128, 255), x * 255 \ w, shade, y * 255 \ h))
            Next
        Next
        If file IsNot Nothing Then
            Dim formats As New Dictionary(Of String, Imaging.ImageFormat) From {{".png", Imaging.ImageFormat.Png}, {".bmp", Imaging.ImageFormat.Bmp}, {".jpg", Imaging.ImageFormat.Jpeg}, {".gif", Imaging.ImageFormat.Gif}}
            b.Save(file, formats(Path.GetExtension(file)))
        End If
        Return b
    End Function

    ''' <summary>
    ''' ffprobe's width, height, pixel format and frame count of a video's first stream, as "w,h,format,n".
    ''' </summary>
    Function Probe(ByVal file As String) As String
        Return Run("ffprobe", "-v error -count_frames -select_streams v:0 -show_entries stream=width,height,pix_fmt,nb_read_frames -of csv=p=0 """ & file & """").Trim().TrimEnd(","c)
    End Function

    ''' <summary>
    ''' The mean brightness (0-255) of a video's first frame.
    ''' </summary>
    Function FirstFrameBrightness(ByVal file As String) As Integer
        Dim p As Process = Process.Start(New ProcessStartInfo("ffmpeg", "-v error -i """ & file & """ -frames:v 1 -vf scale=1:1 -f rawvideo -pix_fmt gray -") With {.UseShellExecute = False, .RedirectStandardOutput = True})
        Dim value As Integer = p.StandardOutput.BaseStream.ReadByte()
        p.WaitForExit()
        Return value
    End Function

    Private Function Run(ByVal program As String, ByVal arguments As String) As String
        Dim p As Process = Process.Start(New ProcessStartInfo(program, arguments) With {.UseShellExecute = False, .RedirectStandardOutput = True})
        Dim text As String = p.StandardOutput.ReadToEnd()
        p.WaitForExit()
        Return text
    End Function

End Module
