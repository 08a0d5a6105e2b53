Imports System.Reflection
Imports System.Threading

' One UI thread for the whole assembly: the settings module and the AVI dialog reach the main window
' through its default instance (My.Forms), which belongs to the thread that made it.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' The running program for the tests: Main shown the way it starts (default instance, in a working
''' folder of its own, where it keeps its settings), the user's answers to its dialogs, and fisheye
''' images with known points.
''' </summary>
Friend Module Converter
    Private invoker As Control
    Private ReadOnly started As New ManualResetEvent(False)
    Private ReadOnly answers As New Queue(Of String)
    Private answerTimer As System.Windows.Forms.Timer
    Private ReadOnly seen As New Dictionary(Of Form, Integer)
    Public ReadOnly Answered As New List(Of String)
    Public ReadOnly WorkDir As String = Path.Combine(Path.GetTempPath(), "welmezo-" & Guid.NewGuid().ToString("N"))

    ''' <summary>
    ''' The default instance of the UI thread (My.Forms keeps one per thread): read it inside Ui only.
    ''' </summary>
    Public ReadOnly Property M As Main
        Get
            Return WelmeZo.My.MyProject.Forms.Main
        End Get
    End Property

    ''' <summary>
    ''' Runs the action on the UI thread, with Main shown (again, after it was closed: a new start).
    ''' </summary>
    Public Sub Ui(action As Action)
        SyncLock started
            If invoker Is Nothing Then
                ' The program starts in its own folder, beside its skin.
                Directory.CreateDirectory(Path.Combine(WorkDir, "PB_Dark"))
                IO.File.Copy(Path.Combine(Path.GetDirectoryName(GetType(Main).Assembly.Location), "PB_Dark", "PB_Dark.uis"), Path.Combine(WorkDir, "PB_Dark", "PB_Dark.uis"))
                Environment.CurrentDirectory = WorkDir
                Dim t As New Thread(Sub()
                                        invoker = New Control()
                                        invoker.CreateControl()
                                        started.Set()
                                        Application.Run()
                                    End Sub)
                t.IsBackground = True
                t.SetApartmentState(ApartmentState.STA)
                t.Start()
                started.WaitOne()
            End If
        End SyncLock
        Dim failure As Exception = Nothing
        invoker.Invoke(Sub()
                           Try
                               If Not M.Visible Then
                                   M.Show()
                                   Application.DoEvents()
                               End If
                               action()
                           Catch ex As Exception
                               failure = ex
                           End Try
                       End Sub)
        If failure IsNot Nothing Then Throw New Exception(failure.Message, failure)
    End Sub

    Public Function Ui(Of T)(f As Func(Of T)) As T
        Dim result As T
        Ui(Sub() result = f())
        Return result
    End Function

    ''' <summary>
    ''' Waits (outside the UI thread, which goes on running the program) until the condition holds.
    ''' </summary>
    Public Function WaitFor(condition As Func(Of Boolean), seconds As Integer) As Boolean
        Dim until As Date = Now.AddSeconds(seconds)
        Do Until Ui(condition)
            If Now > until Then Return False
            Thread.Sleep(100)
        Loop
        Return True
    End Function

    ''' <summary>
    ''' Answers the dialogs to come: a file dialog gets the next of the names, any other dialog its
    ''' OK button. What each message box said lands in Answered.
    ''' </summary>
    Public Sub Answer(ParamArray names() As String)
        Ui(Sub()
               answers.Clear()
               For Each n In names
                   answers.Enqueue(n)
               Next
               Answered.Clear()
               If answerTimer IsNot Nothing Then Return
               answerTimer = New System.Windows.Forms.Timer With {.Interval = 100}
               AddHandler answerTimer.Tick, AddressOf AnswerDialogs
               answerTimer.Start()
           End Sub)
    End Sub

    Private Sub AnswerDialogs(sender As Object, e As EventArgs)
        For Each f As Form In Application.OpenForms.Cast(Of Form).ToList()
            If Not f.Visible OrElse Not f.Modal Then Continue For
            Dim controls = All(f)
            ' Mono's file dialog draws thumbnails of the folder's images in a thread that holds a lock while
            ' it calls into the window, and Open or Save waits for that lock: the thread is stopped first
            ' (once the list is filled) and the dialog answered a few ticks later.
            Dim view As Control = controls.FirstOrDefault(Function(c) c.GetType().Name = "MWFFileView")
            Dim thumbs As Object = view?.GetType().GetField("thumbCreator", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(view)
            If view IsNot Nothing AndAlso thumbs Is Nothing AndAlso Not seen.ContainsKey(f) Then Continue For
            thumbs?.GetType().GetField("stopped", BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(thumbs, True)
            seen(f) = If(seen.ContainsKey(f), seen(f), 0) + 1
            If seen(f) < 3 Then Continue For
            Dim fileBox = controls.OfType(Of ComboBox).FirstOrDefault(Function(c) c.DropDownStyle = ComboBoxStyle.DropDown)
            Dim buttons = controls.OfType(Of Button).ToList()
            Dim ok As Button
            If fileBox IsNot Nothing AndAlso answers.Count > 0 Then
                fileBox.Text = answers.Dequeue()
                ok = buttons.FirstOrDefault(Function(b) b.Text.Contains("Save") OrElse b.Text.Contains("Open"))
            Else
                ok = buttons.FirstOrDefault(Function(b) b.Text.Replace("&", "") = "OK")
            End If
            If ok Is Nothing Then Continue For
            ' A message box keeps its text in a field of its own.
            Answered.AddRange(f.GetType().GetFields(BindingFlags.NonPublic Or BindingFlags.Instance).Where(Function(x) x.FieldType Is GetType(String)).Select(Function(x) CStr(x.GetValue(f))).Where(Function(s) Not String.IsNullOrEmpty(s)))
            ok.PerformClick()
        Next
    End Sub

    Private Function All(c As Control) As List(Of Control)
        Dim list As New List(Of Control)
        For Each child As Control In c.Controls
            list.Add(child)
            list.AddRange(All(child))
        Next
        Return list
    End Function

    ''' <summary>
    ''' Closes Main (it saves its settings) and lets the next Ui call start it again.
    ''' </summary>
    Public Sub Restart()
        Ui(Sub() M.Close())
    End Sub

    Public Function Field(Of T)(name As String) As T
        Return Ui(Function() CType(GetType(Main).GetField(name, BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(M), T))
    End Function

    Public Function NewFolder(name As String) As String
        Dim d As String = Path.Combine(WorkDir, name)
        Directory.CreateDirectory(d)
        Return d
    End Function

    ''' <summary>
    ''' A grey square fisheye image, size x size, with a dot (radius 4) of each colour at its longitude
    ''' (degrees) and distance from the centre (pixels). Longitude 0 is straight up from the centre;
    ''' it runs through the left (90), the bottom (180) and the right (270).
    ''' </summary>
    Public Function Dome(size As Integer, ParamArray dots() As (Lon As Double, R As Double, C As Color)) As Bitmap
        Dim b As New Bitmap(size, size, Imaging.PixelFormat.Format24bppRgb)
        Using g As Graphics = Graphics.FromImage(b)
            g.Clear(Color.FromArgb(64, 64, 64))
            For Each d In dots
                Dim a As Double = d.Lon * Math.PI / 180
                Dim x As Double = size / 2 - d.R * Math.Sin(a)
                Dim y As Double = size / 2 - d.R * Math.Cos(a)
                Using br As New SolidBrush(d.C)
                    g.FillEllipse(br, CSng(x - 4), CSng(y - 4), 8, 8)
                End Using
            Next
        End Using
        Return b
    End Function

    Public Function SaveDome(file As String, ParamArray dots() As (Lon As Double, R As Double, C As Color)) As String
        Using b As Bitmap = Dome(100, dots)
            b.Save(file, If(file.EndsWith(".gif"), Imaging.ImageFormat.Gif, Imaging.ImageFormat.Png))
        End Using
        Return file
    End Function

    ''' <summary>
    ''' Where a dome point lands in a width x height strip: x from its longitude, y from its distance
    ''' from the centre over the dome's radius (half the image height).
    ''' </summary>
    Public Function Lands(lon As Double, r As Double, domeSize As Integer, width As Integer, height As Integer) As Point
        Return New Point(CInt(Math.Round(lon / 360 * width)), CInt(Math.Round(r / (domeSize / 2) * height)))
    End Function

    Public Function IsColour(c As Color, expected As Color) As Boolean
        Return Math.Abs(CInt(c.R) - expected.R) < 60 AndAlso Math.Abs(CInt(c.G) - expected.G) < 60 AndAlso Math.Abs(CInt(c.B) - expected.B) < 60
    End Function
End Module
