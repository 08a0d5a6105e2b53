''' <summary>
''' The MPEG-2 encoder settings of the "Export Image Sequence + MPEG" job. Main shows it (one default
''' instance), keeps its ten settings in the project file and, on Start, takes the frame rate as one
''' frame's duration in 100 ns units (Framerate), as in the AVI export.
''' </summary>
Public Class MpegExportDialog
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' One frame's duration in 100 ns units (10,000,000 / fps), written only when Start is clicked,
    ''' so it holds 0 until then; 25 fps gives 400000.
    ''' </summary>
    Public Framerate As Integer

    ''' <summary>
    ''' Each box starts with a default Text rather than a selected item and stays editable, so typed
    ''' values reach btnStart_Click just as listed ones do.
    ''' </summary>
    Friend WithEvents cmbFrameRate As New ComboBox With {.Text = "25"}
    Friend WithEvents cbPreset As New ComboBox With {.Text = "MPEG-2"}
    Friend WithEvents cbProfile As New ComboBox With {.Text = "Main"}
    Friend WithEvents cbLevel As New ComboBox With {.Text = "High"}
    Friend WithEvents cbGOP As New ComboBox With {.Text = "15"}
    Friend WithEvents cbBFrames As New ComboBox With {.Text = "2"}
    Friend WithEvents cbMotionLevel As New ComboBox With {.Text = "Medium"}
    Friend WithEvents cbMotionRange As New ComboBox With {.Text = "32"}
    Friend WithEvents cbSceneChange As New ComboBox With {.Text = "On"}
    Friend WithEvents txtBitrate As New TextBox With {.Text = "25000"}
    Friend WithEvents lblFrameCount As New Label With {.Text = "0", .AutoSize = True}
    Friend WithEvents btnStart As New Button With {.Text = "Start Export", .Size = New Size(102, 23)}

    Public Sub New()
        cmbFrameRate.Items.AddRange(New Object() {"23.976", "24", "25", "29.97", "30", "50", "59.94", "60"})
        cbPreset.Items.AddRange(New Object() {"MPEG-2", "DVD", "HDV"})
        cbProfile.Items.AddRange(New Object() {"Simple", "Main", "High", "4:2:2"})
        cbLevel.Items.AddRange(New Object() {"Low", "Main", "High 1440", "High"})
        cbGOP.Items.AddRange(New Object() {"12", "15", "25", "30"})
        cbBFrames.Items.AddRange(New Object() {"0", "1", "2", "3"})
        cbMotionLevel.Items.AddRange(New Object() {"Low", "Medium", "High"})
        cbMotionRange.Items.AddRange(New Object() {"16", "32", "64", "128"})
        cbSceneChange.Items.AddRange(New Object() {"On", "Off"})
        ' rows and captions are parallel arrays, with captions(i) labelling rows(i), so an entry
        ' added to one must be added to the other at the same index.
        Dim rows() As Control = {cmbFrameRate, cbPreset, cbProfile, cbLevel, cbGOP, cbBFrames, cbMotionLevel, cbMotionRange, cbSceneChange, txtBitrate, lblFrameCount}
        Dim captions() As String = {"Frame Rate:", "Preset:", "Profile:", "Level:", "GOP:", "B-Frames:", "Motion Level:", "Motion Range:", "Scene Change:", "Bitrate (kbit/s):", "Total Frames:"}
        For i As Integer = 0 To rows.Length - 1
            ' Row i sits 26 px below row i-1, and its caption sits 3 px lower than its control;
            ' for example, row 10 (Total Frames) has its control at y 274 and its caption at y
            ' 277.
            Controls.Add(New Label With {.Text = captions(i), .Location = New Point(13, 17 + 26 * i), .AutoSize = True})
            rows(i).Location = New Point(110, 14 + 26 * i)
            ' Only the input boxes get the fixed 100x21 size; the frame count label keeps AutoSize
            ' so it can widen for long counts.
            If Not TypeOf rows(i) Is Label Then rows(i).Size = New Size(100, 21)
            Controls.Add(rows(i))
        Next
        ' With 11 rows the button lands at y 17 + 26*11 = 303, and the client area is 52 + 26*11 =
        ' 338 high, which leaves room beneath it.
        btnStart.Location = New Point(110, 17 + 26 * rows.Length)
        Controls.Add(btnStart)
        ClientSize = New Size(230, 52 + 26 * rows.Length)
        FormBorderStyle = Windows.Forms.FormBorderStyle.FixedToolWindow
        StartPosition = FormStartPosition.CenterParent
        Text = "MPEG Export Settings"
    End Sub

    ''' <summary>
    ''' The number of frames to export, shown in the dialog.
    ''' </summary>
    Public Property TotalFrameCount As Integer
        Get
            ' CInt throws if the label has been given text that is not a number.
            Return CInt(lblFrameCount.Text)
        End Get
        Set(ByVal value As Integer)
            ' The Integer is converted to the label's text implicitly.
            lblFrameCount.Text = value
        End Set
    End Property

    Private Sub btnStart_Click(sender As Object, e As EventArgs) Handles btnStart.Click
        ' The match is on the exact text. Each listed rate maps to 10,000,000 / fps, e.g. "30"
        ' gives 333333. "25" and any unlisted or typed value fall to Case Else, which gives 400000
        ' (25 fps).
        Select Case cmbFrameRate.Text
            Case "23.976"
                Framerate = 417084
            Case "24"
                Framerate = 416666
            Case "29.97"
                Framerate = 333667
            Case "30"
                Framerate = 333333
            Case "50"
                Framerate = 200000
            Case "59.94"
                Framerate = 166833
            Case "60"
                Framerate = 166666
            Case Else
                Framerate = 400000
        End Select
        ' Setting DialogResult on a modal form closes it and makes ShowDialog return OK.
        Me.DialogResult = Windows.Forms.DialogResult.OK
    End Sub
End Class
