' Runs a desktop form that drives a 3D laser measuring device through the Disto3D object and sends
' camera parameters through the native automation library. Load restores stored settings from the
' device object, opens the automation link and starts a background thread that polls the device
' every 100 ms, handing each reading to the UI thread with Invoke. Measured points are copied into
' viewpoint, target, left and right fields. Left and right give a field of view; viewpoint, target
' and right give a roll angle through a native affine fit and a rotation-order conversion. The
' update button sends these values as named parameters to a chosen site and device, and all
' settings can be saved to and reloaded from an XML file.
Imports PandorasBox.PBMediaObjects
Imports PandorasBox.PBOSC.PBOSCModule
Imports Sellaza.Tools.Ui
Imports Sellaza.Tools

Imports System.Net ' for getting the machine name
Imports System.Net.Sockets
Imports System.Threading


Public Class Main


#Region "variables"

    ''' <summary>
    ''' Shown in the menu as "Rev n" and written as the Rev attribute of saved XML files.
    ''' </summary>
    Private Revision As Integer = 11 'revision number

    '  DEVICE
    Dim m_DistoDevice As Disto3D

    ' Declare the Skinning object available with the wbocx.ocx
    Public Dskin As New Sellaza.Interop.Wbocx.Skinning

    Private isXP As Boolean = False
    Private t_OSisXP As Boolean = False

    ' MACHINE NAME
    Dim localIP As System.Net.IPAddress
    ''' <summary>
    ''' Stays at this default if GetLocalIP finds nothing. ConnectPB skips connecting when it is
    ''' empty, and btnUpdate_Click compares it with txtIP to decide whether to reconnect.
    ''' </summary>
    Dim LocalIPString As String = "127.0.0.1"

    ' PB GET UPDATE
    Dim m_updatethread As System.Threading.Thread

    ' PB Assembly 

    Public Declare Sub AutoInitialize Lib "PandorasAutomation.dll" (ByVal ipString As String, ByVal domainNumber As Integer)
    Public Declare Function AutoInitializeTCP Lib "PandorasAutomation.dll" (ByVal ipString As String, ByVal domainNumber As Integer, ByVal waitForConnection As Boolean) As Boolean
    Public Declare Sub AutoUnInitialize Lib "PandorasAutomation.dll" ()

    ''' <summary>
    ''' Sends one named double parameter to a site and device number; btnUpdate_Click passes silent
    ''' False and direct True on every call.
    ''' </summary>
    Public Declare Function AutoSetParamDoubleExtended Lib "PandorasAutomation.dll" _
        (ByVal siteNum As Integer, ByVal deviceNum As Integer, ByVal ParamName As String _
         , ByVal value As Double, ByVal silent As Boolean, ByVal direct As Boolean) As Boolean

    Private Const PBBypassDomain As Integer = &HABCDEF ' this is to bypass the domain checking of PANDORASLOCAL

    '  RICH TEXT 
    Private FirstChar As Integer
    ''' <summary>
    ''' FirstChar and LastChar hold the character range highlighted by the previous click in
    ''' rtxtNotes, so the next click can repaint that range with the normal background first.
    ''' </summary>
    Private LastChar As Integer
    ''' <summary>
    ''' Text of the notes line picked by the last click, or empty when none was usable;
    ''' btnGotoLine_Click parses it.
    ''' </summary>
    Private SelectedLineText As String = ""

    'CV 

    Private Declare Function CvwEstimateAffine3D Lib "cvWrapper.dll" _
         (ByRef pSrc As Single, ByRef pDst As Single, ByVal ctPoints As Integer, _
         ByRef pMatAffine As Double, ByVal coplanarPoints As Boolean, _
          ByVal ransacThreshold As Double, ByVal confidence As Double) As Boolean

    ''' <summary>
    ''' Three points packed as x, y, z triples (9 values) in the local frame built by
    ''' btnCalculateRoll_Click. DestinationPoints holds the matching measured points in the same
    ''' order. Element 0 of each is passed by reference, so the native call reads the arrays as
    ''' contiguous blocks.
    ''' </summary>
    Private SourcePoints(8) As Single
    Private DestinationPoints(8) As Single
    ''' <summary>
    ''' Must equal the number of triples held in SourcePoints and DestinationPoints (9 / 3).
    ''' </summary>
    Private PointCount As Integer = 3
    ''' <summary>
    ''' Twelve doubles filled by CvwEstimateAffine3D and read as three rows of four. Columns 0 to 2
    ''' hold the linear part and indices 3, 7 and 11 hold the translation, as the Matrix3D built in
    ''' btnCalculateRoll_Click shows.
    ''' </summary>
    Private cvMatrix(11) As Double

    ' OUTPUT
    Private m_OutPosX As Double
    Private m_OutPosY As Double
    Private m_OutPosZ As Double

    Private m_OutRotX As Double
    Private m_OutRotY As Double
    Private m_OutRotZ As Double

    ' rotation Method
    Enum SwapYPRmode
        ''' <summary>
        ''' Each name gives the order in which SwapYawPitchRoll multiplies the pitch (P), yaw (Y)
        ''' and roll (R) matrices, leftmost first.
        ''' </summary>
        Y_P_R = 0
        Y_R_P = 1
        P_R_Y = 2
        P_Y_R = 3
        R_Y_P = 4
        R_P_Y = 5
    End Enum

    ''' <summary>
    ''' Passed to SwapYawPitchRoll by btnCalculateRoll_Click; no other code assigns it.
    ''' </summary>
    Private m_RotationOrder As SwapYPRmode = SwapYPRmode.P_Y_R

    ' INPUT
    Private m_InAX As Double = 0.0
    ''' <summary>
    ''' The A, B and C fields without an underscore hold the local-frame points built in
    ''' btnCalculateRoll_Click: viewpoint, target and right image edge.
    ''' </summary>
    Private m_InAY As Double = 0.0
    Private m_InAZ As Double = 0.0

    Private m_InBX As Double = 0.0
    Private m_InBY As Double = 0.0
    Private m_InBZ As Double = 0.0

    Private m_InCX As Double = 0.0
    Private m_InCY As Double = 0.0
    Private m_InCZ As Double = 0.0

    ''' <summary>
    ''' The underscored A, B and C fields hold the measured world points: viewpoint, target and the
    ''' corrected right point.
    ''' </summary>
    Private m_InA_X As Double = 0.0
    Private m_InA_Y As Double = 0.0
    Private m_InA_Z As Double = 0.0

    Private m_InB_X As Double = 0.0
    Private m_InB_Y As Double = 0.0
    Private m_InB_Z As Double = 0.0

    Private m_InC_X As Double = 0.0
    Private m_InC_Y As Double = 0.0
    Private m_InC_Z As Double = 0.0

    ''' <summary>
    ''' Threshold and confidence are passed unchanged to CvwEstimateAffine3D.
    ''' </summary>
    Private m_InThreshold As Double = 3.0
    Private m_InConfidence As Double = 0.99


#End Region

#Region "Main"

    Private Sub Main_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Set the Skin
        Dskin.Apply(0, "PB_Dark")

        ' Set the Current Thread culture to InvariantCulture to fix Generic Definition bug.
        System.Threading.Thread.CurrentThread.CurrentCulture = Globalization.CultureInfo.InvariantCulture
        ' Invariant culture makes ToString("0.000") in UpdateGui and every CDbl on the text boxes
        ' use "." as the decimal mark. tx_TextChanged also turns typed commas into dots to match.
        System.Threading.Thread.CurrentThread.CurrentUICulture = Globalization.CultureInfo.InvariantCulture

        ' -----------------------------------------------------
        ' Check Which OS Is Used
        ' -----------------------------------------------------
        ' Windows Application Test
        Dim thisOSFullName As String
        thisOSFullName = My.Computer.Info.OSFullName.ToString

        Dim thisOSVersion As String
        thisOSVersion = My.Computer.Info.OSVersion

        ' REVISION NUMBER
        RevToolStripMenuItem.Text = "Rev " & Revision

        ' FILE DEFAULTS
        OpenFileDialog1.Title = "Load Data"
        OpenFileDialog1.InitialDirectory = "C:\welnoza"
        OpenFileDialog1.Filter = _
            "All files (*.*)|*.*|XML-files (*.xml)|*.xml"
        ' FilterIndex is 1-based, so 2 preselects the XML filter; the save dialog does the same.
        OpenFileDialog1.FilterIndex = 2
        OpenFileDialog1.RestoreDirectory = False
        OpenFileDialog1.FileName = ""

        SaveFileDialog1.Title = "Save Data"
        SaveFileDialog1.InitialDirectory = "C:\welnoza"
        SaveFileDialog1.Filter = _
            "All files (*.*)|*.*|XML-files (*.xml)|*.xml"
        SaveFileDialog1.FilterIndex = 2
        SaveFileDialog1.RestoreDirectory = False
        SaveFileDialog1.FileName = ""

        '  populate the combobox with available ports
        For counter As Integer = 0 To My.Computer.Ports.SerialPortNames.Count - 1
            cmbPorts.Items.Add(My.Computer.Ports.SerialPortNames.Item(counter))
        Next

        ' Must run before ConnectPB, which connects to whatever LocalIPString holds.
        GetLocalIP()

        txtIP.Text = LocalIPString

        ConnectPB()

        m_DistoDevice = New Disto3D()

        ' The device object is created before any stored input is read back. Input 1 restores the
        ' last serial port name.
        cmbPorts.Text = m_DistoDevice.GetInputSourceValue(1)

        ' Input 2 equal to 1 means origin mode is on, and set-origin and set-x-axis are then
        ' disabled. cbxUseOrigin_Click and LoadXML apply the same rule.
        If (m_DistoDevice.GetInputSourceValue(2) = 1) Then
            btnSetOrigin.Enabled = False
            btnSetXAxis.Enabled = False
            cbxUseOrigin.Checked = True
        Else
            btnSetOrigin.Enabled = True
            btnSetXAxis.Enabled = True
            cbxUseOrigin.Checked = False
        End If

        rtxtNotes.Text = m_DistoDevice.GetInputSourceValue(3)

        rtxtNotes.ScrollToCaret()

        numSite.Value = m_DistoDevice.GetInputSourceValue(11)
        numDevice.Value = m_DistoDevice.GetInputSourceValue(12)

        ' Started last because getInputvalues reads m_DistoDevice. As a background thread it does
        ' not keep the process alive after the form closes.
        m_updatethread = New System.Threading.Thread(AddressOf Me.getInputvalues)
        m_updatethread.IsBackground = True
        m_updatethread.Start()

    End Sub

#End Region

#Region "Pandoras Box"


    ''' <summary>
    ''' Uninitializes first, so a repeat call from btnUpdate_Click replaces the earlier link. With
    ''' an empty address the link stays down.
    ''' </summary>
    Public Sub ConnectPB()

        AutoUnInitialize()

        If LocalIPString <> "" Then
            AutoInitializeTCP(LocalIPString, PBBypassDomain, True)
        End If
    End Sub

    Public Sub GetLocalIP()
        ' GET LOCAL IP ADDRESS (fix in case of two network devices)
        Try
            For i As Integer = 0 To System.Net.Dns.GetHostEntry(My.Computer.Name).AddressList.Length - 1
                If System.Net.Dns.GetHostEntry(My.Computer.Name).AddressList(i).AddressFamily <> AddressFamily.InterNetworkV6 Then
                    localIP = System.Net.Dns.GetHostEntry(My.Computer.Name).AddressList(i)
                    LocalIPString = localIP.ToString
                    Exit For
                End If
            Next
        Catch ex As Exception

        End Try

    End Sub

    Private Sub Main_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing

        ' Writes the current UI state into the device inputs before the automation link is closed.
        Apply()

        AutoUnInitialize()

        Me.WindowState = FormWindowState.Minimized

    End Sub

    ''' <summary>
    ''' Runs forever on the background thread, once every 100 ms. It ends only when Invoke throws,
    ''' for example once the form's handle is gone during close.
    ''' </summary>
    Private Sub getInputvalues()

        Dim values(11) As Double

        Dim args(0) As Object
        Dim updateDelegate As New DoGuiUpdates(AddressOf UpdateGui)

        While (1)

            Try


                ' Outputs 1 to 5 (second argument 0) become x, y, z, pan and tilt. A failed read
                ' is swallowed and leaves the previous pass's values in the array (zeros on the
                ' first pass).
                values(0) = m_DistoDevice.GetOutputvalue(1, 0)
                values(1) = m_DistoDevice.GetOutputvalue(2, 0)
                values(2) = m_DistoDevice.GetOutputvalue(3, 0)
                values(3) = m_DistoDevice.GetOutputvalue(4, 0)
                values(4) = m_DistoDevice.GetOutputvalue(5, 0)

                ' Inputs 4 to 10 are mirrored back so the origin, axis and alpha fields follow the
                ' device's state.
                values(5) = m_DistoDevice.GetInputSourceValue(4)
                values(6) = m_DistoDevice.GetInputSourceValue(5)
                values(7) = m_DistoDevice.GetInputSourceValue(6)
                values(8) = m_DistoDevice.GetInputSourceValue(7)
                values(9) = m_DistoDevice.GetInputSourceValue(8)
                values(10) = m_DistoDevice.GetInputSourceValue(9)
                values(11) = m_DistoDevice.GetInputSourceValue(10)


            Catch

            End Try

            ' send values to the GUI 
            args(0) = values
            ' Invoke runs UpdateGui on the UI thread and waits for it to finish, so the same array
            ' can be refilled on the next pass.
            Try

                Me.Invoke(updateDelegate, args)

            Catch ex As Exception

                Exit While
            End Try

            ' Gives about ten refreshes per second.
            Threading.Thread.Sleep(100)

        End While


    End Sub

    Private Delegate Sub DoGuiUpdates(ByVal msg As Double())

    ''' <summary>
    ''' Maps msg 0 to 2 to tx, ty, tz; 3 and 4 to pan and tilt; 5 to 7 to toX..toZ; 8 to 10 to
    ''' txX..txZ; and 11 to alpha, all to three decimals. Each assignment also fires tx_TextChanged.
    ''' </summary>
    Private Sub UpdateGui(ByVal msg As Double())

        tx.Text = msg(0).ToString("0.000")
        ty.Text = msg(1).ToString("0.000")
        tz.Text = msg(2).ToString("0.000")
        lblPan.Text = msg(3).ToString("0.000")
        lblTilt.Text = msg(4).ToString("0.000")

        toX.Text = msg(5).ToString("0.000")
        toY.Text = msg(6).ToString("0.000")
        toZ.Text = msg(7).ToString("0.000")
        txX.Text = msg(8).ToString("0.000")
        txY.Text = msg(9).ToString("0.000")
        txZ.Text = msg(10).ToString("0.000")

        lblAlpha.Text = msg(11).ToString("0.000")

    End Sub

    ''' <summary>
    ''' Copies port, origin flag (as 1 or 0), notes, site and device into device inputs 1, 2, 3, 11
    ''' and 12, the same slots Main_Load reads back.
    ''' </summary>
    Private Sub Apply()

        m_DistoDevice.SetInputByValue(1, cmbPorts.Text)
        If cbxUseOrigin.Checked Then
            m_DistoDevice.SetInputByValue(2, 1)
        Else
            m_DistoDevice.SetInputByValue(2, 0)
        End If

        m_DistoDevice.SetInputByValue(3, rtxtNotes.Text)

        m_DistoDevice.SetInputByValue(11, numSite.Value)
        m_DistoDevice.SetInputByValue(12, numDevice.Value)

    End Sub

    Private Sub btnConnect_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnConnect.Click

        ' Connection state is kept only in the button caption. The port is written before
        ' "connect" so the currently selected port is used.
        If btnConnect.Text = "Connect" Then
            m_DistoDevice.SetInputByValue(1, cmbPorts.Text)
            m_DistoDevice.ExecuteCommand("connect")
            btnConnect.Text = "Disconnect"
        Else
            btnConnect.Text = "Connect"
            m_DistoDevice.ExecuteCommand("disconnect")

        End If

    End Sub

    Private Sub btnGSIon_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnGSIon.Click

        m_DistoDevice.ExecuteCommand("gsion")

    End Sub

    Private Sub btnGSIoff_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnGSIoff.Click
        m_DistoDevice.ExecuteCommand("gsioff")

    End Sub

    Private Sub btnLaserOn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnLaserOn.Click
        m_DistoDevice.ExecuteCommand("laseron")

    End Sub

    Private Sub btnLaserOff_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnLaserOff.Click
        m_DistoDevice.ExecuteCommand("laseroff")

    End Sub

    Private Sub btnXYZ_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnXYZ.Click

        m_DistoDevice.ExecuteCommand("getxyz")

    End Sub

    Private Sub btnPanTilt_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

        m_DistoDevice.ExecuteCommand("getpantilt")

    End Sub

    Private Sub btnCompOnSTD_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCompOnSTD.Click
        m_DistoDevice.ExecuteCommand("compon")

    End Sub

    Private Sub btnCompOnFINE_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCompOnFINE.Click
        m_DistoDevice.ExecuteCommand("compfine")

    End Sub

    Private Sub btnCompOff_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCompOff.Click
        m_DistoDevice.ExecuteCommand("compoff")

    End Sub

    Private Sub btnAddLine_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAddLine.Click

        ' Appends "x ; y ; z" plus a line break, the layout btnGotoLine_Click splits on ";".
        rtxtNotes.AppendText(tx.Text & " ; " & ty.Text & " ; " & tz.Text & vbCrLf)
        rtxtNotes.ScrollToCaret()

    End Sub

    Private Sub btnSetOrigin_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSetOrigin.Click

        m_DistoDevice.ExecuteCommand("setorigin")


    End Sub

    Private Sub btnSetXAxis_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSetXAxis.Click
        ' Compares the formatted text, so points equal to three decimals count as the same point
        ' and no command is sent.
        If (tx.Text = toX.Text) And (ty.Text = toY.Text) And (tz.Text = toZ.Text) Then
            MsgBox.Show("Second Point must be different than origin.", "X Axis Measurement Error", MessageBoxButtons.OK, MessageBoxIcon.Stop)

        Else

            m_DistoDevice.ExecuteCommand("setxaxis")

        End If


    End Sub

    Private Sub cbxUseOrigin_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cbxUseOrigin.Click

        ' For a CheckBox, Checked has already flipped when Click runs, so this branch sees the new
        ' state.
        If cbxUseOrigin.Checked = True Then

            btnSetOrigin.Enabled = False
            btnSetXAxis.Enabled = False
            m_DistoDevice.SetInputByValue(2, 1)

        Else
            btnSetOrigin.Enabled = True
            btnSetXAxis.Enabled = True
            m_DistoDevice.SetInputByValue(2, 0)

        End If

    End Sub

    Private Sub btnClear_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClear.Click
        ' Button1 is Yes, so Enter confirms the delete.
        Dim response As DialogResult = MsgBox.Show("Do you really want to delete all records?", "Delete All Records", _
               MessageBoxButtons.YesNo, _
         MessageBoxIcon.Question, _
         MessageBoxDefaultButton.Button1)

        If response = DialogResult.Yes Then
            rtxtNotes.Text = "" ' If Yes - Do this
        End If


    End Sub

    Private Sub btnToClipBoard_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnToClipBoard.Click
        ' Same "x ; y ; z" layout as btnAddLine_Click, without the line break.
        My.Computer.Clipboard.SetText(tx.Text & " ; " & ty.Text & " ; " & tz.Text)
    End Sub

    Private Sub btnSetViewPoint_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSetViewPoint.Click
        ' The set-viewpoint, target, left and right buttons each copy the current x, y, z readout
        ' into their field group.
        txtVx.Text = tx.Text
        txtVy.Text = ty.Text
        txtVz.Text = tz.Text

    End Sub

    Private Sub btnSetTarget_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSetTarget.Click
        txtTx.Text = tx.Text
        txtTy.Text = ty.Text
        txtTz.Text = tz.Text

    End Sub

    Private Sub btnSetLeft_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSetLeft.Click
        txtLx.Text = tx.Text
        txtLy.Text = ty.Text
        txtLz.Text = tz.Text
    End Sub

    Private Sub btnSetRight_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSetRight.Click
        txtRx.Text = tx.Text
        txtRy.Text = ty.Text
        txtRz.Text = tz.Text

    End Sub

    ''' <summary>
    ''' Builds vectors from the viewpoint to the left and right points and takes the angle between
    ''' them. Example: V (0,0,0), L (-1,0,1), R (1,0,1) gives 90 degrees and a lens ratio of 0.50:1.
    ''' Any non-numeric field throws, and the catch leaves the labels unchanged.
    ''' </summary>
    Private Sub btnCalcFov_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCalcFov.Click

        Try

            Dim a As Windows.Media.Media3D.Vector3D = New Windows.Media.Media3D.Vector3D(CDbl(txtLx.Text) - CDbl(txtVx.Text), _
                                                                                          CDbl(txtLy.Text) - CDbl(txtVy.Text), _
                                                                                          CDbl(txtLz.Text) - CDbl(txtVz.Text))
            Dim b As Windows.Media.Media3D.Vector3D = New Windows.Media.Media3D.Vector3D(CDbl(txtRx.Text) - CDbl(txtVx.Text), _
                                                                                          CDbl(txtRy.Text) - CDbl(txtVy.Text), _
                                                                                          CDbl(txtRz.Text) - CDbl(txtVz.Text))

            ' AngleBetween returns degrees, which SetFOV and FOVToLens expect.
            Dim angle As Double = Windows.Media.Media3D.Vector3D.AngleBetween(a, b)

            SetFOV(angle)

        Catch ex As Exception

        End Try

    End Sub

    Public Sub SetFOV(ByVal FovAngle As Double)
        lblFov.Text = FovAngle.ToString("0.000")

        ' A zero angle gives tan 0 = 0 and an infinite ratio, and about 0.3 degrees gives about
        ' 191. Both fail the test and show "value" instead.
        If FOVToLens(FovAngle) < 180 Then
            lblLens.Text = FOVToLens(FovAngle).ToString("0.00") & ":1"
        Else
            lblLens.Text = "value"
        End If

    End Sub

    ''' <summary>
    ''' Lens ratio is 0.5 divided by tan(half angle). Example: 90 degrees gives 0.5 / tan 45° =
    ''' 0.50; 60 degrees gives 0.5 / 0.577 = 0.87.
    ''' </summary>
    Public Function FOVToLens(ByVal Angle As Double) As Double
        Dim rad As Double = Angle * Math.PI / 180.0
        FOVToLens = 0.5 / Math.Tan(rad / 2.0)

    End Function

    ''' <summary>
    ''' Reconnects only when the address box differs from the current address, then sends viewpoint,
    ''' target and FOV, and separately the roll, to the site and device set in the numeric boxes.
    ''' </summary>
    Private Sub btnUpdate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnUpdate.Click
        Dim paramName As String
        If LocalIPString = txtIP.Text Then
            ' do nothing
        Else
            LocalIPString = txtIP.Text
            ConnectPB()
            ' Waits one second after reconnecting before parameters are sent.
            System.Threading.Thread.Sleep(1000)
        End If


        ' The seven-parameter block is entered only when all three viewpoint fields are numeric.
        If IsNumeric(txtVx.Text) And IsNumeric(txtVy.Text) And IsNumeric(txtVz.Text) Then

            paramName = "Viewpoint X Pos"
            AutoSetParamDoubleExtended(Convert.ToInt32(numSite.Value), Convert.ToInt32(numDevice.Value), paramName, CDbl(txtVx.Text), False, True)

            paramName = "Viewpoint Y Pos"
            AutoSetParamDoubleExtended(Convert.ToInt32(numSite.Value), Convert.ToInt32(numDevice.Value), paramName, CDbl(txtVy.Text), False, True)


            paramName = "Viewpoint Z Pos"
            AutoSetParamDoubleExtended(Convert.ToInt32(numSite.Value), Convert.ToInt32(numDevice.Value), paramName, CDbl(txtVz.Text), False, True)

            paramName = "Target X Pos"
            AutoSetParamDoubleExtended(Convert.ToInt32(numSite.Value), Convert.ToInt32(numDevice.Value), paramName, CDbl(txtTx.Text), False, True)


            paramName = "Target Y Pos"
            AutoSetParamDoubleExtended(Convert.ToInt32(numSite.Value), Convert.ToInt32(numDevice.Value), paramName, CDbl(txtTy.Text), False, True)


            paramName = "Target Z Pos"
            AutoSetParamDoubleExtended(Convert.ToInt32(numSite.Value), Convert.ToInt32(numDevice.Value), paramName, CDbl(txtTz.Text), False, True)


            paramName = "FOV"
            ' lblFov holds the angle from the last field-of-view calculation or from a loaded
            ' file.
            AutoSetParamDoubleExtended(Convert.ToInt32(numSite.Value), Convert.ToInt32(numDevice.Value), paramName, CDbl(lblFov.Text), False, True)

        End If

        ' Roll is sent on its own, only once btnCalculateRoll_Click or LoadXML has put a number in
        ' lblRoll.
        If IsNumeric(lblRoll.Text) Then
            paramName = "Z Roll"
            AutoSetParamDoubleExtended(Convert.ToInt32(numSite.Value), Convert.ToInt32(numDevice.Value), paramName, CDbl(lblRoll.Text), False, True)

        End If


    End Sub

    Private Sub btnGoto1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnGoto1.Click

        Dim response As DialogResult = MsgBox.Show("Do you really want to goto this point. If you are measureing a porjectors lens position, please make sure to cover the lens.", "Laser On Warning", _
                   MessageBoxButtons.YesNo, _
             MessageBoxIcon.Warning, _
             MessageBoxDefaultButton.Button1)


        If response = DialogResult.Yes Then
            ' Coordinates are joined with commas; the fields hold only "." decimals because
            ' tx_TextChanged rewrites commas.
            m_DistoDevice.ExecuteCommand("gotoxyz", txtVx.Text & "," & txtVy.Text & "," & txtVz.Text)

        End If


    End Sub

    Private Sub btnGoto2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnGoto2.Click
        m_DistoDevice.ExecuteCommand("gotoxyz", txtTx.Text & "," & txtTy.Text & "," & txtTz.Text)

    End Sub

    Private Sub btnGoto3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnGoto3.Click
        m_DistoDevice.ExecuteCommand("gotoxyz", txtLx.Text & "," & txtLy.Text & "," & txtLz.Text)

    End Sub

    Private Sub btnGoto4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnGoto4.Click
        m_DistoDevice.ExecuteCommand("gotoxyz", txtRx.Text & "," & txtRy.Text & "," & txtRz.Text)

    End Sub

    Private Sub bup_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles bup.Click
        m_DistoDevice.ExecuteCommand("notchup")

    End Sub

    Private Sub bdown_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles bdown.Click
        m_DistoDevice.ExecuteCommand("notchdown")

    End Sub

    Private Sub bleft_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles bleft.Click
        m_DistoDevice.ExecuteCommand("notchleft")

    End Sub

    Private Sub bright_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles bright.Click
        m_DistoDevice.ExecuteCommand("notchright")


    End Sub

    Private Sub btnFine_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnFine.Click
        m_DistoDevice.ExecuteCommand("notchfine")

    End Sub

    Private Sub btnCoarse_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCoarse.Click
        m_DistoDevice.ExecuteCommand("notchcoarse")

    End Sub


    Private Sub btnHelp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnHelp.Click
        ' Show opens the help dialog without blocking the main form.
        Dim Dialog As New DeviceAlrinor3DDistoHelpDialog

        Dialog.Show()

    End Sub

    Private Sub LoadToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LoadToolStripMenuItem.Click
        ' Cancelling either dialog leaves the current settings untouched.
        If OpenFileDialog1.ShowDialog() = Windows.Forms.DialogResult.OK Then
            LoadXML(OpenFileDialog1.FileName)

        Else
            Return
        End If

    End Sub

    Private Sub SaveToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SaveToolStripMenuItem.Click
        If SaveFileDialog1.ShowDialog() = Windows.Forms.DialogResult.OK Then
            SaveXML(SaveFileDialog1.FileName)

        Else
            Return
        End If

    End Sub

    Private Sub LoadXML(ByVal oFile As String)

        Dim reader As Xml.XmlTextReader = New Xml.XmlTextReader(oFile)
        ' With no resolver, DTDs and external references in the file are not fetched.
        reader.XmlResolver = Nothing


        ' Parse the file and display each of the nodes.
        While (reader.Read())
            Select Case reader.NodeType
                ' Only attributes of PBAlrinor3DTool and Settings are read. Their names must match
                ' those SaveXML writes, including the lower-case "rtxtnotes".
                Case Xml.XmlNodeType.Element
                    Select Case reader.Name
                        Case "PBAlrinor3DTool"
                            If reader.AttributeCount > 0 Then
                                While (reader.MoveToNextAttribute())
                                    Select Case reader.Name
                                        Case "Rev"
                                            Dim Version = reader.Value
                                    End Select

                                End While
                            End If
                        Case "Settings"
                            If reader.AttributeCount > 0 Then
                                While (reader.MoveToNextAttribute())
                                    Select Case reader.Name
                                        Case "tx"
                                            tx.Text = reader.Value
                                        Case "ty"
                                            ty.Text = reader.Value
                                        Case "tz"
                                            tz.Text = reader.Value

                                        Case "UseOrigin"
                                            ' SaveXML writes the Boolean as "True" or "False", so
                                            ' lower-casing matches "true". Any other value turns
                                            ' origin mode off.
                                            If reader.Value.ToString.ToLower = "true" Then
                                                cbxUseOrigin.Checked = True
                                                btnSetOrigin.Enabled = False
                                                btnSetXAxis.Enabled = False
                                                m_DistoDevice.SetInputByValue(2, 1)

                                            Else
                                                cbxUseOrigin.Checked = False
                                                btnSetOrigin.Enabled = True
                                                btnSetXAxis.Enabled = True
                                                m_DistoDevice.SetInputByValue(2, 0)

                                            End If

                                        Case "lblAlpha"
                                            lblAlpha.Text = reader.Value
                                            ' The alpha, origin and axis values are also pushed to
                                            ' device inputs 10 and 4 to 9. The viewpoint, target,
                                            ' left and right fields only fill the form.
                                            m_DistoDevice.SetInputByValue(10, reader.Value)

                                        Case "toX"
                                            toX.Text = reader.Value
                                            m_DistoDevice.SetInputByValue(4, reader.Value)
                                        Case "toY"
                                            toY.Text = reader.Value
                                            m_DistoDevice.SetInputByValue(5, reader.Value)
                                        Case "toZ"
                                            toZ.Text = reader.Value
                                            m_DistoDevice.SetInputByValue(6, reader.Value)

                                        Case "txX"
                                            txX.Text = reader.Value
                                            m_DistoDevice.SetInputByValue(7, reader.Value)
                                        Case "txY"
                                            txY.Text = reader.Value
                                            m_DistoDevice.SetInputByValue(8, reader.Value)
                                        Case "txZ"
                                            txZ.Text = reader.Value
                                            m_DistoDevice.SetInputByValue(9, reader.Value)

                                            ' view camera
                                        Case "txtVx"
                                            txtVx.Text = reader.Value
                                        Case "txtVy"
                                            txtVy.Text = reader.Value
                                        Case "txtVz"
                                            txtVz.Text = reader.Value

                                        Case "txtTx"
                                            txtTx.Text = reader.Value
                                        Case "txtTy"
                                            txtTy.Text = reader.Value
                                        Case "txtTz"
                                            txtTz.Text = reader.Value

                                        Case "txtLx"
                                            txtLx.Text = reader.Value
                                        Case "txtLy"
                                            txtLy.Text = reader.Value
                                        Case "txtLz"
                                            txtLz.Text = reader.Value

                                        Case "txtRx"
                                            txtRx.Text = reader.Value
                                        Case "txtRy"
                                            txtRy.Text = reader.Value
                                        Case "txtRz"
                                            txtRz.Text = reader.Value

                                        Case "lblFov"
                                            ' A file saved before the FOV was calculated holds
                                            ' "value", which is shown as it is.
                                            If IsNumeric(reader.Value) Then
                                                ' The string is converted to Double under the
                                                ' invariant culture and SetFOV rebuilds the lens
                                                ' label from it.
                                                SetFOV(reader.Value)
                                            Else
                                                lblFov.Text = reader.Value
                                                lblLens.Text = "value"
                                            End If
                                        Case "lblRoll"
                                            lblRoll.Text = reader.Value

                                        Case "numSite"
                                            ' The attribute string is converted implicitly to the
                                            ' control's Decimal value.
                                            numSite.Value = reader.Value
                                        Case "numDevice"
                                            numDevice.Value = reader.Value
                                        Case "rtxtnotes"
                                            rtxtNotes.Text = reader.Value

                                        Case "heightOffset"
                                            ' The height offset has no control on the form and
                                            ' goes straight to device input 13.
                                            m_DistoDevice.SetInputByValue(13, reader.Value)

                                        Case Else
                                            ' Unrecognised attributes are written to the console
                                            ' and otherwise ignored.
                                            Console.WriteLine(reader.Value)
                                    End Select
                                End While
                            End If

                    End Select
                Case Xml.XmlNodeType.Text

                Case Xml.XmlNodeType.Comment

            End Select
        End While

        reader.Close()
        reader = Nothing

    End Sub

    ''' <summary>
    ''' Writes UTF-16 XML with one PBAlrinor3DTool root carrying Rev and one Settings element that
    ''' holds every value as an attribute, with the names LoadXML matches.
    ''' </summary>
    Private Sub SaveXML(ByVal sFile As String)
        Dim encoding As New System.Text.UnicodeEncoding()

        Dim textWriter As New Xml.XmlTextWriter(sFile, encoding)
        textWriter.Formatting = Xml.Formatting.Indented
        textWriter.Indentation = 4
        textWriter.WriteStartDocument()

        textWriter.WriteStartElement("PBAlrinor3DTool")
        textWriter.WriteAttributeString("Rev", Revision.ToString)

        textWriter.WriteStartElement("Settings")
        textWriter.WriteAttributeString("tx", tx.Text)
        textWriter.WriteAttributeString("ty", ty.Text)
        textWriter.WriteAttributeString("tz", tz.Text)
        ' The Boolean is converted to "True" or "False", which LoadXML matches case-insensitively.
        textWriter.WriteAttributeString("UseOrigin", cbxUseOrigin.Checked)

        textWriter.WriteAttributeString("toX", toX.Text)
        textWriter.WriteAttributeString("toY", toY.Text)
        textWriter.WriteAttributeString("toZ", toZ.Text)

        textWriter.WriteAttributeString("lblAlpha", lblAlpha.Text)


        textWriter.WriteAttributeString("txX", txX.Text)
        textWriter.WriteAttributeString("txY", txY.Text)
        textWriter.WriteAttributeString("txZ", txZ.Text)

        textWriter.WriteAttributeString("txtVx", txtVx.Text)
        textWriter.WriteAttributeString("txtVy", txtVy.Text)
        textWriter.WriteAttributeString("txtVz", txtVz.Text)

        textWriter.WriteAttributeString("txtTx", txtTx.Text)
        textWriter.WriteAttributeString("txtTy", txtTy.Text)
        textWriter.WriteAttributeString("txtTz", txtTz.Text)

        textWriter.WriteAttributeString("txtLx", txtLx.Text)
        textWriter.WriteAttributeString("txtLy", txtLy.Text)
        textWriter.WriteAttributeString("txtLz", txtLz.Text)

        textWriter.WriteAttributeString("txtRx", txtRx.Text)
        textWriter.WriteAttributeString("txtRy", txtRy.Text)
        textWriter.WriteAttributeString("txtRz", txtRz.Text)

        textWriter.WriteAttributeString("lblFov", lblFov.Text)
        textWriter.WriteAttributeString("lblRoll", lblRoll.Text)

        textWriter.WriteAttributeString("numSite", numSite.Value)
        textWriter.WriteAttributeString("numDevice", numDevice.Value)

        textWriter.WriteAttributeString("rtxtnotes", rtxtNotes.Text)

        ' The height offset is read from device input 13, since no control holds it.
        textWriter.WriteAttributeString("heightOffset", m_DistoDevice.GetInputSourceValue(13))

        textWriter.WriteEndElement()
        ' The first call closes Settings and the second closes the root.
        textWriter.WriteEndElement()

        ' Closing flushes the document to disk and releases the file.
        textWriter.Close()

    End Sub


    ''' <summary>
    ''' Highlights the clicked line in the notes and records its text for btnGotoLine_Click.
    ''' </summary>
    Private Sub rtxtNotes_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles rtxtNotes.MouseUp
        SelectedLineText = "" 'nothing has been selected

        ' Get Line Index
        Dim index As Integer = rtxtNotes.GetLineFromCharIndex(rtxtNotes.SelectionStart)

        ' Reset Bg
        rtxtNotes.Select(FirstChar, LastChar - FirstChar)
        ' FirstChar and LastChar still hold the previous click's range (0 and 0 on the first
        ' click), so that line is repainted with the normal background before the new one is
        ' marked.
        rtxtNotes.SelectionBackColor = Color.FromArgb(255, 53, 65, 81) ' background color
        rtxtNotes.SelectionColor = Color.White

        ' Get First & Last Character Index
        FirstChar = rtxtNotes.GetFirstCharIndexFromLine(index)
        ' The next line's first character marks the end of this one. The result is -1 when the
        ' clicked line is the last one.
        LastChar = rtxtNotes.GetFirstCharIndexFromLine(index + 1)

        If LastChar = -1 Then
            LastChar = rtxtNotes.TextLength
        End If

        ' Select Text Line And Change Bg
        rtxtNotes.Select(FirstChar, LastChar - FirstChar)
        rtxtNotes.SelectionBackColor = Color.RoyalBlue
        rtxtNotes.SelectionColor = Color.White

        ' restore position
        rtxtNotes.Select(FirstChar, 0)
        rtxtNotes.ScrollToCaret()

        ' record selected line text
        Try
            ' On an empty box Lines has no entries, so indexing throws and the catch leaves
            ' SelectedLineText empty.
            If rtxtNotes.Lines(index) <> "" Then
                SelectedLineText = rtxtNotes.Lines(index)
            End If
        Catch ex As Exception
            SelectedLineText = ""

        End Try

        ' Reset Bg
        rtxtNotes.SelectionBackColor = Color.FromArgb(255, 53, 65, 81) ' background color
        ' Leaves the caret at the end of the clicked line with nothing selected.
        rtxtNotes.Select(LastChar, 0)

    End Sub


    ''' <summary>
    ''' Example: "1.000 ; 2.000 ; 3.000" splits into three parts that CDbl reads as 1, 2 and 3, so
    ''' "gotoxyz" gets "1,2,3". Fewer than three parts or a non-number throws, and nothing is sent.
    ''' Extra parts are ignored.
    ''' </summary>
    Private Sub btnGotoLine_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnGotoLine.Click
        Try
            If SelectedLineText <> "" Then

                Dim parts() As String = SelectedLineText.Split(CChar(";"))

                Dim x As Double = CDbl(parts(0))
                Dim y As Double = CDbl(parts(1))
                Dim z As Double = CDbl(parts(2))

                m_DistoDevice.ExecuteCommand("gotoxyz", x.ToString & "," & y.ToString & "," & z.ToString)
            End If
        Catch ex As Exception

        End Try

    End Sub


    Private Sub WwwcooluxcomToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles WwwcooluxcomToolStripMenuItem.Click
        System.Diagnostics.Process.Start("http://www.mediaserver.example/")
    End Sub


    ''' <summary>
    ''' Clears the click highlight across the whole text after each key, then puts the caret back
    ''' where it was.
    ''' </summary>
    Private Sub rtxtNotes_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles rtxtNotes.KeyUp
        ' Save Position
        Dim position As Integer = rtxtNotes.SelectionStart

        rtxtNotes.Select(0, rtxtNotes.Text.Length)
        rtxtNotes.SelectionBackColor = Color.FromArgb(255, 53, 65, 81) ' background color

        rtxtNotes.Select(position, 0)

    End Sub

