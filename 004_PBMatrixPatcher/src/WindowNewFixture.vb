''' <summary>
''' Collects the settings for a new fixture and, on OK, passes them all in one call to
''' WindowFixtureEditor.NewFixture, then closes. The click handlers keep the four mode buttons and
''' the three bit-depth buttons mutually exclusive by setting each button themselves. Each mode
''' click also presets numOffset, and each depth click records its choice in m_colordepth. The
''' DMX-fixture and video-tile checkboxes act as opposites. Turning DMX off, or video tile on,
''' forces RB1 with offset 3, disables the mode, depth, ChromAsic and Sync controls, and clears
''' ChromAsic and Sync. The reverse re-enables them. On load, width and height are seeded from the
''' editor's current fixture size.
''' </summary>
Public Class WindowNewFixture
    ''' <summary>
    ''' Bit depth passed to NewFixture as text. It starts at "8" and changes only in the three depth
    ''' click handlers.
    ''' </summary>
    Dim m_colordepth As String = "8"

    Private Sub btnOK_Click(sender As Object, e As EventArgs) Handles btnOK.Click
        ' Maps the checked mode button to a code: RB0 gives -1, RB1 0, RB2 1 and RB3 2. If no
        ' button is checked, it stays 0.
        Dim colorMode As Integer = 0
        If RB0.Checked Then colorMode = -1
        If RB1.Checked Then colorMode = 0
        If RB2.Checked Then colorMode = 1
        If RB3.Checked Then colorMode = 2
        ' An empty vendor or name shows a message and returns early, so the form stays open and
        ' NewFixture is not called.
        If txtVendor.Text = "" Then
            Sellaza.Tools.Ui.MsgBox.Show("Please enter a vendor name.", Nothing, MessageBoxButtons.OK, MessageBoxIcon.None, MessageBoxDefaultButton.Button1)
            Exit Sub
        End If
        If txtName.Text = "" Then
            Sellaza.Tools.Ui.MsgBox.Show("Please enter a fixture name.", Nothing, MessageBoxButtons.OK, MessageBoxIcon.None, MessageBoxDefaultButton.Button1)
            Exit Sub
        End If
        ' For a non-DMX fixture, the editor's size box is set to 100 before the fixture is
        ' created.
        If Not cbxDMXFixture.Checked Then
            My.Forms.WindowFixtureEditor.txtSize.Text = 100
        End If

        Dim strDMXProtocol = cmbDmxProtocol.Text
        ' The substring test adds a Sync flag to the protocol text; for example, "KiNet V2" with
        ' Sync checked becomes "KiNet V2|Sync". Any other protocol is passed as the plain combo
        ' text.
        If cmbDmxProtocol.Text.Contains("KiNet") AndAlso cbxSync.Checked Then strDMXProtocol += "|Sync"
        My.Forms.WindowFixtureEditor.NewFixture(cbxDMXFixture.Checked, txtVendor.Text, txtName.Text, CInt(numWidth.Value), CInt(numHeight.Value), CInt(numStartID.Value), CInt(numOffset.Value), colorMode, strDMXProtocol, m_colordepth, cbxChromAsic.Checked)
        Me.Close()
    End Sub

    Private Sub btnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click
        Me.Close()
    End Sub

    Private Sub WindowNewFixture_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' Starts from the editor's current dimensions so reopening this dialog keeps the last
        ' size.
        numWidth.Value = My.Forms.WindowFixtureEditor.FixtureWidth
        numHeight.Value = My.Forms.WindowFixtureEditor.FixtureHeight
    End Sub

    Private Sub RB3_Click(sender As Object, e As EventArgs) Handles RB3.Click
        ' Each mode handler sets all four buttons so exactly one stays checked. It then presets
        ' the offset: RB0 gives 1, RB1 and RB2 give 3, and RB3 gives 4.
        RB1.Checked = False
        RB2.Checked = False
        RB3.Checked = True
        RB0.Checked = False
        numOffset.Value = 4
    End Sub

    Private Sub RB2_Click(sender As Object, e As EventArgs) Handles RB2.Click
        RB1.Checked = False
        RB2.Checked = True
        RB3.Checked = False
        RB0.Checked = False
        numOffset.Value = 3
    End Sub

    Private Sub RB1_Click(sender As Object, e As EventArgs) Handles RB1.Click
        RB1.Checked = True
        RB2.Checked = False
        RB3.Checked = False
        RB0.Checked = False
        numOffset.Value = 3
    End Sub
    Private Sub RB0_Click(sender As Object, e As EventArgs) Handles RB0.Click
        RB0.Checked = True
        RB1.Checked = False
        RB2.Checked = False
        RB3.Checked = False
        numOffset.Value = 1
    End Sub


    Private Sub cbxDMXFixture_Click(sender As Object, e As EventArgs) Handles cbxDMXFixture.Click
        ' With AutoCheck, Checked is toggled before Click is raised, so this test sees the new
        ' state.
        If Not cbxDMXFixture.Checked Then
            RB1.Checked = True
            RB0.Checked = False
            RB2.Checked = False
            RB3.Checked = False
            numOffset.Value = 3
            RB0.Enabled = False
            RB1.Enabled = False
            RB2.Enabled = False
            RB3.Enabled = False
            rb8Bit.Enabled = False
            rb12Bit.Enabled = False
            rb16Bit.Enabled = False
            cbxChromAsic.Enabled = False
            cbxSync.Enabled = False
            cbxChromAsic.Checked = False
            cbxSync.Checked = False
            ' Setting Checked from code raises CheckedChanged, not Click, so this does not
            ' re-enter the video-tile handler.
            cbxVideoTile.Checked = True
        Else
            RB0.Enabled = True
            RB1.Enabled = True
            RB2.Enabled = True
            RB3.Enabled = True
            rb8Bit.Enabled = True
            rb12Bit.Enabled = True
            rb16Bit.Enabled = True

            ' ChromAsic and Sync are enabled only when the protocol text contains "KiNet V2".
            ' Their checked state is left as it is.
            If cmbDmxProtocol.Text.Contains("KiNet V2") Then
                cbxChromAsic.Enabled = True
                cbxSync.Enabled = True
            End If
            cbxVideoTile.Checked = False
        End If
    End Sub

    Private Sub cbxVideoTile_Click(sender As Object, e As EventArgs) Handles cbxVideoTile.Click
        If Not cbxVideoTile.Checked Then
            RB0.Enabled = True
            RB1.Enabled = True
            RB2.Enabled = True
            RB3.Enabled = True
            rb8Bit.Enabled = True
            rb12Bit.Enabled = True
            rb16Bit.Enabled = True

            If cmbDmxProtocol.Text.Contains("KiNet V2") Then
                cbxChromAsic.Enabled = True
                cbxSync.Enabled = True
            End If
            ' This keeps the DMX box the opposite of the video-tile box.
            cbxDMXFixture.Checked = True
        Else
            RB1.Checked = True
            RB0.Checked = False
            RB2.Checked = False
            RB3.Checked = False
            numOffset.Value = 3
            RB0.Enabled = False
            RB1.Enabled = False
            RB2.Enabled = False
            RB3.Enabled = False
            rb8Bit.Enabled = False
            rb12Bit.Enabled = False
            rb16Bit.Enabled = False
            cbxChromAsic.Enabled = False
            cbxSync.Enabled = False
            cbxChromAsic.Checked = False
            cbxSync.Checked = False
            cbxDMXFixture.Checked = False
        End If
    End Sub


    Private Sub rb8Bit_Click(sender As Object, e As EventArgs) Handles rb8Bit.Click
        rb8Bit.Checked = True
        rb12Bit.Checked = False
        rb16Bit.Checked = False
        ' The depth is kept as the text "8", "12" or "16", which is the form NewFixture receives.
        m_colordepth = "8"
    End Sub

    Private Sub rb12Bit_Click(sender As Object, e As EventArgs) Handles rb12Bit.Click
        rb8Bit.Checked = False
        rb12Bit.Checked = True
        rb16Bit.Checked = False
        m_colordepth = "12"
    End Sub

    Private Sub rb16Bit_Click(sender As Object, e As EventArgs) Handles rb16Bit.Click
        rb8Bit.Checked = False
        rb12Bit.Checked = False
        rb16Bit.Checked = True
        m_colordepth = "16"
    End Sub

    Private Sub cmbDmxProtocol_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbDmxProtocol.SelectedIndexChanged
        ' Tested in order by substring. Art-Net clears ChromAsic only, KiNet V1 clears both
        ' ChromAsic and Sync, and KiNet V2 enables both without checking them. Any other text
        ' changes nothing.
        If cmbDmxProtocol.Text.Contains("Art-Net") Then
            cbxChromAsic.Checked = False
            cbxChromAsic.Enabled = False
            cbxSync.Enabled = False
        ElseIf cmbDmxProtocol.Text.Contains("KiNet V1") Then
            cbxChromAsic.Checked = False
            cbxSync.Checked = False
            cbxChromAsic.Enabled = False
            cbxSync.Enabled = False
        ElseIf cmbDmxProtocol.Text.Contains("KiNet V2") Then
            cbxChromAsic.Enabled = True
            cbxSync.Enabled = True
        End If
    End Sub
End Class
