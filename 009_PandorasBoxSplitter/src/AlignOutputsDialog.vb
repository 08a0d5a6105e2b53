''' <summary>
''' Asks for the start point, size, count and direction of a row of outputs that Main spreads edge to
''' edge over the canvas (AlignOutputsToFitScreen). Like its overlap twin, without the overlap; the
''' spacing divides by Count - 1, so the count starts at 2.
''' </summary>
Public Class AlignOutputsDialog
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' These public fields keep their initial values (0, and an empty Mode) until Align is pressed,
    ''' and Main reads them only after ShowDialog returns OK.
    ''' </summary>
    Public StartX As Integer = 0
    Public StartY As Integer = 0
    Public ScreenWidth As Integer
    Public ScreenHeight As Integer
    Public Count As Integer
    Public Mode As String = ""

    Friend WithEvents numX As New NumericUpDown With {.Location = New Point(64, 15), .Size = New Size(59, 20), .Maximum = 65536}
    Friend WithEvents numY As New NumericUpDown With {.Location = New Point(154, 15), .Size = New Size(59, 20), .Maximum = 65536}
    ''' <summary>
    ''' Width and height set the size of every output Main creates and also feed the spacing. For
    ''' example, a canvas of 1920, a width of 960 and Count 3 give a step of (1920-960)/2 = 480, so
    ''' x = 0, 480, 960.
    ''' </summary>
    Friend WithEvents numW As New NumericUpDown With {.Location = New Point(64, 41), .Size = New Size(59, 20), .Maximum = 65536, .Value = 1920}
    Friend WithEvents numH As New NumericUpDown With {.Location = New Point(154, 41), .Size = New Size(59, 20), .Maximum = 65536, .Value = 1080}
    ''' <summary>
    ''' The combo box keeps its default editable style, so Mode can hold any typed text. Main acts
    ''' only on the two exact item strings, and any other text leaves each output at 0, 0.
    ''' </summary>
    Friend WithEvents cmbMode As New ComboBox With {.Location = New Point(64, 67), .Size = New Size(102, 21)}
    Friend WithEvents numCount As New NumericUpDown With {.Location = New Point(64, 94), .Size = New Size(59, 20), .Minimum = 2, .Maximum = 65536, .Value = 3}
    Friend WithEvents btnStart As New Button With {.Location = New Point(64, 126), .Size = New Size(102, 23), .Text = "Align"}

    Public Sub New()
        cmbMode.Items.AddRange(New Object() {"Horizontal Align", "Vertical Align"})
        cmbMode.Text = "Horizontal Align"
        Controls.AddRange(New Control() {
            New Label With {.Text = "Start:  X", .Location = New Point(13, 17), .AutoSize = True}, numX,
            New Label With {.Text = "Y", .Location = New Point(134, 17), .AutoSize = True}, numY,
            New Label With {.Text = "Size:", .Location = New Point(13, 43), .AutoSize = True},
            New Label With {.Text = "W", .Location = New Point(43, 43), .AutoSize = True}, numW,
            New Label With {.Text = "H", .Location = New Point(133, 43), .AutoSize = True}, numH,
            New Label With {.Text = "Mode:", .Location = New Point(13, 70), .AutoSize = True}, cmbMode,
            New Label With {.Text = "Count:", .Location = New Point(13, 96), .AutoSize = True}, numCount, btnStart})
        ClientSize = New Size(229, 161)
        FormBorderStyle = Windows.Forms.FormBorderStyle.FixedToolWindow
        StartPosition = FormStartPosition.CenterParent
        Text = "Align Outputs to fit Screen"
    End Sub

    ''' <summary>
    ''' All values are copied before DialogResult is set, because setting it on a modal form closes
    ''' the dialog and hands OK back to Main, which then reads these fields.
    ''' </summary>
    Private Sub btnStart_Click(sender As Object, e As EventArgs) Handles btnStart.Click
        StartX = numX.Value
        StartY = numY.Value
        ScreenWidth = numW.Value
        ScreenHeight = numH.Value
        Count = numCount.Value
        Mode = cmbMode.Text
        Me.DialogResult = Windows.Forms.DialogResult.OK
    End Sub
End Class