#End Region

#Region "Calculate Roll"
    ''' <summary>
    ''' Derives the projector roll from three measured points: viewpoint A, target B and right image
    ''' point C, together with the field of view. A local frame with known geometry is fitted onto
    ''' the measured points, and the roll angle is taken from the fitted rotation. Any conversion
    ''' failure ends silently through the outer catch.
    ''' </summary>
    Private Sub btnCalculateRoll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCalculateRoll.Click

        Try

            ' get the data from the first measured origin (Lens center)'

            m_InA_X = CDbl(txtVx.Text)
            m_InA_Y = CDbl(txtVy.Text)
            m_InA_Z = CDbl(txtVz.Text)

            ' Target point B.
            m_InB_X = CDbl(txtTx.Text)
            m_InB_Y = CDbl(txtTy.Text)
            m_InB_Z = CDbl(txtTz.Text)

            ' Measured right-edge point C; only its direction from A is kept below.
            m_InC_X = CDbl(txtRx.Text)
            m_InC_Y = CDbl(txtRy.Text)
            m_InC_Z = CDbl(txtRz.Text)

            ' Distance from viewpoint to target, used as the depth of the local frame.
            Dim lengthAB As Double = Math.Abs(Distance3D(m_InA_X, m_InA_Y, m_InA_Z, m_InB_X, m_InB_Y, m_InB_Z))

            ' Calculate the Right Image Point by drawing a vector from the lens center, with the FOV angle/2 and extending it to the distance to the right edge.

            Dim Angle As Double = CDbl(lblFov.Text) / 2
            ' Half the field of view, in radians. lblFov must hold a number, or CDbl throws.
            Dim Theta As Double = GetRadians(Angle)

            ' Example: lengthAB = 10 and FOV = 60 give Theta = 30 degrees, Distance = 10 × tan 30°
            ' = 5.774 (half width at the target) and Distance2 = 10 / cos 30° = 11.547 (viewpoint
            ' to right edge).
            Dim Distance As Double = lengthAB * Math.Tan(Theta)
            Dim Distance2 As Double = lengthAB / Math.Cos(Theta)

            Dim vector = New Windows.Media.Media3D.Vector3D(m_InC_X - m_InA_X, m_InC_Y - m_InA_Y, m_InC_Z - m_InA_Z)
            vector.Normalize()

            Dim Point As New Windows.Media.Media3D.Point3D

            ' Using vector scaling to get the right distance
            Point = New Windows.Media.Media3D.Point3D(m_InA_X, m_InA_Y, m_InA_Z) + (Distance2 * vector)

            ' C is moved to Distance2 along the viewpoint-to-C direction, so A–C has the same
            ' length as in the local frame and the three points can be fitted without scaling.
            m_InC_X = Point.X
            m_InC_Y = Point.Y
            m_InC_Z = Point.Z

            ' get the projected plane space data
            m_InAX = 0.0
            ' Local frame: viewpoint at the origin, target on +Z at lengthAB, right edge offset by
            ' Distance along +X at the same depth. With the example numbers: (0,0,0), (0,0,10),
            ' (5.774,0,10).
            m_InAY = 0.0
            m_InAZ = 0.0

            m_InBX = 0.0
            m_InBY = 0.0
            m_InBZ = lengthAB

            m_InCX = Distance
            m_InCY = 0.0
            m_InCZ = lengthAB

            ' set the input for the first 9 points (origin, Viewpoint and right image side)
            SourcePoints(0) = CSng(m_InAX)
            ' Packed as A, B, C with x, y, z each, matching the order of DestinationPoints.
            SourcePoints(1) = CSng(m_InAY)
            SourcePoints(2) = CSng(m_InAZ)
            SourcePoints(3) = CSng(m_InBX)
            SourcePoints(4) = CSng(m_InBY)
            SourcePoints(5) = CSng(m_InBZ)
            SourcePoints(6) = CSng(m_InCX)
            SourcePoints(7) = CSng(m_InCY)
            SourcePoints(8) = CSng(m_InCZ)

            DestinationPoints(0) = CSng(m_InA_X)
            DestinationPoints(1) = CSng(m_InA_Y)
            DestinationPoints(2) = CSng(m_InA_Z)
            DestinationPoints(3) = CSng(m_InB_X)
            DestinationPoints(4) = CSng(m_InB_Y)
            DestinationPoints(5) = CSng(m_InB_Z)
            DestinationPoints(6) = CSng(m_InC_X)
            DestinationPoints(7) = CSng(m_InC_Y)
            DestinationPoints(8) = CSng(m_InC_Z)

            Try

                ' Fits the three local points onto the measured ones, with the coplanar flag set.
                ' An exception from the native call is shown and ends the calculation.
                CvwEstimateAffine3D(SourcePoints(0), DestinationPoints(0), PointCount, cvMatrix(0), True, m_InThreshold, m_InConfidence)

            Catch ex As Exception
                MsgBox.Show(ex.ToString)
                Exit Sub
            End Try

            ' Each cvMatrix row becomes a Matrix3D column, and the translation (3, 7, 11) goes
            ' into the offset row, the layout Media3D uses.
            Dim transformationMatrix As New Windows.Media.Media3D.Matrix3D(cvMatrix(0), cvMatrix(4), cvMatrix(8), 0.0, _
                                                                   cvMatrix(1), cvMatrix(5), cvMatrix(9), 0.0, _
                                                                   cvMatrix(2), cvMatrix(6), cvMatrix(10), 0.0, _
                                                                       cvMatrix(3), cvMatrix(7), cvMatrix(11), 1)

            ' Translation of the fitted transform: the viewpoint's world position.
            m_OutPosX = cvMatrix(3)
            m_OutPosY = cvMatrix(7)
            m_OutPosZ = cvMatrix(11)

            Dim Y As Double
            Dim X As Double
            Dim Z As Double

            ' X = atan2(-M13, sqrt(M11² + M12²)) always lies within ±90 degrees. Example: for an
            ' identity matrix M13 = 0 and d = 1, so X = 0, and the else branch gives Z = atan2(0,
            ' 1) = 0 and Y = atan2(0, 1) = 0.
            Dim d As Double = Math.Sqrt(transformationMatrix.M11 ^ 2 + transformationMatrix.M12 ^ 2)
            X = Math.Atan2(-transformationMatrix.M13, d)

            ' conversion from matrix rotation order (R_P_Y) to (P_R_Y)

            Z = 0
            Y = 0

            ' make sure you get valid rotation angles for Y = +/- 90degrees
            If (Math.Abs(Math.Abs(X) - Math.PI / 2) < 0.0000000000001) Then
                If (X < 0) Then
                    Z = 0
                    Y = -Math.Atan2(transformationMatrix.M21, transformationMatrix.M22)
                Else
                    Z = 0
                    Y = Math.Atan2(transformationMatrix.M21, transformationMatrix.M22)
                End If

            Else
                ' cos X is positive here because X lies within ±90 degrees, so dividing both atan2
                ' arguments by it leaves the angles unchanged.
                Dim _cosphi As Double = Math.Cos(X)
                Z = Math.Atan2(transformationMatrix.M12 / _cosphi, transformationMatrix.M11 / _cosphi)
                Y = Math.Atan2(transformationMatrix.M23 / _cosphi, transformationMatrix.M33 / _cosphi)

            End If

            ' m_OutRotX takes Y and m_OutRotY takes X.
            m_OutRotX = RadiansToDegrees(Y)
            m_OutRotY = RadiansToDegrees(X)
            m_OutRotZ = RadiansToDegrees(Z)



            ' Yaw is m_OutRotY, pitch m_OutRotX and roll m_OutRotZ, all in degrees. They are
            ' passed ByRef and overwritten with the angles converted for m_RotationOrder.
            SwapYawPitchRoll(m_OutRotY, m_OutRotX, m_OutRotZ, m_RotationOrder)


            ' Only the roll is kept; btnUpdate_Click sends it as "Z Roll".
            Dim roll As Double = m_OutRotZ
            lblRoll.Text = roll.ToString("0.000")


        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Takes yaw, pitch and roll in degrees, builds a rotation matrix for each, and multiplies them
    ''' in the order SwapMode names. It then reads the three angles back from where the unit axes
    ''' land, writing them back in degrees through the ByRef arguments.
    ''' </summary>
    Public Sub SwapYawPitchRoll(ByRef iYaw As Double, ByRef iPitch As Double, ByRef iRoll As Double, ByVal SwapMode As SwapYPRmode)

        iRoll = GetRadians(iRoll)
        iYaw = GetRadians(iYaw)
        iPitch = GetRadians(iPitch)

        ' Roll is aroud Z vector
        Dim Rroll As Windows.Media.Media3D.Matrix3D
        Rroll = New Windows.Media.Media3D.Matrix3D
        Rroll.SetIdentity()
        Rroll.M11 = Math.Cos(iRoll)
        Rroll.M12 = -Math.Sin(iRoll)
        Rroll.M21 = Math.Sin(iRoll)
        Rroll.M22 = Math.Cos(iRoll)

        ' Yaw is around Y vector
        Dim Ryaw As Windows.Media.Media3D.Matrix3D
        Ryaw = New Windows.Media.Media3D.Matrix3D
        Ryaw.SetIdentity()
        Ryaw.M11 = Math.Cos(iYaw)
        Ryaw.M13 = Math.Sin(iYaw)
        Ryaw.M31 = -Math.Sin(iYaw)
        Ryaw.M33 = Math.Cos(iYaw)

        ' Pitch is around X vector
        Dim Rpitch As Windows.Media.Media3D.Matrix3D
        Rpitch = New Windows.Media.Media3D.Matrix3D
        Rpitch.SetIdentity()
        Rpitch.M22 = Math.Cos(iPitch)
        Rpitch.M23 = -Math.Sin(iPitch)
        Rpitch.M32 = Math.Sin(iPitch)
        Rpitch.M33 = Math.Cos(iPitch)

        ' Define rotation order here
        ' Typical camera is R_Y_P because roll is around Z (in front of you
        ' , yaw is around vertical Y and pitch around X.
        Dim Final As Windows.Media.Media3D.Matrix3D
        ' The leftmost factor is the first rotation applied to a row vector under Media3D's
        ' multiplication.
        Select Case SwapMode
            Case SwapYPRmode.P_R_Y
                Final = Rpitch * Rroll * Ryaw
            Case SwapYPRmode.P_Y_R
                Final = Rpitch * Ryaw * Rroll
            Case SwapYPRmode.R_P_Y
                Final = Rroll * Rpitch * Ryaw
            Case SwapYPRmode.R_Y_P
                Final = Rroll * Ryaw * Rpitch
            Case SwapYPRmode.Y_P_R
                Final = Ryaw * Rpitch * Rroll
            Case SwapYPRmode.Y_R_P
                Final = Ryaw * Rroll * Rpitch
        End Select

        ' Convert back to yaw pitch roll

        Dim YawUnit As Windows.Media.Media3D.Vector3D = Windows.Media.Media3D.Vector3D.Multiply(New Windows.Media.Media3D.Vector3D(0.0, 1.0, 0.0), Final)
        ' The Y, X and Z unit vectors are carried through Final, and the new angles are read from
        ' where they end up.
        Dim RollUnit As Windows.Media.Media3D.Vector3D = Windows.Media.Media3D.Vector3D.Multiply(New Windows.Media.Media3D.Vector3D(1.0, 0.0, 0.0), Final)
        Dim PitchUnit As Windows.Media.Media3D.Vector3D = Windows.Media.Media3D.Vector3D.Multiply(New Windows.Media.Media3D.Vector3D(0.0, 0.0, 1.0), Final)

        ' Example: with no rotation YawUnit = (0,1,0) and RollUnit = (1,0,0), so Roll = atan2(1,
        ' 0) - π/2 = 0. PitchUnit = (0,0,1) gives Pitch = atan2(0, 1) = 0 and Yaw = atan2(0, 1) =
        ' 0.
        Dim Roll As Double = Math.Atan2(YawUnit.Y, RollUnit.Y) - Math.PI / 2.0
        Dim Pitch As Double = Math.Atan2(PitchUnit.Y, Math.Sqrt(Math.Pow(PitchUnit.Z, 2) + Math.Pow(PitchUnit.X, 2)))
        Dim Yaw As Double = Math.Atan2(PitchUnit.X, PitchUnit.Z)

        iRoll = GetDegree(Roll)
        iPitch = GetDegree(Pitch)
        iYaw = GetDegree(Yaw)

    End Sub

    ''' <summary>
    ''' Example: π/2 gives 90.
    ''' </summary>
    Private Function RadiansToDegrees(ByVal input As Double) As Double
        RadiansToDegrees = input * (180.0 / Math.PI)
    End Function

