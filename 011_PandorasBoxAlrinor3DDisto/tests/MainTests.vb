Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Reflection
Imports System.Threading

''' <summary>
''' The jobs of the main window, clicked through its own handlers; the instrument is the stand-in on a
''' pseudo-terminal (it stands 2 m, 1.5 m and 1.2 m from the walls behind it, to its right and below it, in a room
''' of 8 x 6 x 3 m, and starts pointing at (6, 0, 0)).
''' </summary>
Public Class MainTests
    Implements IClassFixture(Of Window)

    Private ReadOnly f As Main

    Public Sub New(ByVal window As Window)
        f = window.F
    End Sub

    <Fact>
    Public Sub ConnectMeasureDisconnect()
        Using instrument As New Instrument()
            Connect(f, instrument)
            Try
                Assert.Equal("Disconnect", f.btnConnect.Text)
                Measure(f, "6.000", "0.000", "0.000")
                Assert.Equal("0.000", f.lblPan.Text)

                f.btnConnect.PerformClick()
                Assert.Equal("Connect", f.btnConnect.Text)
                f.btnXYZ.PerformClick()
                Wait(Function() False, 500)
                Assert.Single(instrument.Log().Where(Function(l) l.StartsWith("> MEAS")))
            Finally
                Disconnect(f)
            End Try
        End Using
    End Sub

    ''' <summary>
    ''' A connection made for the window hands what arrives on to the window's thread without waiting for it, so a
    ''' window thread that waits for the serial side (as SerialPort.Close waits for its event thread) does not hang.
    ''' </summary>
    <Fact>
    Public Sub ConnectionHandsMessagesOnWithoutWaitingForTheWindow()
        Using instrument As New Instrument()
            Dim connection As New COMConnection(f)
            Dim received As New List(Of Byte())
            AddHandler connection.NewMessage, Sub(bytes) received.Add(bytes)
            connection.StartConnection(instrument.Port, "115200", "None", "8", "1", "None")
            Try
                Assert.Equal("Started", connection.State)
                Dim serialSide As New Thread(Sub() connection.InjectMessage(New Byte() {65, 13, 10}))
                serialSide.Start()
                Assert.True(serialSide.Join(3000), "the serial side waited for the window's thread")
                Assert.True(Wait(Function() received.Count = 1))
                Assert.Equal(New Byte() {65, 13, 10}, received(0))
            Finally
                connection.StopConnection()
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub GsiLaserAndCompensatorSwitchTheInstrument()
        Using instrument As New Instrument()
            Connect(f, instrument)
            Try
                For Each b As Button In {f.btnGSIon, f.btnLaserOn, f.btnCompOnFINE, f.btnGSIoff, f.btnCompOnSTD, f.btnLaserOff, f.btnCompOff}
                    b.PerformClick()
                Next
                Assert.True(Wait(Function() instrument.Log().Length = 7))
                Dim log() As String = instrument.Log()
                Assert.Contains("> GSI 1  < OK  [laser off, GSI on, compensator off", log(0))
                Assert.Contains("> LASER 1  < OK  [laser on, GSI on", log(1))
                Assert.Contains("> COMP 2  < OK  [laser on, GSI on, compensator fine", log(2))
                Assert.Contains("> COMP 0  < OK  [laser off, GSI off, compensator off", log(6))
            Finally
                Disconnect(f)
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub JogFineAndCoarseMovesTheLaserPoint()
        Using instrument As New Instrument()
            Connect(f, instrument)
            Try
                f.bleft.PerformClick()
                Assert.True(Wait(Function() f.lblPan.Text = "1.000"))
                f.btnFine.PerformClick()
                f.bup.PerformClick()
                f.bright.PerformClick()
                Assert.True(Wait(Function() f.lblPan.Text = "0.900" AndAlso f.lblTilt.Text = "0.100"))
                f.bdown.PerformClick()
                f.btnCoarse.PerformClick()
                f.bright.PerformClick()
                Assert.True(Wait(Function() f.lblPan.Text = "359.900" AndAlso f.lblTilt.Text = "0.000"))
                Measure(f, "6.000", "-0.010", "0.000")
            Finally
                Disconnect(f)
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub SetPointsAndGoToThem()
        Using instrument As New Instrument()
            Connect(f, instrument)
            Try
                Measure(f, "6.000", "0.000", "0.000")
                f.btnSetTarget.PerformClick()
                Assert.Equal({"6.000", "0.000", "0.000"}, {f.txtTx.Text, f.txtTy.Text, f.txtTz.Text})

                f.txtLx.Text = "2" : f.txtLy.Text = "4.5" : f.txtLz.Text = "0.5"
                f.btnGoto3.PerformClick()
                Measure(f, "2.000", "4.500", "0.500")
                f.btnSetRight.PerformClick()
                f.btnSetViewPoint.PerformClick()
                Assert.Equal({"2.000", "4.500", "0.500"}, {f.txtRx.Text, f.txtRy.Text, f.txtRz.Text})

                f.btnGoto2.PerformClick()
                Measure(f, "6.000", "0.000", "0.000")
                f.btnGoto4.PerformClick()
                Measure(f, "2.000", "4.500", "0.500")

                ' The view point's Goto asks first (laser warning); No sends nothing, Yes goes
                f.txtVx.Text = "-2" : f.txtVy.Text = "0" : f.txtVz.Text = "0"
                Answer("No")
                f.btnGoto1.PerformClick()
                Assert.Equal(3, instrument.Log().Count(Function(l) l.StartsWith("> GOTO")))
                Answer("Yes")
                f.btnGoto1.PerformClick()
                Measure(f, "-2.000", "0.000", "0.000")
            Finally
                Disconnect(f)
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub OriginXAxisAndCalibration()
        Using instrument As New Instrument()
            Connect(f, instrument)
            Try
                Device(f).SetInputByValue(13, 0.25)
                Measure(f, "6.000", "0.000", "0.000")
                f.btnSetOrigin.PerformClick()
                Assert.True(Wait(Function() f.toX.Text = "6.000"))

                ' The x axis point must differ from the origin
                Device(f).SetInputByValue(7, 0)
                Answer("OK")
                f.btnSetXAxis.PerformClick()
                Assert.Equal(0.0, CDbl(Device(f).GetInputSourceValue(7)))

                f.txtLx.Text = "6" : f.txtLy.Text = "2" : f.txtLz.Text = "0"
                f.btnGoto3.PerformClick()
                Measure(f, "6.000", "2.000", "0.000")
                f.btnSetXAxis.PerformClick()
                Assert.True(Wait(Function() f.txY.Text = "2.000" AndAlso Math.Abs(CDbl(f.lblAlpha.Text) - 90) < 0.01), "alpha " & f.lblAlpha.Text)

                f.cbxUseOrigin.Checked = True
                Run(f, "cbxUseOrigin_Click", f.cbxUseOrigin, EventArgs.Empty)
                Assert.False(f.btnSetOrigin.Enabled)
                Assert.True(Wait(Function() f.tx.Text = "2.000" AndAlso f.ty.Text = "0.000" AndAlso f.tz.Text = "0.250"))

                ' Go to (1, 0, 0.25) of the calibrated system: 1 m from the origin along the x axis
                f.txtLx.Text = "1" : f.txtLy.Text = "0" : f.txtLz.Text = "0.25"
                f.btnGoto3.PerformClick()
                Measure(f, "1.000", "0.000", "0.250")
                Assert.StartsWith("> GOTO 9.46", instrument.Log().Last(Function(l) l.StartsWith("> GOTO")))
            Finally
                Disconnect(f)
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub RecordsAddCopyAndClear()
        Using instrument As New Instrument()
            Connect(f, instrument)
            Try
                f.rtxtNotes.Text = ""
                Measure(f, "6.000", "0.000", "0.000")
                f.btnAddLine.PerformClick()
                f.btnAddLine.PerformClick()
                Assert.Equal({"6.000 ; 0.000 ; 0.000", "6.000 ; 0.000 ; 0.000", ""}, f.rtxtNotes.Lines)

                f.btnToClipBoard.PerformClick()
                Assert.Equal("6.000 ; 0.000 ; 0.000", Clipboard.GetText())

                Answer("No")
                f.btnClear.PerformClick()
                Assert.Equal(3, f.rtxtNotes.Lines.Length)
                Answer("Yes")
                f.btnClear.PerformClick()
                Assert.Equal("", f.rtxtNotes.Text)
            Finally
                Disconnect(f)
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub GoToASelectedRecord()
        Using instrument As New Instrument()
            Connect(f, instrument)
            Try
                f.rtxtNotes.Text = "6.000 ; 0.000 ; 0.000" & vbLf & "2 ; 4.5 ; 0.5" & vbLf & "2 ; 4.5" & vbLf
                f.rtxtNotes.SelectionStart = 25
                Run(f, "rtxtNotes_MouseUp", f.rtxtNotes, New MouseEventArgs(MouseButtons.Left, 1, 0, 0, 0))
                f.btnGotoLine.PerformClick()
                Measure(f, "2.000", "4.500", "0.500")

                ' A line without three numbers sends nothing
                f.rtxtNotes.SelectionStart = 38
                Run(f, "rtxtNotes_MouseUp", f.rtxtNotes, New MouseEventArgs(MouseButtons.Left, 1, 0, 0, 0))
                f.btnGotoLine.PerformClick()
                Wait(Function() False, 300)
                Assert.Single(instrument.Log().Where(Function(l) l.StartsWith("> GOTO")))
            Finally
                Disconnect(f)
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub SaveAndLoadTheDataFile()
        Dim file As String = Path.GetTempFileName()
        Try
            Device(f).SetInputByValue(13, 1.5)
            f.txtVx.Text = "1.25" : f.txtTy.Text = "-3" : f.txtRz.Text = "7"
            f.rtxtNotes.Text = "first ; line"
            f.numSite.Value = 3 : f.numDevice.Value = 4
            f.lblFov.Text = "value" : f.lblRoll.Text = "12.500"
            ' Saved before the FOV is calculated: "value" loads as it is
            Run(f, "SaveXML", file)
            f.txtVx.Text = "" : f.txtTy.Text = "" : f.txtRz.Text = "" : f.rtxtNotes.Text = "" : f.lblRoll.Text = ""
            f.numSite.Value = 0 : f.numDevice.Value = 0
            Device(f).SetInputByValue(13, 0)
            Run(f, "LoadXML", file)
            Assert.Equal({"1.25", "-3", "7", "first ; line", "12.500", "value"},
                         {f.txtVx.Text, f.txtTy.Text, f.txtRz.Text, f.rtxtNotes.Text, f.lblRoll.Text, f.lblFov.Text})
            Assert.Equal({3D, 4D}, {f.numSite.Value, f.numDevice.Value})
            Assert.Equal(1.5, Device(f).GetInputSourceValue(13))

            f.SetFOV(90)
            f.cbxUseOrigin.Checked = True
            Run(f, "SaveXML", file)
            f.SetFOV(30)
            f.cbxUseOrigin.Checked = False
            Run(f, "LoadXML", file)
            Assert.Equal({"90.000", "0.50:1"}, {f.lblFov.Text, f.lblLens.Text})
            Assert.True(f.cbxUseOrigin.Checked)
            Assert.Equal(1, Device(f).GetInputSourceValue(2))
        Finally
            Device(f).SetInputByValue(13, 0)
            CalibrationOff(f)
            IO.File.Delete(file)
        End Try
    End Sub

    <Fact>
    Public Sub UpdatePbSendsViewpointTargetFovAndRoll()
        Dim server As New TcpListener(IPAddress.Loopback, 0)
        server.Start()
        Environment.SetEnvironmentVariable("PB_AUTOMATION_PORT", CType(server.LocalEndpoint, IPEndPoint).Port.ToString())
        Dim lines As New List(Of String)
        Dim accept As New Thread(Sub()
                                     Try
                                         While True
                                             Dim client As TcpClient = server.AcceptTcpClient()
                                             Dim reader As New StreamReader(client.GetStream())
                                             Dim t As New Thread(Sub()
                                                                     Try
                                                                         Dim line As String = reader.ReadLine()
                                                                         While line IsNot Nothing
                                                                             SyncLock lines : lines.Add(line) : End SyncLock
                                                                             line = reader.ReadLine()
                                                                         End While
                                                                     Catch
                                                                     End Try
                                                                 End Sub)
                                             t.IsBackground = True
                                             t.Start()
                                         End While
                                     Catch
                                     End Try
                                 End Sub)
        accept.IsBackground = True
        accept.Start()
        Try
            f.txtIP.Text = "127.0.0.1"
            f.numSite.Value = 1 : f.numDevice.Value = 2
            f.txtVx.Text = "1.5" : f.txtVy.Text = "2" : f.txtVz.Text = "-0.25"
            f.txtTx.Text = "6" : f.txtTy.Text = "0" : f.txtTz.Text = "0"
            f.SetFOV(40)
            f.lblRoll.Text = "-2.500"
            f.btnUpdate.PerformClick()
            Dim expected() As String = {
                "AutoInitializeTCP ""127.0.0.1"" 11259375 True",
                "AutoSetParamDoubleExtended 1 2 ""Viewpoint X Pos"" 1.5 False True",
                "AutoSetParamDoubleExtended 1 2 ""Viewpoint Y Pos"" 2 False True",
                "AutoSetParamDoubleExtended 1 2 ""Viewpoint Z Pos"" -0.25 False True",
                "AutoSetParamDoubleExtended 1 2 ""Target X Pos"" 6 False True",
                "AutoSetParamDoubleExtended 1 2 ""Target Y Pos"" 0 False True",
                "AutoSetParamDoubleExtended 1 2 ""Target Z Pos"" 0 False True",
                "AutoSetParamDoubleExtended 1 2 ""FOV"" 40 False True",
                "AutoSetParamDoubleExtended 1 2 ""Z Roll"" -2.5 False True"}
            Assert.True(Wait(Function() lines.Contains(expected.Last())))
            SyncLock lines
                Assert.Equal(expected, lines.SkipWhile(Function(l) l <> expected(0)).ToArray())
            End SyncLock
        Finally
            Environment.SetEnvironmentVariable("PB_AUTOMATION_PORT", Nothing)
            server.Stop()
        End Try
    End Sub

    <Fact>
    Public Sub CloseKeepsTheSettingsAndEndsThePoll()
        Dim c As Main = Open()
        c.cmbPorts.Text = "/dev/ttyUSB7"
        c.rtxtNotes.Text = "kept"
        c.numSite.Value = 5 : c.numDevice.Value = 6
        Dim poll As Thread = CType(GetType(Main).GetField("m_updatethread", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(c), Thread)
        Assert.True(poll.IsBackground)
        Close(c)
        Assert.True(Wait(Function() Not poll.IsAlive))
        Dim restored As New Disto3D()
        Assert.Equal({"/dev/ttyUSB7", "kept", "5", "6"},
                     {restored.GetInputSourceValue(1), restored.GetInputSourceValue(3), restored.GetInputSourceValue(11).ToString(), restored.GetInputSourceValue(12).ToString()})
        Dim g As Main = Open()
        Assert.Equal({"/dev/ttyUSB7", "kept", "5"}, {g.cmbPorts.Text, g.rtxtNotes.Text, g.numSite.Value.ToString()})
        Close(g)
    End Sub

    <Fact>
    Public Sub QuickStartGuideOpens()
        f.btnHelp.PerformClick()
        Dim guide As Form = Application.OpenForms.OfType(Of DeviceAlrinor3DDistoHelpDialog)().Single()
        Assert.True(guide.Visible)
        Assert.Contains("Connect", guide.Controls.OfType(Of TextBox)().Single().Text)
        guide.Close()
    End Sub

    <Fact>
    Public Sub TheCoordinateBoxesKeepOnlyNumbers()
        Dim boxes() As TextBox = {f.tx, f.ty, f.tz, f.toX, f.toY, f.toZ, f.txX, f.txY, f.txZ, f.txtVx, f.txtVy, f.txtVz,
                                      f.txtTx, f.txtTy, f.txtTz, f.txtLx, f.txtLy, f.txtLz, f.txtRx, f.txtRy, f.txtRz}
        For Each box As TextBox In boxes
            box.Text = "1,5 m"
            Assert.Equal("1.5", box.Text)
            Assert.Equal(3, box.SelectionStart)
            box.Text = "-x2e3.4"
            Assert.Equal("-23.4", box.Text)
        Next
    End Sub

    <Fact>
    Public Sub MessageToBytesTurnsEscapesIntoBytes()
        Assert.Equal(New Byte() {&H61, 13, 10}, Helper.MessageToBytes("a[cr lf]"))
        Assert.Equal(New Byte() {2, &H41, &H42, 13, 10}, Helper.MessageToBytes("[stx]AB[d13 lf]"))
        Assert.Equal(New Byte() {13, 255, 16, 9, 27}, Helper.MessageToBytes("[h0D hFF][dle  ht][ESC]"))
        ' Upper-case prefixes, unknown words and a lone "]" give nothing; text after an open "[" is dropped
        Assert.Equal(New Byte() {&H78, &H79}, Helper.MessageToBytes("[H0D D65 foo]x]y[esc"))
        Assert.Empty(Helper.MessageToBytes(""))
        Assert.Null(Helper.MessageToBytes(Nothing))
    End Sub

End Class
