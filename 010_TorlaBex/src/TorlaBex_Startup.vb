''' <summary>
''' Shows a list of output layouts and stores the chosen one in the public StartMode field, then
''' closes with DialogResult.OK when the user confirms. Selecting a list item maps its caption text
''' to a StartMode value. Enter, double-click and the OK button all confirm whatever value was last
''' mapped. A check box mirrors the ShowStartupModeSelection user setting.
''' </summary>
Public Class TorlaBex_Startup

    ''' <summary>
    ''' Stays Normal until a list item with a recognised caption is selected.
    ''' </summary>
    Public StartMode As TorlaBex.StartMode = TorlaBex.StartMode.Normal

    Private m_StartUpMode As String = "FullScreen"


    ''' <summary>
    ''' Controls are hidden during Load and revealed in Shown, so the form's contents appear only
    ''' once the window is on screen.
    ''' </summary>
    Private Sub TorlaBex_Startup_Load(sender As Object, e As System.EventArgs) Handles Me.Load
        For Each ctl As Control In Me.Controls
            ctl.Visible = False
        Next
    End Sub

    Private Sub TorlaBex_Startup_Shown(sender As Object, e As System.EventArgs) Handles Me.Shown
        For Each ctl As Control In Me.Controls
            ctl.Visible = True
        Next

        ' Checks the settings
        cbxShowOnStartup.Checked = My.Settings.ShowStartupModeSelection

        ' Preselecting index 1 raises SelectedIndexChanged, which sets StartMode before the user
        ' acts. The list must hold at least two items, or this throws.
        ListView1.Items.Item(1).Selected = True
        ListView1.Select()
        ListView1.SelectedItems(0).EnsureVisible()
    End Sub


    Private Sub ListView1_KeyUp(sender As Object, e As System.Windows.Forms.KeyEventArgs) Handles ListView1.KeyUp
        ' Enter confirms the current StartMode, just as double-click and the OK button do.
        If e.KeyCode = Keys.Enter Then
            Me.DialogResult = Windows.Forms.DialogResult.OK
            Me.Close()
        End If
    End Sub

    Private Sub ListView1_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ListView1.SelectedIndexChanged
        Try


            ' While one item is deselected before another is selected, SelectedItems is empty and
            ' this throws. The empty Catch then leaves StartMode unchanged.
            Dim item As ListViewItem = ListView1.SelectedItems(0)

            m_StartUpMode = item.Text

            ' Captions must match exactly, and text matching no case leaves StartMode as it was.
            ' For example, "Quad 2 Output" gives StartMode.Q2.
            Select Case m_StartUpMode
                Case "Dual View Output"
                    StartMode = StartMode.DualView

                Case "Full Screen Output"
                    StartMode = StartMode.Normal

                Case "Secondary Screen Output"
                    StartMode = StartMode.Secondary

                Case "Stretch Mode Output"
                    StartMode = StartMode.StretchView

                Case "Stretch Left"
                    StartMode = StartMode.Stretch_Left

                Case "Stretch Right"
                    StartMode = StartMode.Stretch_Right

                Case "Quad Output"
                    StartMode = StartMode.QuadView

                Case "Quad 1 Output"
                    StartMode = StartMode.Q1

                Case "Quad 2 Output"
                    StartMode = StartMode.Q2

                Case "Quad 3 Output"
                    StartMode = StartMode.Q3

                Case "Quad 4 Output"
                    StartMode = StartMode.Q4

                Case "Triple Output"
                    StartMode = StartMode.TripleView

                Case "Triple 1 Output"
                    StartMode = StartMode.T1

                Case "Triple 2 Output"
                    StartMode = StartMode.T2

                Case "Triple 3 Output"
                    StartMode = StartMode.T3

            End Select

        Catch ex As Exception

        End Try

    End Sub

    Private Sub btnOK_Click(sender As System.Object, e As System.EventArgs) Handles btnOK.Click
        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub
    Private Sub ListView1_DoubleClick(sender As Object, e As System.EventArgs) Handles ListView1.DoubleClick
        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub cbxShowOnStartup_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles cbxShowOnStartup.CheckedChanged
        ' Also fires when Shown loads the stored value into the box and it differs from the box's
        ' current state, which writes that same value back.
        My.Settings.ShowStartupModeSelection = cbxShowOnStartup.Checked

    End Sub

End Class