#End Region

#Region "General Input "
    ''' <summary>
    ''' Keeps the coordinate boxes numeric: commas become dots, then everything except digits, ".",
    ''' "," and "-" is removed. Example: "1,5a" becomes "1.5a", then "1.5".
    ''' </summary>
    Private Sub tx_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tx.TextChanged, ty.TextChanged, tz.TextChanged, txY.TextChanged, _
                  txX.TextChanged, txZ.TextChanged, toX.TextChanged, toY.TextChanged, toZ.TextChanged, txtRx.TextChanged, txtRy.TextChanged, txtRz.TextChanged, _
                  txtVx.TextChanged, txtVy.TextChanged, txtVz.TextChanged, txtTx.TextChanged, txtTy.TextChanged, txtTz.TextChanged, _
                  txtLx.TextChanged, txtLy.TextChanged, txtLz.TextChanged

        Dim txt As TextBox = CType(sender, TextBox)
        If txt.Text.Contains(",") Then
            txt.Text = txt.Text.Replace(",", ".")
        End If
        Dim reg As New System.Text.RegularExpressions.Regex("[^0-9.,-]")
        Dim result As String = reg.Replace(txt.Text, String.Empty)
        txt.Text = result
        ' Rewriting the text moves the caret, so it is put back at the end for continued typing.
        txt.SelectionStart = txt.Text.Length
    End Sub

#End Region

End Class
