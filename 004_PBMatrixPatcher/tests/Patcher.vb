Imports System.Reflection
Imports System.Threading

' Everything runs on one UI thread: the program's modules reach the main window through its default
' instance (My.Forms), which belongs to the thread that made it.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' The running program for the tests: Main shown once, on its own thread, plus the user's hand
''' (answering dialogs, mouse and keys) as the program's own handlers receive it.
''' </summary>
Friend Module Patcher
    Private invoker As Control
    Private ReadOnly started As New ManualResetEvent(False)
    Private ReadOnly answers As New Queue(Of String)
    Public Answered As New List(Of String)

    Public ReadOnly Property M As Main
        Get
            Return PB_Matrix_Patcher.My.MyProject.Forms.Main
        End Get
    End Property

    Public ReadOnly Property Library As String
        Get
            Return Path.Combine(Application.StartupPath, "data", "matrixtypes")
        End Get
    End Property

    ''' <summary>
    ''' Runs the action on the UI thread, where Main is shown the way the program starts it.
    ''' </summary>
    Public Sub Ui(action As Action)
        SyncLock started
            If invoker Is Nothing Then
                Dim t As New Thread(Sub()
                                        invoker = New Control()
                                        invoker.CreateControl()
                                        M.Show()
                                        Application.DoEvents()
                                        ' No media server for the tests unless one asks for it.
                                        Startup.PBLocalIP = "None"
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
                               action()
                           Catch ex As Exception
                               failure = ex
                           End Try
                       End Sub)
        If failure IsNot Nothing Then Throw New Exception(failure.Message, failure)
    End Sub

    ''' <summary>
    ''' Answers the dialogs the next call opens: a file dialog gets the next of the names, any other
    ''' dialog its OK (or Yes) button. The captions answered land in Answered.
    ''' </summary>
    Public Sub Answer(ParamArray names() As String)
        answers.Clear()
        For Each n In names
            answers.Enqueue(n)
        Next
        Answered.Clear()
        Dim timer As New System.Windows.Forms.Timer With {.Interval = 150}
        AddHandler timer.Tick, Sub()
                                   For Each f As Form In Application.OpenForms.Cast(Of Form).ToList()
                                       If f Is M OrElse Not f.Visible OrElse Not f.Modal Then Continue For
                                       Dim controls = All(f)
                                       Dim fileBox = controls.OfType(Of ComboBox).FirstOrDefault(Function(c) c.DropDownStyle = ComboBoxStyle.DropDown)
                                       Dim buttons = controls.OfType(Of Button).ToList()
                                       Dim ok As Button
                                       If fileBox IsNot Nothing AndAlso answers.Count > 0 Then
                                           fileBox.Text = answers.Dequeue()
                                           ok = buttons.FirstOrDefault(Function(b) b.Text.Contains("Save") OrElse b.Text.Contains("Open"))
                                       Else
                                           ok = buttons.FirstOrDefault(Function(b) b.Text.Replace("&", "") = "OK" OrElse b.Text.Replace("&", "") = "Yes")
                                       End If
                                       If ok Is Nothing Then Continue For
                                       Answered.Add(f.Text)
                                       ok.PerformClick()
                                   Next
                               End Sub
        timer.Start()
        answerTimer = timer
    End Sub
    Private answerTimer As System.Windows.Forms.Timer

    Public Sub EndAnswers()
        answerTimer.Stop()
        answerTimer.Dispose()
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
    ''' Raises a mouse event on the control (the form or Panel1) as Windows Forms does.
    ''' </summary>
    Public Sub Mouse(target As Control, kind As String, x As Integer, y As Integer, Optional button As MouseButtons = MouseButtons.Left)
        GetType(Control).GetMethod("OnMouse" & kind, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(target, {New MouseEventArgs(button, 1, x, y, 0)})
    End Sub

    Public Sub Key(keyData As Keys)
        GetType(Control).GetMethod("OnKeyDown", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(M, {New KeyEventArgs(keyData)})
    End Sub

    ''' <summary>
    ''' A fixture the way the editor makes one: IDs from 1 in steps of 3 (RGB), its images drawn as
    ''' the library draws them.
    ''' </summary>
    Public Function MakeFixture(name As String, w As Integer, h As Integer, isDmx As Boolean) As DMXFixture
        Dim f As New DMXFixture With {.Manufacturer = "Test", .Name = name, .IsDMXFixture = isDmx}
        f.Initialize(w, h, 1, 3, 0)
        f.Refresh(True, 7, True)
        f.DMXChannelCount = w * h * 3
        f.InitDrawingSizeWidth = w
        f.InitDrawingSizeHeight = h
        Return f
    End Function

    ''' <summary>
    ''' An empty patch of the given size at zoom 10, with the view at the origin.
    ''' </summary>
    Public Sub NewPatchOf(w As Integer, h As Integer)
        LoadPatchFile.CreateNewPatch()
        M.ResizePatch(w, h)
        M.numZoom.Value = 10
        M.Viewoffset = New PointF(0, 0)
        M.cmbView.SelectedIndex = 2
        M.cmbView.SelectedIndex = 0
        M.InputMode = Main.Inputmodes.selectItem
        M.InitUndoStack()
    End Sub

    ''' <summary>
    ''' Puts a copy of the fixture into the patch at the same cell in patch and map.
    ''' </summary>
    Public Function Place(f As DMXFixture, x As Single, y As Single) As DMXFixture
        Dim p As DMXFixture = CType(f.Clone(), DMXFixture)
        p.index = CStr(M.DMXPatchListindex)
        p.Position = New PointF(x, y)
        p.MapPosition = New PointF(x, y)
        M.DMXPatchList.Add(M.DMXPatchListindex, p)
        M.DMXPatchListindex += 1
        Return p
    End Function

    Public Sub SelectOnly(ParamArray fixtures() As DMXFixture)
        M.selectionCollection.Clear()
        For Each p In M.DMXPatchList.Values
            p.Selected = False
        Next
        For Each f In fixtures
            f.Selected = True
            M.selectionCollection.Add(f, f.index)
        Next
    End Sub

    Public Function TempFile(ext As String) As String
        Return Path.Combine(Path.GetTempPath(), "pbmp-" & Guid.NewGuid().ToString("N") & ext)
    End Function

    Public Function Lines(file As String) As String()
        Return IO.File.ReadAllText(file).Split({vbCrLf, vbLf}, StringSplitOptions.None)
    End Function

    ''' <summary>
    ''' A stand-in media server on a free loopback port, made the program's PB_AUTOMATION_PORT: the
    ''' command lines it receives land in received. Stop it when done.
    ''' </summary>
    Public Function MediaServer(received As List(Of String)) As Net.Sockets.TcpListener
        Dim server As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
        server.Start()
        Dim reader As New Thread(Sub()
                                     Try
                                         Do
                                             Using client = server.AcceptTcpClient(), r As New StreamReader(client.GetStream())
                                                 Dim line = r.ReadLine()
                                                 While line IsNot Nothing
                                                     SyncLock received
                                                         received.Add(line)
                                                     End SyncLock
                                                     line = r.ReadLine()
                                                 End While
                                             End Using
                                         Loop
                                     Catch ex As Exception
                                     End Try
                                 End Sub)
        reader.IsBackground = True
        reader.Start()
        Environment.SetEnvironmentVariable("PB_AUTOMATION_PORT", CStr(CType(server.LocalEndpoint, Net.IPEndPoint).Port))
        Return server
    End Function
End Module
