''' <summary>
''' The settings window of the toolbox menu: the program's user settings (My.Settings: start-mode
''' picker, load last project and its path, see-through toolbox, advanced mode, recent files) in a
''' property grid; they are saved when the window closes.
''' </summary>
Public Class Settings
    Inherits System.Windows.Forms.Form

    Private WithEvents SettingsGrid As New PropertyGrid With {.Dock = DockStyle.Fill, .ToolbarVisible = False}

    Public Sub New()
        Me.Text = "Settings"
        Me.FormBorderStyle = FormBorderStyle.SizableToolWindow
        Me.ClientSize = New Size(320, 260)
        Me.Controls.Add(SettingsGrid)
    End Sub

    Private Sub Settings_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        SettingsGrid.SelectedObject = My.Settings
    End Sub

    Private Sub Settings_FormClosed(ByVal sender As Object, ByVal e As FormClosedEventArgs) Handles Me.FormClosed
        My.Settings.Save()
    End Sub
End Class
