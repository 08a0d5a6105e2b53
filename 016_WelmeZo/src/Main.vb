Imports System.IO
Imports System.Text
Imports System.Threading
Imports System.Threading.Thread
Imports System.ComponentModel
Imports System.Drawing.Drawing2D
Imports System.Drawing.Imaging
Imports System.Runtime.InteropServices

Imports Vcl

Imports Sellaza.Interop.Wbocx

Imports Mitov
Imports Mitov.PhysicalTypes

Imports BitmapProcessing

Imports System.Diagnostics

''' <summary>
''' Turns a dome image into a rectangular strip: each output column is an angle around the centre of
''' the input frame, and each row is a distance out from that centre. One file at a time,
''' LoadFirstImage fills m_inputImg, ProcessBitmap calls CalcLongitutdeLattitude to fill
''' m_outputImg, and the paint handlers letterbox both images. A folder is dealt by FillBatches into
''' up to eight lists, each walked by its own worker thread through ProcessBitmapBatch. Workers take
''' their format, size, target and OS flag from t_ fields that UI handlers write under SyncLock Me.
''' The same lock guards t_stopBatch and discbusy, which lets one thread write to disk at a time.
''' </summary>
Public Class Main

#Region "declarations"

    ' Project was made for spherical immersive projection mapping

    ' It was tested with : 
    ' - Mental Images Sphere Mapping http://www.mentalimages.de/products/mental-ray/mental-ray-how-tos/approximating-a-dome-environment.html
    ' - Domemaster3D


    'Version
    Private Revision As String = "Rev 15"


    'Batch thread variables 
    Dim m_fileCount As Integer = 0
    ''' <summary>
    ''' m_fileCount is the number of images FillBatches last found. m_fileIndex counts finished
    ''' files; UpdateGui advances it on the UI thread, and a batch is complete when the two are
    ''' equal.
    ''' </summary>
    Dim m_fileIndex As Integer = 0
    ''' <summary>
    ''' Batchlist1 to Batchlist8 each feed one worker thread, and FillBatches deals files to them in
    ''' turn. The Collection key is the full path, so a list holds each path once.
    ''' </summary>
    Dim Batchlist1 As New Collection
    Dim Batchlist2 As New Collection
    Dim Batchlist3 As New Collection
    Dim Batchlist4 As New Collection
    Dim Batchlist5 As New Collection
    Dim Batchlist6 As New Collection
    Dim Batchlist7 As New Collection
    Dim Batchlist8 As New Collection

    ''' <summary>
    ''' Filled from Environment.ProcessorCount in Main_Load. With high performance on, it sets how
    ''' many of the eight lists FillBatches uses, capped at eight.
    ''' </summary>
    Dim LogicalProcessorCount As Integer


    'Skinning
    Public Dskin As New Skinning
    ''' <summary>
    ''' isXP is read on the UI thread and t_OSisXP is the copy the worker threads read under
    ''' SyncLock Me. Main_Load is the only place either is set.
    ''' </summary>
    Dim isXP As Boolean = False

    Dim t_OSisXP As Boolean = False


#End Region

    ''' <summary>
    ''' The image pair shown in the previews: LoadFirstImage fills m_inputImg and ProcessBitmap
    ''' replaces m_outputImg. Both are set to Nothing at batch start, because the workers load into
    ''' bitmaps of their own.
    ''' </summary>
    Dim m_inputImg As Bitmap
    Dim m_outputImg As Bitmap

    'Variables for remembering active folders
    Public LastFileFolder As String = "" 'File reference
    ''' <summary>
    ''' isBatching makes both paint handlers draw the batching picture instead of images. discbusy,
    ''' guarded by SyncLock Me, is held by the one worker that is saving a file at that moment.
    ''' </summary>
    Dim isBatching As Boolean
    Dim discbusy As Boolean

    ''' <summary>
    ''' These seed the folder dialogs, and lastsourceFolder is also the folder RefreshInputFolder
    ''' scans.
    ''' </summary>
    Public lastsourceFolder As String = "" 'Batch Source Folder
    Public lasttargetFolder As String = "" 'Batch Target Folder

    'thread safe value holder
    Dim t_numWidthValue As Integer = 1024
    ''' <summary>
    ''' Copies of UI values for the worker threads: UI handlers write them under SyncLock Me and
    ''' ProcessBitmapBatch reads them under the same lock. Width and height start at 1024 and follow
    ''' the NumericUpDowns only once meloaded is True.
    ''' </summary>
    Dim t_numHeightValue As Integer = 1024
    Dim t_cbxResizeChecked As Boolean

    'Time remaining variables
    Dim remainingmillisec As Integer
    Dim remainingsec As Double
    Dim remainingmin As Integer
    Dim remaininghours As Integer

    'Multicore Batching - 8 Threads
    Dim t_batch1 As Thread
    ''' <summary>
    ''' btnBatch_Click creates either t_batch1 alone or all eight threads, each running the matching
    ''' BatchN method.
    ''' </summary>
    Dim t_batch2 As Thread
    Dim t_batch3 As Thread
    Dim t_batch4 As Thread
    Dim t_batch5 As Thread
    Dim t_batch6 As Thread
    Dim t_batch7 As Thread
    Dim t_batch8 As Thread

    'Batching thread safe variables
    Dim t_targetpath As String 'Output path
    ''' <summary>
    ''' Each worker polls t_stopBatch before taking its next file. t_targetpath and t_cmbFormatText
    ''' are the output folder and the format name that ProcessBitmapBatch uses to name and encode
    ''' each file.
    ''' </summary>
    Dim t_stopBatch As Boolean 'Stop Batch?
    Dim t_cmbFormatText As String 'Output Format
    ''' <summary>
    ''' Stays False until Main_Shown has run LoadSettings, so the ValueChanged handlers copy nothing
    ''' before that point.
    ''' </summary>
    Dim meloaded As Boolean = False

    'Batching-Progress indicator
    Private Delegate Sub DoGuiUpdates(ByVal msg As Integer())



    'Variables for AVI Export
    Public AviEnded As Boolean
    ''' <summary>
    ''' AviOutFrameIndex counts the frame being written, starting at 1. AviEnded stops
    ''' DsVideoLogger1_Progress from finishing twice. AbortExport is checked before each frame, and
    ''' exporting is True while StartAVILogging runs.
    ''' </summary>
    Public AviOutFrameIndex As Integer = 1
    Public AbortExport As Boolean = False
    Public exporting As Boolean
    'Subfolder export as the AVI export dialog reads it: this program exports one folder, so it stays off
    Friend cbxIncludeSubFolders As New CheckBox
    Public SubFolderFilesInRoot As Boolean
    Public SubFolderStartFileName As String
    Public SubFolderList() As String
    Public SubFolderListIndex As Integer
    ''' <summary>
    ''' A single buffer reused for every frame StartAVILogging sends to the filter.
    ''' </summary>
    Private ABuffer As New Mitov.VideoLab.VideoBuffer


#Region "Form-VB functions"

    'Magick.NET's native library (PSD through Graphics Mill) loads before anything else (see MagickNative)
    Shared Sub New()
        MagickNative.Load()
    End Sub

    ''' <summary>
    ''' Runs once before the form is shown. It applies the skin, records whether the OS name
    ''' contains Windows XP, shows the revision, clears the AVI progress label and reads the
    ''' processor count. The XP flag switches on the 8192-pixel limits in loading, painting and
    ''' batching.
    ''' </summary>
    Private Sub Main_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        'Apply skin

        Dskin.Apply(0, "PB_Dark")


        'Check if OS is XP Needed for batch processing and multicore processing
        Dim t_osFullName As String = My.Computer.Info.OSFullName.ToString
        Dim t_osversion = My.Computer.Info.OSVersion
        If My.Computer.Info.OSFullName.ToString.Contains("Windows XP") Then
            isXP = True

            'Batching 
            SyncLock Me

                ' Worker threads read t_OSisXP under this lock, so it is written under the same
                ' lock.
                t_OSisXP = True

            End SyncLock

        End If


        'Display Revision on App Window
        lblRev.Text = Revision

        Label8.Text = ""

        'Get the number of processors on this machine
        LogicalProcessorCount = Environment.ProcessorCount

        ' Any exception from the codec unlock is swallowed, so start-up goes on whatever the
        ' result.
        Try
            J2K_Codec.Unlock("YOUR_J2K_LICENSE_KEY")
        Catch ex As Exception
        End Try

    End Sub
    ''' <summary>
    ''' Writes the settings, then minimizes and hides the window. e.Cancel is not set, so the form
    ''' still closes after this handler.
    ''' </summary>
    Private Sub Main_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing

        SaveSettings()

        WindowState = FormWindowState.Minimized
        Me.Hide()

    End Sub

#End Region

#Region "Fileloading"


    ''' <summary>
    ''' LastFileFolder holds the full path of the last chosen file, not only its folder, so the
    ''' dialog opens on that file. After OK the path is replaced and RefreshFile loads it into the
    ''' input preview only. The output stays empty until Convert.
    ''' </summary>
    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click 'Open single image


        Dim fd As OpenFileDialog = New OpenFileDialog()
        Dim strFileName As String


        If LastFileFolder <> "" Then
            fd.FileName = LastFileFolder 'Set the path to the last path (it might have been changed by code in RefreshFileName())
        End If

        fd.Filter = "All Files (*.*)|*.*|Bitmap (*.bmp)|*.bmp|GIF (*.gif)|*.gif|Jpeg (*.jpg)|*.jpg|JPEG 2000 (*.jp2)|*.jp2|JPEG 2000 (*.j2k)|*.j2k|PNG (*.png)|*.png|PSD (*.psd)|*.psd|TGA (*.tga)|*.tga|TIF (*.tif)|*.tif|TIFF (*.tiff)|*.tiff|DDS (*.dds)|*.dds|SNP (*.snp)|*.snp"

        If fd.ShowDialog() = DialogResult.OK Then

            'Refresh fd.FileName in order to retain the last opened file and not allow grayed-out "Files of Type" due to programatically changed LastFileFolder

            txtFile.Text = fd.FileName.ToString() 'display the filename in the textbox
            LastFileFolder = fd.FileName.ToString()

            RefreshFile()

        End If

    End Sub
    ''' <summary>
    ''' Reloads LastFileFolder from disk. LoadFirstImage clears m_outputImg, so the output preview
    ''' stays empty until Convert is pressed again.
    ''' </summary>
    Private Sub btnRefreshFile_Click(sender As Object, e As EventArgs) Handles btnRefreshFile.Click 'reloads the output image

        RefreshFile()

    End Sub


    ''' <summary>
    ''' Always reloads the single-file path with updateUI set, so both panels repaint.
    ''' </summary>
    Private Sub RefreshFile()

        LoadFirstImage(LastFileFolder, True) 'refresh first image

    End Sub

    ''' <summary>
    ''' Loads filename into m_inputImg by its extension and, when updateUI is set, suspends and then
    ''' repaints both panels around the load. Both images are dropped and a full collection runs
    ''' first, so the old bitmaps can be reclaimed before a new, possibly large one is allocated.
    ''' The output is not rebuilt here; callers that need it call ProcessBitmap afterwards, as
    ''' StartAVILogging does.
    ''' </summary>
    Private Sub LoadFirstImage(ByVal filename As String, ByVal updateUI As Boolean)

        ' Only the TGA converter is handed formatInfo; every other format keeps this text in the
        ' info label.
        Dim formatInfo As String = "24bit RGB"

        If updateUI Then
            PanelInput.SuspendLayout()
            PanelOutput.SuspendLayout()
        End If

        Try


            m_inputImg = Nothing
            m_outputImg = Nothing
            GC.Collect()
            GC.WaitForPendingFinalizers()

            ' The extension is lower-cased, so IMAGE.PSD and image.psd take the same branch. A
            ' name without an extension gives an empty string and falls to Case Else.
            Dim fileExtension As String = System.IO.Path.GetExtension(filename).ToLower
            Select Case fileExtension.ToLower
                Case ".tga"


                    m_inputImg = TGA_Converter.ConvertTga2Bmp(filename, formatInfo)

                Case ".psd"

                    ' The PSD is decoded into a Graphics Mill bitmap, converted to a GDI+ bitmap,
                    ' and the Graphics Mill object is disposed once the conversion has returned.
                    Dim bitmap As New Aurigma.GraphicsMill.Bitmap
                    bitmap.Load(filename)
                    m_inputImg = bitmap.ToGdiplusBitmap

                    bitmap.Dispose()

                Case ".jp2" 'Load JPEG 2000 (GraphicsMill 4.9 JPEG2000 dll)
                    m_inputImg = J2K_Codec.GetJ2K(filename)


                Case ".j2k" 'Load JPEG 2000 (GraphicsMill 4.9 JPEG2000 dll)
                    m_inputImg = J2K_Codec.GetJ2K(filename)


                Case ".dds" 'Load Direct Draw Surface
                    ' LoadDDSFile and LoadSNPFile fill m_inputImg through their ByRef parameter.
                    ' An SNP of a type they do not unpack leaves it Nothing; the size test below
                    ' then throws on it and the Catch shows the generic error.
                    LoadDDSFile(m_inputImg, filename)


                Case ".snp" 'Load SNP Wavelet Compressed Dds File (optimized for realtime playback)
                    LoadSNPFile(m_inputImg, filename)

                Case Else

                    ' Formats GDI+ reads from a stream. Any other extension leaves through Exit
                    ' Sub with m_inputImg already cleared and no message shown.
                    If fileExtension.ToLower = ".bmp" Or fileExtension.ToLower = ".gif" Or fileExtension.ToLower = ".jpg" Or fileExtension.ToLower = ".jpeg" Or fileExtension.ToLower = ".tif" Or fileExtension.ToLower = ".tiff" Or fileExtension.ToLower = ".png" Then

                        'Loading method with reduced idle ram usage, increased peak ram usage
                        'Note: Application will use more maximum ram when loading an image. After loading an image the allocated ram will be massively reduced.
                        Dim file As New System.IO.FileStream(filename, IO.FileMode.Open, IO.FileAccess.Read)
                        m_inputImg = System.Drawing.Bitmap.FromStream(file)

                        file.Close()

                    Else
                        Exit Sub
                    End If

            End Select

            ' Images up to 8192 on both sides get the info label; a 4096x2048 TGA, for example,
            ' shows "4096x2048 24bit RGB Aspect: 2.000". Larger images are dropped with a message
            ' on XP only. Elsewhere they are kept and the label keeps its old text.
            If m_inputImg.Width <= 8192 And m_inputImg.Height <= 8192 Then
                lblFileInfo.Text = m_inputImg.Width & "x" & m_inputImg.Height & " " & formatInfo & " Aspect: " & Format((m_inputImg.Width / m_inputImg.Height), "0.000")
            Else
                If isXP Then
                    Sellaza.Tools.Ui.MsgBox.Show( _
                                        "Image is larger than 8912 px in width or height." & ControlChars.CrLf & ControlChars.CrLf & _
                                        "Imagesize: " & m_inputImg.Width & "x" & m_inputImg.Height & " px", _
                                        "Imagesize exceeded!", _
                                        MessageBoxButtons.OK,
                                        MessageBoxIcon.None,
                                        MessageBoxDefaultButton.Button1)


                    m_inputImg = Nothing
                    GC.Collect()
                    GC.WaitForPendingFinalizers()
                End If
            End If

        Catch ex As Exception

            ' The exception text is searched for cmyk, so a loader failure that mentions it gets
            ' its own message; every other failure gets the generic one.
            If ex.ToString.ToLower.Contains("cmyk") Then
                Sellaza.Tools.Ui.MsgBox.Show("Error - could not open CMYK file.", Nothing, MessageBoxButtons.OK, MessageBoxIcon.None, MessageBoxDefaultButton.Button1)
            Else
                Sellaza.Tools.Ui.MsgBox.Show("Error - could not open file.", Nothing, MessageBoxButtons.OK, MessageBoxIcon.None, MessageBoxDefaultButton.Button1)
            End If

        End Try

        ' Resumes the layout suspended above and repaints only when updateUI is set.
        ' StartAVILogging passes False, so nothing repaints for each frame.
        If updateUI Then
            PanelInput.ResumeLayout()
            PanelOutput.ResumeLayout()
            PanelInput.Invalidate()
            PanelOutput.Invalidate()
        End If

    End Sub


#End Region

#Region "Draw"

    ''' <summary>
    ''' Draws the background, then letterboxes m_inputImg. Comparing aspects picks the side that
    ''' fills the panel; the other side is scaled to keep the image's aspect and centred. The
    ''' leftover strips are filled black and a blue frame is drawn around the picture.
    ''' </summary>
    Private Sub PanelInput_Paint(ByVal sender As System.Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles PanelInput.Paint

        'Draw the input image scaled to fit the preview panel.

        e.Graphics.SmoothingMode = SmoothingMode.HighSpeed
        e.Graphics.InterpolationMode = Drawing2D.InterpolationMode.NearestNeighbor

        ' During a batch the preview images are Nothing, so only the batching picture is drawn.
        If isBatching Then
            e.Graphics.DrawImage(My.Resources.Batching, 0, 0, PanelInput.Width, PanelInput.Height)
            Exit Sub
        End If


        e.Graphics.DrawImage(My.Resources.BG, 0, 0, PanelInput.Width, PanelInput.Height)

        If m_inputImg IsNot Nothing Then 'make sure an image is loaded in

            ' On XP, an image larger than 8192 in both width and height is not drawn; every other
            ' size goes on to be scaled.
            If isXP = True And m_inputImg.Width > 8192 And m_inputImg.Height > 8192 Then
                Exit Sub
            End If

            Dim drawnwidth As Integer
            Dim drawnheight As Integer

            Dim previewPanelAspect As Double = PanelInput.Width / PanelInput.Height  'determine aspect values
            Dim inputImgAspect As Double = m_inputImg.Width / m_inputImg.Height

            ' Wider than the panel: full width, reduced height. A 4096x1024 image (aspect 4.0) in
            ' a 400x300 panel (1.333) gets drawnheight = 400 / 4 = 100, drawn from y = 150 - 50 =
            ' 100, with black bars above and below.
            If inputImgAspect > previewPanelAspect Then 'image wider or taller than preview box
                drawnwidth = PanelInput.Width
                drawnheight = drawnwidth / inputImgAspect

                e.Graphics.FillRectangle(Brushes.Black, 0, 0, PanelOutput.Width, CSng((PanelOutput.Height / 2) - (drawnheight / 2))) 'Black Bar
                e.Graphics.FillRectangle(Brushes.Black, 0, CSng((PanelOutput.Height / 2) + (drawnheight / 2) - 1), PanelOutput.Width, CSng((PanelOutput.Height / 2) - (drawnheight / 2) + 1)) 'Black Bar

                e.Graphics.DrawImage(m_inputImg, 0, CSng(PanelInput.Height / 2 - drawnheight / 2), drawnwidth, drawnheight)
                e.Graphics.DrawRectangle(Pens.RoyalBlue, 0, CSng((PanelOutput.Height / 2) - (drawnheight / 2)), drawnwidth - 3, drawnheight - 1)

            ElseIf inputImgAspect < previewPanelAspect Then
                ' Taller than the panel: full height, reduced width. A 1024x1024 image in a
                ' 400x300 panel is drawn 300x300 from x = 200 - 150 = 50, with bars left and
                ' right.
                drawnheight = PanelInput.Height
                drawnwidth = drawnheight * inputImgAspect

                e.Graphics.FillRectangle(Brushes.Black, 0, 0, CSng((PanelOutput.Width / 2) - (drawnwidth / 2) + 1), PanelOutput.Height) 'Black Bar
                e.Graphics.FillRectangle(Brushes.Black, CSng((PanelOutput.Width / 2) + (drawnwidth / 2)), 0, CSng((PanelOutput.Width / 2) - (drawnwidth / 2)), PanelOutput.Height) 'Black Bar

                e.Graphics.DrawImage(m_inputImg, CSng(PanelInput.Width / 2 - drawnwidth / 2), 0, drawnwidth, drawnheight)
                e.Graphics.DrawRectangle(Pens.RoyalBlue, CSng((PanelOutput.Width / 2) - (drawnwidth / 2)), 0, drawnwidth - 1, drawnheight - 3)

            ElseIf inputImgAspect = previewPanelAspect Then
                ' Only an exact Double match of the two aspects lands here; the image then fills
                ' the panel with no bars and no frame.
                drawnheight = PanelInput.Height
                drawnwidth = PanelInput.Width

                e.Graphics.DrawImage(m_inputImg, 0, 0, drawnwidth, drawnheight)
            End If

        End If

    End Sub

    ''' <summary>
    ''' The same letterboxing as PanelInput_Paint, applied to m_outputImg over the wide background
    ''' picture.
    ''' </summary>
    Private Sub PanelOutput_Paint(ByVal sender As System.Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles PanelOutput.Paint

        'Draw the output image scaled to fit the preview panel.

        e.Graphics.SmoothingMode = SmoothingMode.HighSpeed
        e.Graphics.InterpolationMode = Drawing2D.InterpolationMode.NearestNeighbor

        If isBatching Then
            e.Graphics.DrawImage(My.Resources.Batching, 0, 0, PanelOutput.Width, PanelOutput.Height)
            Exit Sub
        End If


        e.Graphics.DrawImage(My.Resources.BG_wide, 0, 0, PanelOutput.Width, PanelOutput.Height)

        If m_outputImg IsNot Nothing Then 'make sure an image is loaded in
            If isXP = True And m_inputImg.Width > 8192 And m_inputImg.Height > 8192 Then
                Exit Sub
            End If


            Dim drawnwidth As Integer
            Dim drawnheight As Integer

            Dim previewPanelAspect As Double = PanelOutput.Width / PanelOutput.Height  'determine aspect values
            Dim outputImgAspect As Double = m_outputImg.Width / m_outputImg.Height

            If outputImgAspect > previewPanelAspect Then 'image wider or taller than preview box
                drawnwidth = PanelOutput.Width
                drawnheight = drawnwidth / outputImgAspect

                e.Graphics.FillRectangle(Brushes.Black, 0, 0, PanelOutput.Width, CSng((PanelOutput.Height / 2) - (drawnheight / 2))) 'Black Bar
                e.Graphics.FillRectangle(Brushes.Black, 0, CSng((PanelOutput.Height / 2) + (drawnheight / 2) - 1), PanelOutput.Width, CSng((PanelOutput.Height / 2) - (drawnheight / 2) + 1)) 'Black Bar

                e.Graphics.DrawImage(m_outputImg, 0, CSng(PanelOutput.Height / 2 - drawnheight / 2), drawnwidth, drawnheight)
                e.Graphics.DrawRectangle(Pens.RoyalBlue, 0, CSng((PanelOutput.Height / 2) - (drawnheight / 2)), drawnwidth - 3, drawnheight - 1)

            ElseIf outputImgAspect < previewPanelAspect Then
                drawnheight = PanelOutput.Height
                drawnwidth = drawnheight * outputImgAspect

                e.Graphics.FillRectangle(Brushes.Black, 0, 0, CSng((PanelOutput.Width / 2) - (drawnwidth / 2) + 1), PanelOutput.Height) 'Black Bar
                e.Graphics.FillRectangle(Brushes.Black, CSng((PanelOutput.Width / 2) + (drawnwidth / 2)), 0, CSng((PanelOutput.Width / 2) - (drawnwidth / 2)), PanelOutput.Height) 'Black Bar


                e.Graphics.DrawImage(m_outputImg, CSng(PanelOutput.Width / 2 - drawnwidth / 2), 0, drawnwidth, drawnheight)
                e.Graphics.DrawRectangle(Pens.RoyalBlue, CSng((PanelOutput.Width / 2) - (drawnwidth / 2)), 0, drawnwidth - 1, drawnheight - 3)

            ElseIf outputImgAspect = previewPanelAspect Then
                drawnheight = PanelOutput.Height
                drawnwidth = PanelOutput.Width

                e.Graphics.DrawImage(m_outputImg, 0, 0, drawnwidth, drawnheight)
            End If
        End If


    End Sub

#End Region

#Region "Bitmap Processing"


    ''' <summary>
    ''' Builds m_outputImg from m_inputImg for the format chosen in cmbFormat. The cases differ only
    ''' in whether alpha is kept: BMP 32bit, PNG 32bit and both RGBA DDS choices pass True, the rest
    ''' pass False. With resize on, the size comes from numWidth and numHeight; otherwise it is
    ''' derived from the input height. Format text that matches no case leaves m_outputImg as
    ''' Nothing.
    ''' </summary>
    Private Sub ProcessBitmap(ByVal updateUI As Boolean)

        ' Without an input image, m_outputImg keeps its previous image and the preview is not
        ' invalidated.
        If m_inputImg Is Nothing Then 'don't continue without an input image to work with!
            Exit Sub
        End If

        Dim d As Double


        ' The previous output is released and collected before CalcLongitutdeLattitude allocates
        ' the new one, so its memory can be reclaimed first.
        m_outputImg = Nothing
        GC.Collect()
        GC.WaitForPendingFinalizers()

        Select Case cmbFormat.Text


            Case "BMP 24bit"


                If cbxResize.Checked Then

                    'Get offsets and calculate transform graph
                    CalcLongitutdeLattitude(Convert.ToInt32(numWidth.Value), Convert.ToInt32(numHeight.Value), m_inputImg, m_outputImg, False)
                Else

                    Dim t_outputImageWidth As Integer
                    Dim t_outputImageHeight As Integer

                    ' The automatic size is 2H wide by H/2 high: a 2048-high input gives d = 1024
                    ' and a 4096x1024 output. Assigning to Integer rounds, so a 1025-high input
                    ' gives 2050 wide and 512 high, because 512.5 rounds to the even 512.
                    d = m_inputImg.Height / 2
                    t_outputImageWidth = d * 4
                    t_outputImageHeight = m_inputImg.Height / 2

                    'Get offsets and calculate transform graph
                    CalcLongitutdeLattitude(t_outputImageWidth, t_outputImageHeight, m_inputImg, m_outputImg, False)

                End If

            Case "BMP 32bit"
                If cbxResize.Checked Then

                    'Get offsets and calculate transform graph
                    CalcLongitutdeLattitude(Convert.ToInt32(numWidth.Value), Convert.ToInt32(numHeight.Value), m_inputImg, m_outputImg, True)
                Else

                    Dim t_outputImageWidth As Integer
                    Dim t_outputImageHeight As Integer

                    d = m_inputImg.Height / 2
                    t_outputImageWidth = d * 4
                    t_outputImageHeight = m_inputImg.Height / 2

                    'Get offsets and calculate transform graph
                    CalcLongitutdeLattitude(t_outputImageWidth, t_outputImageHeight, m_inputImg, m_outputImg, True)

                End If

            Case "PNG 32bit"
                If cbxResize.Checked Then

                    'Get offsets and calculate transform graph
                    CalcLongitutdeLattitude(Convert.ToInt32(numWidth.Value), Convert.ToInt32(numHeight.Value), m_inputImg, m_outputImg, True)
                Else

                    Dim t_outputImageWidth As Integer
                    Dim t_outputImageHeight As Integer

                    d = m_inputImg.Height / 2
                    t_outputImageWidth = d * 4
                    t_outputImageHeight = m_inputImg.Height / 2

                    'Get offsets and calculate transform graph
                    CalcLongitutdeLattitude(t_outputImageWidth, t_outputImageHeight, m_inputImg, m_outputImg, True)

                End If

            Case "PNG 24bit"
                If cbxResize.Checked Then

                    'Get offsets and calculate transform graph
                    CalcLongitutdeLattitude(Convert.ToInt32(numWidth.Value), Convert.ToInt32(numHeight.Value), m_inputImg, m_outputImg, False)
                Else

                    Dim t_outputImageWidth As Integer
                    Dim t_outputImageHeight As Integer

                    d = m_inputImg.Height / 2
                    t_outputImageWidth = d * 4
                    t_outputImageHeight = m_inputImg.Height / 2

                    'Get offsets and calculate transform graph
                    CalcLongitutdeLattitude(t_outputImageWidth, t_outputImageHeight, m_inputImg, m_outputImg, False)

                End If


            Case "DDS (RGB)"
                If cbxResize.Checked Then

                    'Get offsets and calculate transform graph
                    CalcLongitutdeLattitude(Convert.ToInt32(numWidth.Value), Convert.ToInt32(numHeight.Value), m_inputImg, m_outputImg, False)
                Else

                    Dim t_outputImageWidth As Integer
                    Dim t_outputImageHeight As Integer

                    d = m_inputImg.Height / 2
                    t_outputImageWidth = d * 4
                    t_outputImageHeight = m_inputImg.Height / 2

                    'Get offsets and calculate transform graph
                    CalcLongitutdeLattitude(t_outputImageWidth, t_outputImageHeight, m_inputImg, m_outputImg, False)

                End If

            Case "DDS (RGBA)"
                If cbxResize.Checked Then

                    'Get offsets and calculate transform graph
                    CalcLongitutdeLattitude(Convert.ToInt32(numWidth.Value), Convert.ToInt32(numHeight.Value), m_inputImg, m_outputImg, True)
                Else

                    Dim t_outputImageWidth As Integer
                    Dim t_outputImageHeight As Integer

                    d = m_inputImg.Height / 2
                    t_outputImageWidth = d * 4
                    t_outputImageHeight = m_inputImg.Height / 2

                    'Get offsets and calculate transform graph
                    CalcLongitutdeLattitude(t_outputImageWidth, t_outputImageHeight, m_inputImg, m_outputImg, True)

                End If

            Case "DDS (RGB).snp"
                If cbxResize.Checked Then

                    'Get offsets and calculate transform graph
                    CalcLongitutdeLattitude(Convert.ToInt32(numWidth.Value), Convert.ToInt32(numHeight.Value), m_inputImg, m_outputImg, False)
                Else

                    Dim t_outputImageWidth As Integer
                    Dim t_outputImageHeight As Integer

                    d = m_inputImg.Height / 2
                    t_outputImageWidth = d * 4
                    t_outputImageHeight = m_inputImg.Height / 2

                    'Get offsets and calculate transform graph
                    CalcLongitutdeLattitude(t_outputImageWidth, t_outputImageHeight, m_inputImg, m_outputImg, False)

                End If


            Case "DDS (RGBA).snp"
                If cbxResize.Checked Then

                    'Get offsets and calculate transform graph
                    CalcLongitutdeLattitude(Convert.ToInt32(numWidth.Value), Convert.ToInt32(numHeight.Value), m_inputImg, m_outputImg, True)
                Else

                    Dim t_outputImageWidth As Integer
                    Dim t_outputImageHeight As Integer

                    d = m_inputImg.Height / 2
                    t_outputImageWidth = d * 4
                    t_outputImageHeight = m_inputImg.Height / 2

                    'Get offsets and calculate transform graph
                    CalcLongitutdeLattitude(t_outputImageWidth, t_outputImageHeight, m_inputImg, m_outputImg, True)

                End If


            Case "JPEG(HQ)"
                If cbxResize.Checked Then

                    'Get offsets and calculate transform graph
                    CalcLongitutdeLattitude(Convert.ToInt32(numWidth.Value), Convert.ToInt32(numHeight.Value), m_inputImg, m_outputImg, False)
                Else

                    Dim t_outputImageWidth As Integer
                    Dim t_outputImageHeight As Integer

                    d = m_inputImg.Height / 2
                    t_outputImageWidth = d * 4
                    t_outputImageHeight = m_inputImg.Height / 2

                    'Get offsets and calculate transform graph
                    CalcLongitutdeLattitude(t_outputImageWidth, t_outputImageHeight, m_inputImg, m_outputImg, False)

                End If


        End Select

        'Update the output image preview
        If updateUI Then PanelOutput.Invalidate()

        ' A last collection runs after each conversion, including the AVI path, where this method
        ' runs once per frame.
        GC.Collect()
        GC.WaitForPendingFinalizers()

    End Sub
    ''' <summary>
    ''' Converts and saves one file on a worker thread, returning True once it is written. It loads
    ''' into local bitmaps so threads do not share an image, builds the output the way ProcessBitmap
    ''' does, then saves it in the target folder under the input's base name with the chosen
    ''' format's extension. Any load or save failure returns False, and the worker still reports the
    ''' file to UpdateGui as done.
    ''' </summary>
    Private Function ProcessBitmapBatch(ByVal filename As String) As Boolean

        'Get thread safe values
        Dim SV_cmbFormatText As String
        Dim SV_cbxResizeChecked As Boolean
        Dim SV_numHeightValue As Integer
        Dim SV_numWidthValue As Integer

        Dim SV_target As String
        Dim SV_isXP As Boolean

        ' Format, size, target and OS flag are copied in one lock, so a UI change during this file
        ' cannot mix old and new values among them.
        SyncLock Me

            SV_cmbFormatText = t_cmbFormatText
            SV_cbxResizeChecked = t_cbxResizeChecked

            SV_numHeightValue = t_numHeightValue
            SV_numWidthValue = t_numWidthValue

            SV_target = t_targetpath

            SV_isXP = t_OSisXP

        End SyncLock


        'Process one single bitmap for batcher
        If filename IsNot Nothing Then

            ' This block runs only for a filename that is not Nothing; otherwise the function
            ' falls through to its end and returns the default False. Each file starts with a
            ' collection so the previous file's bitmaps can be reclaimed.
            GC.Collect()
            GC.WaitForPendingFinalizers()

            Dim t_inputImg As Bitmap = Nothing
            Dim t_outputImg As Bitmap = Nothing

            Try
                Dim formatInfo As String = ""

                Dim fileExtension As String = System.IO.Path.GetExtension(filename).ToLower
                Select Case fileExtension.ToLower
                    Case ".tga"

                        ' Unlike LoadFirstImage, the TGA, PSD and stream results are copied into a
                        ' new Bitmap, so the thread works on its own copy and not on the loader's
                        ' object.
                        t_inputImg = New Bitmap(TGA_Converter.ConvertTga2Bmp(filename, formatInfo))


                    Case ".psd"

                        Dim bitmap As New Aurigma.GraphicsMill.Bitmap
                        bitmap.Load(filename)
                        t_inputImg = New Bitmap(bitmap.ToGdiplusBitmap)

                    Case ".j2k" 'Load JPEG 2000 (GraphicsMill 4.9 JPEG2000 dll)
                        t_inputImg = J2K_Codec.GetJ2K(filename)


                    Case ".jp2" 'Load JPEG 2000 (GraphicsMill 4.9 JPEG2000 dll)
                        t_inputImg = J2K_Codec.GetJ2K(filename)


                    Case ".dds" 'Load Direct Draw Surface
                        LoadDDSFile(t_inputImg, filename)


                    Case ".snp" 'Load SNP Wavelet Compressed Dds File (optimized for realtime playback)
                        LoadSNPFile(t_inputImg, filename)

                    Case Else

                        If fileExtension.ToLower = ".bmp" Or fileExtension.ToLower = ".gif" Or fileExtension.ToLower = ".jpg" Or fileExtension.ToLower = ".jpeg" Or fileExtension.ToLower = ".tif" Or fileExtension.ToLower = ".tiff" Or fileExtension.ToLower = ".png" Then

                            'Loading method with reduced idle ram usage, increased peak ram usage
                            'Note: Application will use more maximum ram when loading an image. After loading an image the allocated ram will be massively reduced.
                            Dim file As New System.IO.FileStream(filename, IO.FileMode.Open, IO.FileAccess.Read)
                            t_inputImg = New System.Drawing.Bitmap(System.Drawing.Bitmap.FromStream(file))

                            file.Close()

                        Else
                            ' Unknown extensions return False. Every extension FillBatches lists
                            ' is handled by one of these cases.
                            Return False
                        End If

                End Select
            Catch

                ' Any loader exception, for example from a file the FileStream cannot open, counts
                ' as not processed.
                Return False

            End Try

            ' On XP, files larger than 8192 on both sides are skipped with False before the
            ' transform allocates an output.
            If SV_isXP = True And t_inputImg.Width > 8192 And t_inputImg.Height > 8192 Then
                t_inputImg = Nothing
                GC.Collect()
                GC.WaitForPendingFinalizers()

                Return False ' avoid crash from memory overload during image processing
            End If


            'Scale Method


            Select Case SV_cmbFormatText


                ' The same per-format alpha choice and size rule as ProcessBitmap, applied to
                ' t_inputImg and t_outputImg so no thread touches the preview images. Width and
                ' height come from the values copied under the lock.
                Case "BMP 24bit"

                    If cbxResize.Checked Then

                        'Get offsets and calculate transform graph
                        'Pass hard sets values form the main UI thread onto the child non-UI thread
                        CalcLongitutdeLattitude(SV_numWidthValue, SV_numHeightValue, t_inputImg, t_outputImg, False)
                    Else

                        Dim t_outputImageWidth As Integer
                        Dim t_outputImageHeight As Integer

                        Dim d As Double

                        d = t_inputImg.Height / 2
                        t_outputImageWidth = d * 4
                        t_outputImageHeight = t_inputImg.Height / 2

                        'Get offsets and calculate transform graph
                        CalcLongitutdeLattitude(t_outputImageWidth, t_outputImageHeight, t_inputImg, t_outputImg, False)

                    End If

                Case "BMP 32bit"
                    If cbxResize.Checked Then

                        'Get offsets and calculate transform graph
                        'Pass hard sets values form the main UI thread onto the child non-UI thread
                        CalcLongitutdeLattitude(SV_numWidthValue, SV_numHeightValue, t_inputImg, t_outputImg, True)
                    Else

                        Dim t_outputImageWidth As Integer
                        Dim t_outputImageHeight As Integer

                        Dim d As Double

                        d = t_inputImg.Height / 2
                        t_outputImageWidth = d * 4
                        t_outputImageHeight = t_inputImg.Height / 2

                        'Get offsets and calculate transform graph
                        CalcLongitutdeLattitude(t_outputImageWidth, t_outputImageHeight, t_inputImg, t_outputImg, True)

                    End If

                Case "PNG 32bit"
                    If cbxResize.Checked Then

                        'Get offsets and calculate transform graph
                        'Pass hard sets values form the main UI thread onto the child non-UI thread
                        CalcLongitutdeLattitude(SV_numWidthValue, SV_numHeightValue, t_inputImg, t_outputImg, True)
                    Else
                        Dim t_outputImageWidth As Integer
                        Dim t_outputImageHeight As Integer

                        Dim d As Double

                        d = t_inputImg.Height / 2
                        t_outputImageWidth = d * 4
                        t_outputImageHeight = t_inputImg.Height / 2

                        'Get offsets and calculate transform graph
                        CalcLongitutdeLattitude(t_outputImageWidth, t_outputImageHeight, t_inputImg, t_outputImg, True)

                    End If

                Case "PNG 24bit"
                    If cbxResize.Checked Then

                        'Get offsets and calculate transform graph
                        'Pass hard sets values form the main UI thread onto the child non-UI thread
                        CalcLongitutdeLattitude(SV_numWidthValue, SV_numHeightValue, t_inputImg, t_outputImg, False)
                    Else

                        Dim t_outputImageWidth As Integer
                        Dim t_outputImageHeight As Integer

                        Dim d As Double

                        d = t_inputImg.Height / 2
                        t_outputImageWidth = d * 4
                        t_outputImageHeight = t_inputImg.Height / 2

                        'Get offsets and calculate transform graph
                        CalcLongitutdeLattitude(t_outputImageWidth, t_outputImageHeight, t_inputImg, t_outputImg, False)

                    End If


                Case "DDS (RGB)"
                    If cbxResize.Checked Then

                        'Get offsets and calculate transform graph
                        'Pass hard sets values form the main UI thread onto the child non-UI thread
                        CalcLongitutdeLattitude(SV_numWidthValue, SV_numHeightValue, t_inputImg, t_outputImg, False)
                    Else

                        Dim t_outputImageWidth As Integer
                        Dim t_outputImageHeight As Integer

                        Dim d As Double

                        d = t_inputImg.Height / 2
                        t_outputImageWidth = d * 4
                        t_outputImageHeight = t_inputImg.Height / 2

                        'Get offsets and calculate transform graph
                        CalcLongitutdeLattitude(t_outputImageWidth, t_outputImageHeight, t_inputImg, t_outputImg, False)

                    End If

                Case "DDS (RGBA)"
                    If cbxResize.Checked Then

                        'Get offsets and calculate transform graph
                        'Pass hard sets values form the main UI thread onto the child non-UI thread
                        CalcLongitutdeLattitude(SV_numWidthValue, SV_numHeightValue, t_inputImg, t_outputImg, True)
                    Else

                        Dim t_outputImageWidth As Integer
                        Dim t_outputImageHeight As Integer

                        Dim d As Double

                        d = t_inputImg.Height / 2
                        t_outputImageWidth = d * 4
                        t_outputImageHeight = t_inputImg.Height / 2

                        'Get offsets and calculate transform graph
                        CalcLongitutdeLattitude(t_outputImageWidth, t_outputImageHeight, t_inputImg, t_outputImg, True)

                    End If

                Case "DDS (RGB).snp"
                    If cbxResize.Checked Then

                        'Get offsets and calculate transform graph
                        'Pass hard sets values form the main UI thread onto the child non-UI thread
                        CalcLongitutdeLattitude(SV_numWidthValue, SV_numHeightValue, t_inputImg, t_outputImg, False)
                    Else

                        Dim t_outputImageWidth As Integer
                        Dim t_outputImageHeight As Integer

                        Dim d As Double

                        d = t_inputImg.Height / 2
                        t_outputImageWidth = d * 4
                        t_outputImageHeight = t_inputImg.Height / 2

                        'Get offsets and calculate transform graph
                        CalcLongitutdeLattitude(t_outputImageWidth, t_outputImageHeight, t_inputImg, t_outputImg, False)

                    End If

                Case "DDS (RGBA).snp"
                    If cbxResize.Checked Then

                        'Get offsets and calculate transform graph
                        'Pass hard sets values form the main UI thread onto the child non-UI thread
                        CalcLongitutdeLattitude(SV_numWidthValue, SV_numHeightValue, t_inputImg, t_outputImg, True)
                    Else

                        Dim t_outputImageWidth As Integer
                        Dim t_outputImageHeight As Integer

                        Dim d As Double

                        d = t_inputImg.Height / 2
                        t_outputImageWidth = d * 4
                        t_outputImageHeight = t_inputImg.Height / 2

                        'Get offsets and calculate transform graph
                        CalcLongitutdeLattitude(t_outputImageWidth, t_outputImageHeight, t_inputImg, t_outputImg, True)

                    End If

                Case "JPEG(HQ)"
                    If cbxResize.Checked Then

                        'Get offsets and calculate transform graph
                        'Pass hard sets values form the main UI thread onto the child non-UI thread
                        CalcLongitutdeLattitude(SV_numWidthValue, SV_numHeightValue, t_inputImg, t_outputImg, False)
                    Else


                        Dim t_outputImageWidth As Integer
                        Dim t_outputImageHeight As Integer

                        Dim d As Double

                        d = t_inputImg.Height / 2
                        t_outputImageWidth = d * 4
                        t_outputImageHeight = t_inputImg.Height / 2

                        'Get offsets and calculate transform graph
                        CalcLongitutdeLattitude(t_outputImageWidth, t_outputImageHeight, t_inputImg, t_outputImg, False)

                    End If


            End Select

            'Determine the save format and save the file into the target folder. 
            filename = SV_target & "\" & System.IO.Path.GetFileNameWithoutExtension(filename)
            ' The output path is the target folder plus the input's base name, and the format's
            ' extension is added below: frame001.tga saved as PNG 32bit becomes
            ' target\frame001.png. Inputs that differ only by extension, such as a.tga and a.png,
            ' map to the same output, so the later save replaces the earlier.
            filename = filename.Replace("\"c, Path.DirectorySeparatorChar)

            ' A file that can't be written gives the disc back and counts as not processed.
            Try
                Select Case SV_cmbFormatText


                    ' Every case waits for discbusy to be free, claims it, saves and frees it
                    ' again, so only one thread writes to disk at a time. The wait polls every 10
                    ' ms.
                    Case "BMP 24bit"
                        'Process and save as .bmp 24bit
                        Do
                            SyncLock Me
                                If Not discbusy Then
                                    ' Process and save the file
                                    discbusy = True
                                    Exit Do
                                End If
                            End SyncLock
                            Sleep(10) 'outside the lock, so that the thread saving can take it to clear discbusy
                        Loop

                        t_outputImg.Save(filename & ".bmp", System.Drawing.Imaging.ImageFormat.Bmp)


                        SyncLock Me
                            discbusy = False
                        End SyncLock

                    Case "BMP 32bit"   'Save a proper Bmp32 Image Format 

                        Do
                            SyncLock Me
                                If Not discbusy Then
                                    ' Process and save the file
                                    discbusy = True
                                    Exit Do
                                End If
                            End SyncLock
                            Sleep(10)
                        Loop

                        ' The 32bpp BMP bytes are built by SaveAsPB_BMP32_RGBA through PBA, not by
                        ' the GDI+ encoder used for BMP 24bit.
                        SaveAsPB_BMP32_RGBA(t_outputImg, filename & ".bmp")

                        SyncLock Me
                            discbusy = False
                        End SyncLock


                    Case "PNG 32bit"     'Save as png 32bit format

                        Do
                            SyncLock Me
                                If Not discbusy Then
                                    ' Process and save the file
                                    discbusy = True
                                    Exit Do
                                End If
                            End SyncLock
                            Sleep(10)
                        Loop

                        ' The PNG keeps alpha because t_outputImg was built as 32bpp ARGB for this
                        ' format.
                        t_outputImg.Save(filename & ".png", System.Drawing.Imaging.ImageFormat.Png)

                        SyncLock Me
                            discbusy = False
                        End SyncLock

                    Case "PNG 24bit"     'Save as png 24bit format



                        Do
                            SyncLock Me
                                If Not discbusy Then
                                    ' Process and save the file
                                    discbusy = True
                                    Exit Do
                                End If
                            End SyncLock
                            Sleep(10)
                        Loop

                        ' Same encoder as PNG 32bit; the 24bit result comes from t_outputImg
                        ' having been built as 24bpp RGB.
                        t_outputImg.Save(filename & ".png", System.Drawing.Imaging.ImageFormat.Png)

                        SyncLock Me
                            discbusy = False
                        End SyncLock

                    Case "DDS (RGB)"
                        Do
                            SyncLock Me
                                If Not discbusy Then
                                    ' Process and save the file
                                    discbusy = True
                                    Exit Do
                                End If
                            End SyncLock
                            Sleep(10)
                        Loop

                        SaveAsDDS_RGB(t_outputImg, filename & ".dds")

                        SyncLock Me
                            discbusy = False
                        End SyncLock

                    Case "DDS (RGBA)"
                        Do
                            SyncLock Me
                                If Not discbusy Then
                                    ' Process and save the file
                                    discbusy = True
                                    Exit Do
                                End If
                            End SyncLock
                            Sleep(10)

                        Loop

                        SaveAsDDS_RGBA(t_outputImg, filename & ".dds")

                        SyncLock Me
                            discbusy = False
                        End SyncLock

                    Case "DDS (RGB).snp"

                        Do
                            SyncLock Me
                                If Not discbusy Then
                                    ' Process and save the file
                                    discbusy = True
                                    Exit Do
                                End If
                            End SyncLock
                            Sleep(10)
                        Loop

                        SaveAsDDS_RGB_SNP(t_outputImg, filename & ".snp")

                        SyncLock Me
                            discbusy = False
                        End SyncLock

                    Case "DDS (RGBA).snp"
                        Do
                            SyncLock Me
                                If Not discbusy Then
                                    ' Process and save the file
                                    discbusy = True
                                    Exit Do
                                End If
                            End SyncLock
                            Sleep(10)
                        Loop

                        SaveAsDDS_RGBA_SNP(t_outputImg, filename & ".snp")

                        SyncLock Me
                            discbusy = False
                        End SyncLock


                    Case "JPEG(HQ)"

                        Do
                            SyncLock Me
                                If Not discbusy Then
                                    ' Process and save the file
                                    discbusy = True
                                    Exit Do
                                End If
                            End SyncLock
                            Sleep(10)
                        Loop

                        ' Quality 100 is the top of the JPEG quality scale passed to the encoder.
                        SaveAsJpeg(t_outputImg, filename & ".jpg", 100)

                        SyncLock Me
                            discbusy = False
                        End SyncLock
                End Select
            Catch ex As Exception
                ' A save failure must release discbusy here, or every other worker would wait on
                ' it forever. The file then counts as not processed.
                SyncLock Me
                    discbusy = False
                End SyncLock
                Return False
            End Try

            Return True 'return as processed
        End If
    End Function

    ''' <summary>
    ''' Fills bitOutput, newly allocated at width x height, by sampling imgDome. Column x is an
    ''' angle of 360 * x / width degrees around the centre of imgDome. Row y is a distance of (y /
    ''' height) * H/2 from that centre, so the top row samples the centre and the bottom row reaches
    ''' almost to a circle of radius H/2. Each sample blends four neighbouring input pixels
    ''' bilinearly. procalpha picks 32bpp ARGB with blended alpha, otherwise 24bpp RGB.
    ''' </summary>
    Private Sub CalcLongitutdeLattitude(ByVal width As Integer, ByVal height As Integer, ByRef imgDome As Bitmap, ByRef bitOutput As Bitmap, ByVal procalpha As Boolean)

        Dim imgDomeFB As BitmapProcessing.FastBitmap
        Dim bitOutputFB As BitmapProcessing.FastBitmap


        'imgDome = input image
        'bitOutput = output image of the requested size


        Dim dLattitude As Double
        Dim dLongitude As Double

        ' Half the input height is the largest radius, and it bounds the horizontal offset too, so
        ' a wider input is only sampled inside a centred circle of that radius.
        Dim dHeight As Double = imgDome.Height / 2

        Dim iWidth As Integer = width
        Dim iHeight As Integer = height

        Dim dScaledWidth As Double
        Dim dScaledHeight As Double

        Dim interPixel As Color = Color.Black

        imgDomeFB = New FastBitmap(imgDome)


        If procalpha Then
            bitOutput = New Bitmap(iWidth, iHeight, System.Drawing.Imaging.PixelFormat.Format32bppArgb)

        Else
            bitOutput = New Bitmap(iWidth, iHeight, System.Drawing.Imaging.PixelFormat.Format24bppRgb)
        End If

        bitOutputFB = New FastBitmap(bitOutput)

        Dim iLeft As Integer
        Dim dLeft As Double
        Dim dRight As Double
        Dim iBottom As Integer
        Dim dTop As Double
        Dim dBottom As Double
        Dim dLeftTop As Double
        Dim dRightTop As Double
        Dim dLeftBottom As Double
        Dim dRightBottom As Double
        Dim leftTopPixel As Color
        Dim rightTopPixel As Color
        Dim leftBottomPixel As Color
        Dim rightBottomPixel As Color
        Dim R As Integer
        Dim G As Integer
        Dim B As Integer

        ' If either image cannot be locked, the user gets a message and bitOutput stays the blank
        ' bitmap of the requested size allocated above.
        Try
            imgDomeFB.LockImage()
            bitOutputFB.LockImage()
        Catch e2 As Exception
            Sellaza.Tools.Ui.MsgBox.Show("Could not process image type!", Nothing, MessageBoxButtons.OK, MessageBoxIcon.None, MessageBoxDefaultButton.Button1)
            Exit Sub
        End Try


        For x As Integer = 0 To iWidth - 1
            ' x / iWidth is a Double division, so longitude runs from 0 up to but not including
            ' 360. With 4096 columns, each column is 360 / 4096, about 0.088 degrees.
            dLongitude = 360 * (x / iWidth) 'in degrees

            If dLongitude >= 0 And dLongitude <= 360 Then

                For y As Integer = 0 To iHeight - 1

                    'get lattitude in degrees
                    dLattitude = (y / iHeight) * dHeight

                    ' The sample's offset from the centre in pixels: at longitude 0 it is purely
                    ' vertical (sin 0 = 0, cos 0 = 1), and at 90 degrees purely horizontal.
                    dScaledWidth = Math.Sin(DegToRad(dLongitude)) * dLattitude 'in pixel
                    dScaledHeight = Math.Cos(DegToRad(dLongitude)) * dLattitude 'in pixel

                    'Bilinear Interpolation
                    Try

                        ' Floor splits each offset into a whole pixel and a fraction. The four
                        ' weights are products of the fractions and sum to 1, so blended channels
                        ' stay within 0 to 255. Any exception in this block is swallowed, and the
                        ' pixel is then written with whatever interPixel last held, which is black
                        ' before the first success.
                        iLeft = Math.Floor(dScaledWidth)
                        dLeft = dScaledWidth - iLeft
                        dRight = 1 - dLeft

                        iBottom = Math.Floor(dScaledHeight)
                        dTop = dScaledHeight - iBottom
                        dBottom = 1 - dTop

                        dLeftTop = dLeft * dTop
                        dRightTop = dRight * dTop
                        dLeftBottom = dLeft * dBottom
                        dRightBottom = dRight * dBottom

                        'For optimisation reasons
                        Dim RWh As Object
                        ' Offsets are subtracted from the centre. For a 2048x2048 input at x = 0
                        ' and y = 512 of a 1024-high output, r = 512, so iLeft = 0 and iBottom =
                        ' 512. That gives RWh = 1024, LWh = 1025, RWw = 512 and LWw = 513. dRight
                        ' and dBottom are both 1, so the whole weight falls on the pixel at column
                        ' 1025, row 513.
                        RWh = imgDome.Width / 2 - iLeft

                        Dim RWw As Object
                        RWw = imgDome.Height / 2 - iBottom


                        Dim LWh As Object
                        LWh = imgDome.Width / 2 - (iLeft - 1)

                        Dim LWw As Object
                        LWw = imgDome.Height / 2 - (iBottom - 1)


                        ' Indices are capped at the last column and row; no lower cap is applied.
                        ' In a 2048-wide input, an offset of iLeft = -1024 gives LWh = 1024 + 1025
                        ' = 2049, which is capped to 2047.
                        If RWh > imgDome.Width - 1 Then RWh = imgDome.Width - 1
                        If LWh > imgDome.Width - 1 Then LWh = imgDome.Width - 1
                        If RWw > imgDome.Height - 1 Then RWw = imgDome.Height - 1
                        If LWw > imgDome.Height - 1 Then LWw = imgDome.Height - 1

                        leftTopPixel = imgDomeFB.GetPixel(RWh, RWw)
                        rightTopPixel = imgDomeFB.GetPixel(LWh, RWw)
                        leftBottomPixel = imgDomeFB.GetPixel(RWh, LWw)
                        rightBottomPixel = imgDomeFB.GetPixel(LWh, LWw)

                        ' Assigning the Double sums to Integer rounds them to the nearest whole
                        ' value.
                        R = leftTopPixel.R * dLeftTop + rightTopPixel.R * dRightTop + leftBottomPixel.R * dLeftBottom + rightBottomPixel.R * dRightBottom
                        G = leftTopPixel.G * dLeftTop + rightTopPixel.G * dRightTop + leftBottomPixel.G * dLeftBottom + rightBottomPixel.G * dRightBottom
                        B = leftTopPixel.B * dLeftTop + rightTopPixel.B * dRightTop + leftBottomPixel.B * dLeftBottom + rightBottomPixel.B * dRightBottom

                        'Create an interpolated pixel
                        If procalpha Then
                            Dim A As Integer
                            A = leftTopPixel.A * dLeftTop + rightTopPixel.A * dRightTop + leftBottomPixel.A * dLeftBottom + rightBottomPixel.A * dRightBottom
                            interPixel = Color.FromArgb(A, R, G, B)
                        Else
                            interPixel = Color.FromArgb(R, G, B)
                        End If

                    Catch ex As Exception
                    End Try


                    'Assign the interpolated pixel to a pixel in different position the output
                    bitOutputFB.SetPixel(x, y, interPixel)
                Next
            End If
        Next

        imgDomeFB.UnlockImage()
        bitOutputFB.UnlockImage()

    End Sub

    ''' <summary>
    ''' Converts degrees to radians: 90 gives π / 2, about 1.5708.
    ''' </summary>
    Private Function DegToRad(ByVal degrees As Double) As Double

        Return (degrees * Math.PI) / 180

    End Function

#End Region

#Region "Saving Files"

    ''' <summary>
    ''' Runs the transform on the UI thread, so the window does not respond until ProcessBitmap
    ''' returns; ProcessBitmap itself invalidates the output preview.
    ''' </summary>
    Private Sub btnConvert_Click(sender As Object, e As EventArgs) Handles btnConvert.Click

        Label4.Text = "Processing ..."
        ProcessBitmap(True)
        Label4.Text = "Processed"

    End Sub

    ''' <summary>
    ''' Saves m_outputImg in the format chosen in cmbFormat, with a dialog filter to match. Nothing
    ''' is written if the dialog is cancelled. With no output image, the save call throws and the
    ''' Catch shows the exception message. Whether alpha exists was settled by the format selected
    ''' when Convert ran, not by the one selected now.
    ''' </summary>
    Private Sub btnSave_Click(sender As Object, e As EventArgs) Handles btnSave.Click

        'saves m_outputImg to file
        'Bitmap
        'Truecolor32 or full32bit rgba

        Dim saveFile As SaveFileDialog = New SaveFileDialog

        Try
            Select Case cmbFormat.Text

                Case "BMP 24bit"
                    'Save as bmp 24bit format
                    saveFile.Filter = "Bitmap (*.bmp)|*.bmp"
                    If (saveFile.ShowDialog() = DialogResult.OK) Then
                        m_outputImg.Save(saveFile.FileName, System.Drawing.Imaging.ImageFormat.Bmp)
                    End If
                    GC.Collect()
                    GC.WaitForPendingFinalizers()

                Case "BMP 32bit"
                    'Save as bmp 32bit format
                    saveFile.Filter = "Bitmap (*.bmp)|*.bmp"
                    If (saveFile.ShowDialog() = DialogResult.OK) Then
                        SaveAsPB_BMP32_RGBA(m_outputImg, saveFile.FileName)
                    End If

                Case "PNG 32bit"
                    'Save as png 32bit format
                    saveFile.Filter = "PNG (*.png)|*.png"
                    If (saveFile.ShowDialog() = DialogResult.OK) Then
                        m_outputImg.Save(saveFile.FileName, System.Drawing.Imaging.ImageFormat.Png)
                    End If

                Case "PNG 24bit"
                    'Save as png 24bit format
                    saveFile.Filter = "PNG (*.png)|*.png"
                    If (saveFile.ShowDialog() = DialogResult.OK) Then
                        m_outputImg.Save(saveFile.FileName, System.Drawing.Imaging.ImageFormat.Png)
                    End If


                Case "DDS (RGB)"
                    saveFile.Filter = "DDS (*.dds)|*.dds"
                    If (saveFile.ShowDialog() = DialogResult.OK) Then
                        SaveAsDDS_RGB(m_outputImg, saveFile.FileName)

                    End If


                Case "DDS (RGBA)"

                    saveFile.Filter = "DDS (*.dds)|*.dds"
                    If (saveFile.ShowDialog() = DialogResult.OK) Then
                        SaveAsDDS_RGBA(m_outputImg, saveFile.FileName)

                    End If

                Case "DDS (RGB).snp"
                    saveFile.Filter = "SNP (*.snp)|*.snp"
                    If (saveFile.ShowDialog() = DialogResult.OK) Then
                        SaveAsDDS_RGB_SNP(m_outputImg, saveFile.FileName)

                    End If

                Case "DDS (RGBA).snp"
                    saveFile.Filter = "SNP (*.snp)|*.snp"
                    If (saveFile.ShowDialog() = DialogResult.OK) Then
                        SaveAsDDS_RGBA_SNP(m_outputImg, saveFile.FileName)

                    End If

                Case "JPEG(HQ)"
                    saveFile.Filter = "JPEG (*.jpg)|*.jpg"
                    If (saveFile.ShowDialog() = DialogResult.OK) Then
                        SaveAsJpeg(m_outputImg, saveFile.FileName, 100)

                    End If

            End Select
        Catch ex As Exception
            Sellaza.Tools.Ui.MsgBox.Show(ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Encodes with a single Quality parameter, using the codec returned by GetEncoder. Quality is
    ''' a Long, the type the EncoderParameter constructor takes for this value.
    ''' </summary>
    Private Sub SaveAsJpeg(ByRef bitImage As Bitmap, ByVal FileName As String, ByVal Quality As Long)

        Dim myEncoderInfo As ImageCodecInfo
        Dim myEncoder As System.Drawing.Imaging.Encoder
        Dim myEncoderParameters As EncoderParameters
        myEncoderInfo = GetEncoder(System.Drawing.Imaging.ImageFormat.Jpeg)
        myEncoder = System.Drawing.Imaging.Encoder.Quality
        ' Save the bitmap as a JPEG file with quality level 
        myEncoderParameters = New EncoderParameters(1)
        myEncoderParameters.Param(0) = New EncoderParameter(myEncoder, Quality)
        bitImage.Save(FileName, myEncoderInfo, myEncoderParameters)

    End Sub

    ''' <summary>
    ''' Returns the first installed codec in the decoder list whose FormatID equals the format's
    ''' Guid, or Nothing if none matches.
    ''' </summary>
    Private Function GetEncoder(ByVal format As System.Drawing.Imaging.ImageFormat) As ImageCodecInfo

        Dim codecs As ImageCodecInfo() = ImageCodecInfo.GetImageDecoders()
        Dim codec As ImageCodecInfo
        For Each codec In codecs
            If codec.FormatID = format.Guid Then
                Return codec
            End If
        Next codec
        Return Nothing

    End Function

    ''' <summary>
    ''' Finds an installed encoder by exact MIME type string, such as image/png, or returns Nothing.
    ''' </summary>
    Private Shared Function GetEncoderInfo(ByVal mimeType As String) As System.Drawing.Imaging.ImageCodecInfo
        Dim j As Integer
        Dim encoders As System.Drawing.Imaging.ImageCodecInfo()
        encoders = System.Drawing.Imaging.ImageCodecInfo.GetImageEncoders()
        For j = 0 To encoders.Length - 1
            If encoders(j).MimeType = mimeType Then
                Return encoders(j)
            End If
        Next

        Return Nothing
    End Function


#End Region

#Region "Batch Processing"

    ''' <summary>
    ''' Picks the batch source folder, starting in the last one chosen, and rescans it.
    ''' </summary>
    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click

        Dim fd As FolderBrowserDialog = New FolderBrowserDialog

        If lastsourceFolder <> "" Then
            fd.SelectedPath = lastsourceFolder
        End If

        fd.Description = "Load Image Sequence"
        fd.ShowNewFolderButton = False

        If (fd.ShowDialog() = DialogResult.OK) Then

            lastsourceFolder = fd.SelectedPath

            RefreshInputFolder()

        End If
    End Sub

    ''' <summary>
    ''' Shows the folder only when FillBatches found at least one image. The file count is appended
    ''' to the info text that LoadFirstImage just wrote for the folder's first image.
    ''' </summary>
    Private Sub RefreshInputFolder()

        If FillBatches(lastsourceFolder) Then
            txtInputFolder.Text = lastsourceFolder

            lblFileInfo.Text &= " Filecount:" & m_fileCount

        End If
    End Sub

    Private Sub btnRefreshFolder_Click(sender As Object, e As EventArgs) Handles btnRefreshFolder.Click  'reloads the input and output image

        RefreshInputFolder()

    End Sub

    ''' <summary>
    ''' Rebuilds the eight batch lists from the image files directly in fpath, in name order, and
    ''' loads the first one into the previews. Files are dealt in turn to the first N lists: N is 1
    ''' normally, and the processor count (at most 8) in high-performance mode. So 10 files on 4
    ''' processors put 3, 3, 2 and 2 files into lists 1 to 4. Returns False for a missing folder or
    ''' no images, leaving m_fileCount at its earlier value.
    ''' </summary>
    Private Function FillBatches(ByVal fpath As String) As Boolean


        'Clear collections
        Batchlist1.Clear()
        Batchlist2.Clear()
        Batchlist3.Clear()
        Batchlist4.Clear()
        Batchlist5.Clear()
        Batchlist6.Clear()
        Batchlist7.Clear()
        Batchlist8.Clear()


        '8 Threads
        Dim k As Integer = 1
        Dim multicoreTarget As Integer = 1

        'Assign batching to multicore
        If cbxHighPerformance.Checked Then
            multicoreTarget = LogicalProcessorCount
        End If

        'Clear file counter
        Dim filecount As Integer = 0

        'Check if the directory exists
        If (System.IO.Directory.Exists(fpath) = False) Then
            ' The lists were already cleared above, so a missing folder leaves no work queued.
            Return False

        Else

            Dim fin As DirectoryInfo = New DirectoryInfo(fpath)
            Dim firstLoaded As Boolean = False
            Dim addfile As Boolean = False

            'Search format loop
            For Each file As FileInfo In fin.GetFiles().OrderBy(Function(f) f.Name, StringComparer.OrdinalIgnoreCase) 'in name order, as Windows lists them
                ' Only files directly in the folder are read, and matching uses the lower-cased
                ' extension. .psd is not in this list, so folder runs leave PSD files out.
                Select Case file.Extension.ToLower
                    Case ".bmp", ".png", ".jpeg", ".jpg", ".jp2", ".j2k", ".tiff", ".tif", ".tga", ".gif", ".dds", ".snp"


                        addfile = True

                        ' The previews show the first matching file in name order; passing True
                        ' repaints the panels.
                        If Not firstLoaded Then 'try to load the first file in the source folder into the preview windows
                            firstLoaded = True
                            LoadFirstImage(file.FullName, True)
                        End If

                End Select

                If addfile Then

                    filecount += 1
                    addfile = False

                    Select Case k
                        Case 1
                            Batchlist1.Add(file.FullName, file.FullName)
                        Case 2
                            Batchlist2.Add(file.FullName, file.FullName)
                        Case 3
                            Batchlist3.Add(file.FullName, file.FullName)
                        Case 4
                            Batchlist4.Add(file.FullName, file.FullName)
                        Case 5
                            Batchlist5.Add(file.FullName, file.FullName)
                        Case 6
                            Batchlist6.Add(file.FullName, file.FullName)
                        Case 7
                            Batchlist7.Add(file.FullName, file.FullName)
                        Case 8
                            Batchlist8.Add(file.FullName, file.FullName)
                    End Select

                    ' k wraps back to 1 once it would pass the target or 8, so a 16-processor
                    ' machine still uses only the eight lists.
                    If k + 1 > multicoreTarget Or k + 1 > 8 Then
                        k = 1
                    Else
                        k = k + 1
                    End If

                End If
            Next file

            If filecount = 0 Then
                Return False
            Else
                m_fileCount = filecount
                Return True
            End If
        End If

    End Function


    ''' <summary>
    ''' Picks the output folder, opening on the last target, or on the source folder when no target
    ''' has been chosen yet.
    ''' </summary>
    Private Sub Button3_Click(sender As Object, e As EventArgs) Handles Button3.Click

        Dim fd As FolderBrowserDialog = New FolderBrowserDialog

        If lasttargetFolder <> "" Then
            fd.SelectedPath = lasttargetFolder
        ElseIf lastsourceFolder <> "" Then
            fd.SelectedPath = lastsourceFolder
        End If


        If (fd.ShowDialog() = DialogResult.OK) Then
            txtOutputFolder.Text = fd.SelectedPath
            lasttargetFolder = fd.SelectedPath

        End If

    End Sub

    ''' <summary>
    ''' Switches which inputs are live: the single-file controls when rbSingle is checked, otherwise
    ''' the folder, batch, AVI and high-performance controls.
    ''' </summary>
    Private Sub rbSingle_CheckedChanged(sender As Object, e As EventArgs) Handles rbSingle.CheckedChanged

        If rbSingle.Checked Then

            txtFile.Enabled = True 'enable Single image input
            Button1.Enabled = True

            btnRefreshFile.Enabled = True


            txtInputFolder.Enabled = False 'dissable batch mode input
            txtOutputFolder.Enabled = False
            Button2.Enabled = False
            Button3.Enabled = False
            btnBatch.Enabled = False
            btnToAVI.Enabled = False

            cbxHighPerformance.Enabled = False

            btnRefreshFolder.Enabled = False

        Else
            txtFile.Enabled = False 'dissable Single image input
            Button1.Enabled = False

            btnRefreshFile.Enabled = False


            txtInputFolder.Enabled = True 'enable batch mode input
            txtOutputFolder.Enabled = True
            Button2.Enabled = True
            Button3.Enabled = True
            btnBatch.Enabled = True

            btnToAVI.Enabled = True

            cbxHighPerformance.Enabled = True

            btnRefreshFolder.Enabled = True
        End If
    End Sub

    ''' <summary>
    ''' Copies the width for the worker threads once meloaded is True. Changes made earlier are
    ''' picked up by the explicit call in Main_Shown.
    ''' </summary>
    Private Sub numWidth_ValueChanged(sender As Object, e As EventArgs) Handles numWidth.ValueChanged
        If meloaded Then

            SyncLock Me
                t_numWidthValue = Convert.ToInt32(numWidth.Value)
            End SyncLock
        End If

    End Sub

    Private Sub numHeight_ValueChanged(sender As Object, e As EventArgs) Handles numHeight.ValueChanged

        If meloaded Then

            SyncLock Me
                t_numHeightValue = Convert.ToInt32(numHeight.Value)
            End SyncLock
        End If

    End Sub

    ''' <summary>
    ''' Rebuilds the lists for the box's current state and reloads the preview from the folder's
    ''' first image. btnBatch_Click rebuilds them again before a run.
    ''' </summary>
    Private Sub cbxHighPerformance_Click(sender As Object, e As EventArgs) Handles cbxHighPerformance.Click

        If txtInputFolder.Text = "" Then
            Sellaza.Tools.Ui.MsgBox.Show("Please specify an input folder first.", Nothing, MessageBoxButtons.OK, MessageBoxIcon.None, MessageBoxDefaultButton.Button1)
            Exit Sub
        End If

        FillBatches(txtInputFolder.Text)

    End Sub



    'Batching===========================================================================================================================================================================================================

    'Update labels and controls in the gui thread
    Private Sub UpdateGui(ByVal msg As Integer())

        ' Runs on the UI thread through Invoke from the workers. msg(0) is the number of files
        ' just finished; msg(1), the milliseconds taken or 0 on failure, is not used here. Failed
        ' files are counted too, so the counter reaches m_fileCount once every list has been
        ' walked.
        m_fileIndex += msg(0)

        Label4.Text = "Processed " + m_fileIndex.ToString + " of " + m_fileCount.ToString

        ' On completion the button and previews are reset and ProcessBitmap is called; it returns
        ' at once, because m_inputImg was set to Nothing at batch start.
        If m_fileIndex = m_fileCount Then
            btnBatch.Text = "Batch"
            Sellaza.Tools.Ui.MsgBox.Show("Batch completed!", Nothing, MessageBoxButtons.OK, MessageBoxIcon.None, MessageBoxDefaultButton.Button1)


            isBatching = False
            ProcessBitmap(True)
            PanelInput.Invalidate()
            PanelOutput.Invalidate()

        End If

    End Sub


    ''' <summary>
    ''' Starts a batch when the caption reads Batch and stops it when it reads Stop. A start needs
    ''' an output folder and at least one image in the input folder. It clears the preview images,
    ''' resets t_stopBatch and starts one worker, or all eight in high-performance mode; lists past
    ''' the processor count are empty, so those threads end at once.
    ''' </summary>
    Private Sub btnBatch_Click(sender As Object, e As EventArgs) Handles btnBatch.Click

        If txtOutputFolder.Text = "" Then
            Sellaza.Tools.Ui.MsgBox.Show("Please specify an output folder.", Nothing, MessageBoxButtons.OK, MessageBoxIcon.None, MessageBoxDefaultButton.Button1)
            Exit Sub
        End If


        SyncLock Me

            ' Workers read the target in ProcessBitmapBatch, so it is written under the same lock.
            t_targetpath = txtOutputFolder.Text

        End SyncLock

        ' Reset before each run so the progress label and the completion test in UpdateGui start
        ' from zero.
        m_fileIndex = 0 'Reset index for each new batch run
        If btnBatch.Text = "Batch" Then
            If Not FillBatches(txtInputFolder.Text) Then Exit Sub 'the folder shown, also when it was restored at start; no images, no batch
            isBatching = True

            PanelInput.Invalidate()
            PanelOutput.Invalidate()

            ' Workers load into bitmaps of their own, so the preview images are released for the
            ' duration of the run.
            m_inputImg = Nothing
            m_outputImg = Nothing
            GC.Collect()
            GC.WaitForPendingFinalizers()


            SyncLock Me

                t_stopBatch = False 'Lets batch

            End SyncLock

            '-------------------------------------------
            'Per thread Batching functions
            'Create and start the batching thread 8x (Batch1-8)

            If cbxHighPerformance.Checked Then

                t_batch1 = New Thread(New ThreadStart(AddressOf Batch1))
                t_batch1.Start()

                t_batch2 = New Thread(New ThreadStart(AddressOf Batch2))
                t_batch2.Start()

                t_batch3 = New Thread(New ThreadStart(AddressOf Batch3))
                t_batch3.Start()

                t_batch4 = New Thread(New ThreadStart(AddressOf Batch4))
                t_batch4.Start()

                t_batch5 = New Thread(New ThreadStart(AddressOf Batch5))
                t_batch5.Start()

                t_batch6 = New Thread(New ThreadStart(AddressOf Batch6))
                t_batch6.Start()

                t_batch7 = New Thread(New ThreadStart(AddressOf Batch7))
                t_batch7.Start()

                t_batch8 = New Thread(New ThreadStart(AddressOf Batch8))
                t_batch8.Start()

            Else

                t_batch1 = New Thread(New ThreadStart(AddressOf Batch1))
                t_batch1.Start()

            End If
            '-------------------------------------------------------

            btnBatch.Text = "Stop"

        Else
            ' Stopping only raises the flag: each worker finishes the file it is on and exits
            ' before taking the next. The UI returns to idle at once, without waiting for the
            ' workers.
            SyncLock Me

                t_stopBatch = True 'Ceases batch

            End SyncLock


            btnBatch.Text = "Batch"
            isBatching = False
            PanelInput.Invalidate()
            PanelOutput.Invalidate()

        End If


    End Sub


#Region "Update preset dropdown"
    ''' <summary>
    ''' Keeps the workers' copy of the format name in step with the dropdown.
    ''' </summary>
    Private Sub cmbFormat_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbFormat.SelectedIndexChanged
        SyncLock Me
            t_cmbFormatText = cmbFormat.Text


        End SyncLock
    End Sub


#End Region

#Region "AutoSave and Loading"
    ''' <summary>
    ''' LoadSettings runs before meloaded is set, so values it restores are not copied by the
    ''' handlers. The two explicit calls after the flag then copy the restored width and height.
    ''' </summary>
    Private Sub Main_Shown(sender As Object, e As EventArgs) Handles MyBase.Shown
        LoadSettings()
        meloaded = True 'Mark form as loaded (used for numerical updowns)
        numWidth_ValueChanged(numWidth, EventArgs.Empty) 'the batch starts with the size shown
        numHeight_ValueChanged(numHeight, EventArgs.Empty)

    End Sub


#End Region

#Region "Batch Functions"

    'Batch functions
    Private Sub Batch1()
        ' Worker body for Batchlist1. Before each path it checks t_stopBatch under the lock, then
        ' times ProcessBitmapBatch with a Stopwatch and reports the result through Invoke. Invoke
        ' waits until UpdateGui has run, so msg and args can be reused for the next file. Exit Sub
        ' inside SyncLock still releases the lock.
        Dim args(0) As Object
        Dim msg(1) As Integer
        msg(0) = 1 'Count Increment
        Dim del As DoGuiUpdates = AddressOf UpdateGui
        Dim sw As New Stopwatch
        For Each curImage As String In Batchlist1

            SyncLock Me
                'Exit sub to stop batching
                If t_stopBatch Then Exit Sub

            End SyncLock

            'Start timing
            sw.Start()

            If ProcessBitmapBatch(curImage) Then

                'Get ms processed
                msg(1) = sw.ElapsedMilliseconds


            Else

                msg(1) = 0

            End If

            args(0) = msg

            'Stop time
            sw.Stop()
            sw.Reset()

            Me.Invoke(del, args)
        Next
    End Sub

    Private Sub Batch2()
        ' Identical to Batch1 but walks Batchlist2, which only holds files in high-performance
        ' mode on at least two processors.
        Dim args(0) As Object
        Dim msg(1) As Integer
        msg(0) = 1 'Count Increment
        Dim del As DoGuiUpdates = AddressOf UpdateGui
        Dim sw As New Stopwatch
        For Each curImage As String In Batchlist2

            SyncLock Me
                'Exit sub to stop batching
                If t_stopBatch Then Exit Sub

            End SyncLock

            'Start timing
            sw.Start()

            If ProcessBitmapBatch(curImage) Then

                'Get ms processed
                msg(1) = sw.ElapsedMilliseconds


            Else

                msg(1) = 0

            End If

            args(0) = msg

            'Stop time
            sw.Stop()
            sw.Reset()


            Me.Invoke(del, args)
        Next
    End Sub


    Private Sub Batch3()
        ' Identical to Batch1 but walks Batchlist3, which only holds files in high-performance
        ' mode on at least three processors.
        Dim args(0) As Object
        Dim msg(1) As Integer
        msg(0) = 1 'Count Increment
        Dim del As DoGuiUpdates = AddressOf UpdateGui
        Dim sw As New Stopwatch
        For Each curImage As String In Batchlist3

            SyncLock Me
                'Exit sub to stop batching
                If t_stopBatch Then Exit Sub

            End SyncLock

            'Start timing
            sw.Start()

            If ProcessBitmapBatch(curImage) Then

                'Get ms processed
                msg(1) = sw.ElapsedMilliseconds


            Else

                msg(1) = 0

            End If

            args(0) = msg

            'Stop time
            sw.Stop()
            sw.Reset()


            Me.Invoke(del, args)
        Next
    End Sub


    Private Sub Batch4()
        ' Identical to Batch1 but walks Batchlist4, which only holds files in high-performance
        ' mode on at least four processors.
        Dim args(0) As Object
        Dim msg(1) As Integer
        msg(0) = 1 'Count Increment
        Dim del As DoGuiUpdates = AddressOf UpdateGui
        Dim sw As New Stopwatch
        For Each curImage As String In Batchlist4
            SyncLock Me
                'Exit sub to stop batching
                If t_stopBatch Then Exit Sub

            End SyncLock

            'Start timing
            sw.Start()

            If ProcessBitmapBatch(curImage) Then

                'Get ms processed
                msg(1) = sw.ElapsedMilliseconds


            Else

                msg(1) = 0

            End If

            args(0) = msg

            'Stop time
            sw.Stop()
            sw.Reset()

            Me.Invoke(del, args)
        Next
    End Sub

    Private Sub Batch5()
        ' Identical to Batch1 but walks Batchlist5, which only holds files in high-performance
        ' mode on at least five processors.
        Dim args(0) As Object
        Dim msg(1) As Integer
        msg(0) = 1 'Count Increment
        Dim del As DoGuiUpdates = AddressOf UpdateGui
        Dim sw As New Stopwatch
        For Each curImage As String In Batchlist5
            SyncLock Me
                'Exit sub to stop batching
                If t_stopBatch Then Exit Sub

            End SyncLock

            'Start timing
            sw.Start()

            If ProcessBitmapBatch(curImage) Then

                'Get ms processed
                msg(1) = sw.ElapsedMilliseconds


            Else

                msg(1) = 0

            End If

            args(0) = msg

            'Stop time
            sw.Stop()
            sw.Reset()

            Me.Invoke(del, args)
        Next
    End Sub

    Private Sub Batch6()
        ' Identical to Batch1 but walks Batchlist6, which only holds files in high-performance
        ' mode on at least six processors.
        Dim args(0) As Object
        Dim msg(1) As Integer
        msg(0) = 1 'Count Increment
        Dim del As DoGuiUpdates = AddressOf UpdateGui
        Dim sw As New Stopwatch
        For Each curImage As String In Batchlist6
            SyncLock Me
                'Exit sub to stop batching
                If t_stopBatch Then Exit Sub

            End SyncLock

            'Start timing
            sw.Start()

            If ProcessBitmapBatch(curImage) Then

                'Get ms processed
                msg(1) = sw.ElapsedMilliseconds


            Else

                msg(1) = 0

            End If

            args(0) = msg

            'Stop time
            sw.Stop()
            sw.Reset()

            Me.Invoke(del, args)
        Next
    End Sub

    Private Sub Batch7()
        ' Identical to Batch1 but walks Batchlist7, which only holds files in high-performance
        ' mode on at least seven processors.
        Dim args(0) As Object
        Dim msg(1) As Integer
        msg(0) = 1 'Count Increment
        Dim del As DoGuiUpdates = AddressOf UpdateGui
        Dim sw As New Stopwatch
        For Each curImage As String In Batchlist7
            SyncLock Me
                'Exit sub to stop batching
                If t_stopBatch Then Exit Sub

            End SyncLock

            'Start timing
            sw.Start()

            If ProcessBitmapBatch(curImage) Then

                'Get ms processed
                msg(1) = sw.ElapsedMilliseconds


            Else

                msg(1) = 0

            End If

            args(0) = msg

            'Stop time
            sw.Stop()
            sw.Reset()

            Me.Invoke(del, args)
        Next
    End Sub

    Private Sub Batch8()
        ' Identical to Batch1 but walks Batchlist8, which only holds files in high-performance
        ' mode on eight or more processors.
        Dim args(0) As Object
        Dim msg(1) As Integer
        msg(0) = 1 'Count Increment
        Dim del As DoGuiUpdates = AddressOf UpdateGui
        Dim sw As New Stopwatch
        For Each curImage As String In Batchlist8
            SyncLock Me
                'Exit sub to stop batching
                If t_stopBatch Then Exit Sub

            End SyncLock

            'Start timing
            sw.Start()

            If ProcessBitmapBatch(curImage) Then

                'Get ms processed
                msg(1) = sw.ElapsedMilliseconds


            Else

                msg(1) = 0

            End If

            args(0) = msg

            'Stop time
            sw.Stop()
            sw.Reset()

            Me.Invoke(del, args)
        Next
    End Sub

#End Region


#End Region

#Region "Resize functions"
    ''' <summary>
    ''' Enables the size inputs and presets along with the checkbox, and copies its state for the
    ''' workers under the lock.
    ''' </summary>
    Private Sub cbxResize_CheckedChanged(sender As Object, e As EventArgs) Handles cbxResize.CheckedChanged
        'Update controls on check/dechecked        
        If cbxResize.Checked Then
            numWidth.Enabled = True
            numHeight.Enabled = True
            cmbPreset.Enabled = True
        Else


            numWidth.Enabled = False
            numHeight.Enabled = False

            cmbPreset.Enabled = False
        End If

        SyncLock Me
            t_cbxResizeChecked = cbxResize.Checked

        End SyncLock
    End Sub

    ''' <summary>
    ''' Setting Value raises the ValueChanged handlers, so a preset also updates the workers' copy.
    ''' A Value outside a control's Minimum to Maximum throws ArgumentOutOfRangeException, so those
    ''' ranges must cover every preset up to 8192. Unknown preset text changes nothing.
    ''' </summary>
    Private Sub cmbPreset_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbPreset.SelectedIndexChanged

        Select Case cmbPreset.Text

            Case "2x2"
                numWidth.Value = 2

                numHeight.Value = 2

            Case "4x4"
                numWidth.Value = 4

                numHeight.Value = 4

            Case "8x8"
                numWidth.Value = 8

                numHeight.Value = 8

            Case "16x16"

                numWidth.Value = 16

                numHeight.Value = 16

            Case "32x32"

                numWidth.Value = 32

                numHeight.Value = 32

            Case "64x64"

                numWidth.Value = 64

                numHeight.Value = 64

            Case "128x128"

                numWidth.Value = 128

                numHeight.Value = 128

            Case "256x256"

                numWidth.Value = 256

                numHeight.Value = 256

            Case "512x512"

                numWidth.Value = 512

                numHeight.Value = 512

            Case "1024x1024"

                numWidth.Value = 1024

                numHeight.Value = 1024

            Case "2048x2048"

                numWidth.Value = 2048

                numHeight.Value = 2048

            Case "4096x4096"

                numWidth.Value = 4096

                numHeight.Value = 4096

            Case "8192x8192"

                numWidth.Value = 8192

                numHeight.Value = 8192

            ' The non-square presets are 4:1 or 2:1; 4:1 is the shape of the automatic size, so
            ' 4096x1024 matches what a 2048-high input produces without resizing.
            Case "512x128"

                numWidth.Value = 512

                numHeight.Value = 128

            Case "512x256"

                numWidth.Value = 512

                numHeight.Value = 256

            Case "1000x250"

                numWidth.Value = 1000

                numHeight.Value = 250

            Case "1000x500"

                numWidth.Value = 1000

                numHeight.Value = 500

            Case "1024x256"

                numWidth.Value = 1024

                numHeight.Value = 256

            Case "1024x512"

                numWidth.Value = 1024

                numHeight.Value = 512

            Case "2000x500"

                numWidth.Value = 2000

                numHeight.Value = 500

            Case "2000x1000"

                numWidth.Value = 2000

                numHeight.Value = 1000

            Case "2048x512"

                numWidth.Value = 2048

                numHeight.Value = 512

            Case "2048x1024"

                numWidth.Value = 2048

                numHeight.Value = 1024

            Case "4000x1000"

                numWidth.Value = 4000

                numHeight.Value = 1000

            Case "4000x2000"

                numWidth.Value = 4000

                numHeight.Value = 2000

            Case "4096x1024"

                numWidth.Value = 4096

                numHeight.Value = 1024

            Case "4096x2048"

                numWidth.Value = 4096

                numHeight.Value = 2048

            Case "8000x2000"

                numWidth.Value = 8000

                numHeight.Value = 2000
            Case "8000x4000"

                numWidth.Value = 8000

                numHeight.Value = 4000
            Case "8192x2048"

                numWidth.Value = 8192

                numHeight.Value = 2048
            Case "8192x4096"

                numWidth.Value = 8192

                numHeight.Value = 4096

        End Select

    End Sub
#End Region

#Region "AVI"

    'AVI 

    Private Sub btnToAvi_Click(sender As Object, e As EventArgs) Handles btnToAVI.Click

        ' The caption is the state: AVI Export opens the export dialog, and Stop Export raises
        ' AbortExport. High performance is turned off first so FillBatches puts every file into
        ' Batchlist1, the only list StartAVILogging reads.
        If btnToAVI.Text = "AVI Export" Then

            'disable multicore batching for mayor ram savings
            cbxHighPerformance.Checked = False


            FillBatches(txtInputFolder.Text)

            If m_fileCount > 0 Then 'atleast on file

                'initialize settings
                ExportAviDialog.cmbFrameRate.Text = "25"
                ' The dialog opens on top, centred over the form, with 25 frames per second and
                ' the file count shown; it is not modal, so this handler returns at once.
                ExportAviDialog.lblFrameCount.Text = m_fileCount
                ExportAviDialog.TopMost = True
                ExportAviDialog.Location = New Point(Location.X + Me.Width / 2 - ExportAviDialog.Width / 2, Location.Y + Me.Size.Height / 2 - ExportAviDialog.Height / 2)
                ExportAviDialog.Show() 'Finish export within the dialog => StartAVILogging()

            End If

        ElseIf btnToAVI.Text = "Stop Export" Then

            ' The export loop sees this flag before its next frame, because it lets clicks through
            ' with Application.DoEvents.
            AbortExport = True
            btnToAVI.Text = "AVI Export"

            Label8.Text = ""

        End If

    End Sub


    ''' <summary>
    ''' Encodes every file in Batchlist1 as one AVI frame, on the UI thread. The first file is
    ''' converted to fix the frame size and the filter chain is wired for AVIFormat. Then each file
    ''' is loaded, converted and sent, with DoEvents between frames so the Stop Export button and
    ''' the progress label keep working. All other inputs are disabled meanwhile.
    ''' </summary>
    Public Sub StartAVILogging(ByVal outputfilename As String, ByVal framerate As Integer, ByVal AVIFormat As String)

        btnToAVI.Text = "Stop Export"

        ExportAviDialog.Hide()

        DisableInput()

        exporting = True

        AviOutFrameIndex = 1

        AviEnded = False

        'Read the first image in the filename list in order to establish the resolution 
        LoadFirstImage(Batchlist1.Item(AviOutFrameIndex), False)
        ProcessBitmap(False)

        ' The first file's converted size fixes the stream's width and height. Collection indices
        ' start at 1, so Item(1) is the first file in name order.
        Dim AviWidth As Integer = m_outputImg.Width
        Dim AviHeight As Integer = m_outputImg.Height


        ' The format string is tested by substring, and each matching test wires its own chain.
        ' RGBA32bit connects the filter straight to the logger; the others route through
        ' ChangeFormat1 set to the matching video format.
        DsVideoLogger1.FileName = outputfilename

        'write to graph and enqueue the first frame 
        If AVIFormat.Contains("RGB24bit") Then
            GenericFilterAVI.OutputPin.Connect(ChangeFormat1.InputPin)
            ChangeFormat1.Format = Mitov.VideoLab.VideoFormat.Rgb24
            ChangeFormat1.OutputPin.Connect(DsVideoLogger1.InputPin)
        End If

        If AVIFormat.Contains("RGBA32bit") Then
            GenericFilterAVI.OutputPin.Connect(DsVideoLogger1.InputPin)

        End If

        If AVIFormat.Contains("YUY2") Then
            GenericFilterAVI.OutputPin.Connect(ChangeFormat1.InputPin)
            ChangeFormat1.Format = Mitov.VideoLab.VideoFormat.YUV422
            ChangeFormat1.OutputPin.Connect(DsVideoLogger1.InputPin)
        End If

        If AVIFormat.Contains("RGB555") Then
            GenericFilterAVI.OutputPin.Connect(ChangeFormat1.InputPin)
            ChangeFormat1.Format = Mitov.VideoLab.VideoFormat.Rgb555
            ChangeFormat1.OutputPin.Connect(DsVideoLogger1.InputPin)
        End If

        If AVIFormat.Contains("RGB565") Then
            GenericFilterAVI.OutputPin.Connect(ChangeFormat1.InputPin)
            ChangeFormat1.Format = Mitov.VideoLab.VideoFormat.Rgb565
            ChangeFormat1.OutputPin.Connect(DsVideoLogger1.InputPin)
        End If

        If AVIFormat.Contains("UYVY") Then
            GenericFilterAVI.OutputPin.Connect(ChangeFormat1.InputPin)
            ChangeFormat1.Format = Mitov.VideoLab.VideoFormat.UYVY
            ChangeFormat1.OutputPin.Connect(DsVideoLogger1.InputPin)
        End If

        If AVIFormat.Contains("IYUV") Then
            GenericFilterAVI.OutputPin.Connect(ChangeFormat1.InputPin)
            ChangeFormat1.Format = Mitov.VideoLab.VideoFormat.IYUV
            ChangeFormat1.OutputPin.Connect(DsVideoLogger1.InputPin)
        End If

        ' The stream is started with the first frame's size and the chosen frame rate before any
        ' frame is sent.
        GenericFilterAVI.SendStartCommand(AviWidth, AviHeight, framerate)

        For Each curImage As String In Batchlist1

            ' An abort closes the logger and leaves the loop; SendStopCommand still runs after it.
            If AbortExport Then
                AviEnded = True
                DsVideoLogger1.Close()

                Exit For
            End If

            ' The loop starts again with the first file, so the file used for sizing also becomes
            ' frame 1.
            LoadFirstImage(curImage, False)
            GC.Collect()
            GC.WaitForPendingFinalizers()
            ProcessBitmap(False)

            ' A frame whose converted size differs from the first is not sent, but
            ' AviOutFrameIndex still advances, so the label counts it while the video holds one
            ' frame fewer.
            If m_outputImg.Width = AviWidth And m_outputImg.Height = AviHeight Then
                ABuffer.FromBitmap(m_outputImg)
                GenericFilterAVI.SendData(ABuffer)
            End If

            Label8.Text = "Processed File: " & AviOutFrameIndex & " / " & Batchlist1.Count
            ' Lets queued clicks and paints run between frames, which keeps the progress label and
            ' the stop button working.
            Application.DoEvents()

            AviOutFrameIndex += 1

        Next


        GenericFilterAVI.SendStopCommand()

        exporting = False
        EnableInput()

    End Sub

    Private Sub DsVideoLogger1_Progress(ByVal Sender As Object, ByVal Args As Mitov.VideoLab.LoggerProgressEventArgs) Handles DsVideoLogger1.Progress

        ' AviOutFrameIndex equals the list count only from the start of the last frame until its
        ' increment after DoEvents; with 10 files, that is while frame 10 is processed. A progress
        ' event arriving then closes the logger and reports completion, and AviEnded keeps this to
        ' once per export.
        If AviOutFrameIndex = Batchlist1.Count And AviEnded = False Then
            AviEnded = True
            exporting = False
            DsVideoLogger1.Close()

            Sellaza.Tools.Ui.MsgBox.Show("AVI export finished!", Nothing, MessageBoxButtons.OK, MessageBoxIcon.None, MessageBoxDefaultButton.Button1)

            btnToAVI.Text = "AVI Export"
            Label8.Text = ""
            EnableInput()

        End If

    End Sub

    ''' <summary>
    ''' Disables each top-level control of the form except those named in the checks, so the AVI
    ''' button can still stop the export and Label8 stays enabled for progress text. Nested controls
    ''' follow their containers.
    ''' </summary>
    Sub DisableInput()

        For Each item As Control In Me.Controls

            If item.Name = "GenericFilter1" Then Continue For
            If item.Name = "DsVideoLogger1" Then Continue For
            If item.Name = "btnToAVI" Then Continue For
            If item.Name = "Label8" Then Continue For

            item.Enabled = False
        Next
    End Sub

    ''' <summary>
    ''' Sets Enabled to True on the same set of controls, including any that were disabled before
    ''' the export, such as the single-file inputs in folder mode.
    ''' </summary>
    Sub EnableInput()

        For Each item As Control In Me.Controls

            If item.Name = "GenericFilter1" Then Continue For
            If item.Name = "DsVideoLogger1" Then Continue For
            If item.Name = "btnToAVI" Then Continue For
            If item.Name = "Label8" Then Continue For

            item.Enabled = True

        Next
    End Sub

#End Region

#Region "DDS/SNP"

    ''' <summary>
    ''' Reads the whole file and asks PBA for its type, size and unpacked length. Only for type 1 or
    ''' 4, the codes SaveAsDDS_RGB_SNP and SaveAsDDS_RGBA_SNP write, does it unpack to DDS,
    ''' decompress and copy the pixels into a new 32bpp ARGB bitmap. Any other type leaves ibmp as
    ''' the caller passed it.
    ''' </summary>
    Public Sub LoadSNPFile(ByRef ibmp As Bitmap, ByVal FileName As String)

        ' An empty file makes fileBytes(0) throw IndexOutOfRangeException, which reaches the
        ' caller's Catch.
        Dim fileBytes As Byte() = File.ReadAllBytes(FileName)
        Dim Width As Integer
        Dim Height As Integer
        Dim snpFormat As Byte
        Dim ilen As Integer

        PBA.AutoSnpAnalyzeSnappedData(fileBytes(0), fileBytes.Length, snpFormat, Width, Height, ilen)

        Dim bufsrc As Byte() = New Byte(ilen - 1) {}

        If snpFormat = 1 Or snpFormat = 4 Then

            PBA.AutoSnpUnsnap(fileBytes(0), fileBytes.Length, bufsrc(0), ilen)

            Dim ilout As Integer = PBA.AutoDdsGetUncompressedDataSize(bufsrc(0), bufsrc.Length, Width, Height, True)
            Dim bufout As Byte() = New Byte(ilout - 1) {}

            PBA.AutoDdsUncompress(bufsrc(0), bufsrc.Length, bufout(0), ilout, True)

            ibmp = New Bitmap(Width, Height, System.Drawing.Imaging.PixelFormat.Format32bppArgb)

            Dim rec As Rectangle = New Rectangle(0, 0, Width, Height)

            Dim data As System.Drawing.Imaging.BitmapData = ibmp.LockBits(rec, Imaging.ImageLockMode.ReadWrite, Imaging.PixelFormat.Format32bppArgb)

            ' A 32bpp row is exactly Width * 4 bytes, so the locked data has no row padding and
            ' copies as one block: a 1024x512 image copies 2,097,152 bytes.
            Dim imageSize As Integer = Width * 4 * Height

            Marshal.Copy(bufout, 0, data.Scan0, imageSize)
            ibmp.UnlockBits(data)

        End If

    End Sub

    ''' <summary>
    ''' Works like the second half of LoadSNPFile on the file's own bytes: PBA reports the size and
    ''' decompressed length, the data is decompressed, and the pixels are copied into a new 32bpp
    ''' ARGB bitmap.
    ''' </summary>
    Public Sub LoadDDSFile(ByRef ibmp As Bitmap, ByVal FileName As String)

        Dim fileBytes As Byte() = File.ReadAllBytes(FileName)

        Dim Width, Height As Integer

        Dim ilout As Integer = PBA.AutoDdsGetUncompressedDataSize(fileBytes(0), fileBytes.Length, Width, Height, True)
        Dim bufout As Byte() = New Byte(ilout - 1) {}

        PBA.AutoDdsUncompress(fileBytes(0), fileBytes.Length, bufout(0), ilout, True)

        ibmp = New Bitmap(Width, Height, System.Drawing.Imaging.PixelFormat.Format32bppArgb)

        Dim rec As Rectangle = New Rectangle(0, 0, Width, Height)

        Dim data As System.Drawing.Imaging.BitmapData = ibmp.LockBits(rec, Imaging.ImageLockMode.ReadWrite, Imaging.PixelFormat.Format32bppArgb)

        Dim imageSize As Integer = Width * 4 * Height

        Marshal.Copy(bufout, 0, data.Scan0, imageSize)
        ibmp.UnlockBits(data)

    End Sub

    ''' <summary>
    ''' Locks the image as 24bpp RGB and copies its rows, padding included, into bufin. PBA
    ''' compresses them into a buffer sized by AutoDdsGetCompressedDataSize, which is written whole.
    ''' </summary>
    Public Sub SaveAsDDS_RGB(ByRef bitImage As Bitmap, ByVal FileName As String)

        Dim Width As Integer = bitImage.Width
        Dim Height As Integer = bitImage.Height


        Dim ilout As Integer = PBA.AutoDdsGetCompressedDataSize(Width, Height, False)
        Dim bufout As Byte() = New Byte(ilout - 1) {}


        Dim bmpdata As System.Drawing.Imaging.BitmapData = bitImage.LockBits(New Rectangle(0, 0, bitImage.Width, bitImage.Height), Imaging.ImageLockMode.ReadWrite, System.Drawing.Imaging.PixelFormat.Format24bppRgb)

        ' 24bpp rows are padded to a multiple of 4 bytes: 1025 pixels need 3075 bytes, so the
        ' stride is 3076 and ilin includes the padding. The stride is passed to PBA along with the
        ' buffer.
        Dim ilin As Integer = bmpdata.Stride * bitImage.Height
        Dim bufin As Byte() = New Byte(ilin - 1) {}

        Marshal.Copy(bmpdata.Scan0, bufin, 0, ilin)


        PBA.AutoDdsCompress(bufin(0), bmpdata.Stride, ilin, bitImage.Width, bitImage.Height, False, bufout(0), ilout, Width, Height, False, True)

        bitImage.UnlockBits(bmpdata)

        Try
            File.WriteAllBytes(FileName, bufout)

        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' The 32bpp counterpart of SaveAsDDS_RGB: the bitmap is locked as ARGB, where Width * 4 *
    ''' Height equals stride times height, and compressed with both alpha flags set.
    ''' </summary>
    Public Sub SaveAsDDS_RGBA(ByRef bitImage As Bitmap, ByVal FileName As String)

        Dim Width As Integer = bitImage.Width
        Dim Height As Integer = bitImage.Height


        Dim ilout As Integer = PBA.AutoDdsGetCompressedDataSize(Width, Height, True)
        Dim bufout As Byte() = New Byte(ilout - 1) {}

        Dim bmpdata As System.Drawing.Imaging.BitmapData = bitImage.LockBits(New Rectangle(0, 0, bitImage.Width, bitImage.Height), Imaging.ImageLockMode.ReadWrite, System.Drawing.Imaging.PixelFormat.Format32bppArgb)

        Dim ilin As Integer = bitImage.Width * 4 * bitImage.Height
        Dim bufin As Byte() = New Byte(ilin - 1) {}

        Marshal.Copy(bmpdata.Scan0, bufin, 0, ilin)

        PBA.AutoDdsCompress(bufin(0), bmpdata.Stride, ilin, bitImage.Width, bitImage.Height, True, bufout(0), ilout, Width, Height, True, True)

        bitImage.UnlockBits(bmpdata)

        Try
            File.WriteAllBytes(FileName, bufout)

        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Compresses like SaveAsDDS_RGB, then packs the DDS bytes with AutoSnpSnap using type 1, a
    ''' type LoadSNPFile accepts. bufsnp is sized by AutoSnpGetSnappedDataSize, and only the isnplen
    ''' bytes actually produced are written to a file that FileMode.Create replaces if it exists.
    ''' </summary>
    Public Sub SaveAsDDS_RGB_SNP(ByRef bitImage As Bitmap, ByVal FileName As String)

        Dim Width As Integer = bitImage.Width
        Dim Height As Integer = bitImage.Height

        Dim ilout As Integer = PBA.AutoDdsGetCompressedDataSize(Width, Height, False)
        Dim bufout As Byte() = New Byte(ilout - 1) {}

        Dim bmpdata As System.Drawing.Imaging.BitmapData = bitImage.LockBits(New Rectangle(0, 0, bitImage.Width, bitImage.Height), Imaging.ImageLockMode.ReadWrite, System.Drawing.Imaging.PixelFormat.Format24bppRgb)


        Dim ilin As Integer = bmpdata.Stride * bitImage.Height
        Dim bufin As Byte() = New Byte(ilin - 1) {}

        Marshal.Copy(bmpdata.Scan0, bufin, 0, ilin)


        PBA.AutoDdsCompress(bufin(0), bmpdata.Stride, ilin, bitImage.Width, bitImage.Height, False, bufout(0), ilout, Width, Height, False, True)

        bitImage.UnlockBits(bmpdata)

        Dim bufsnp As Byte() = New Byte(PBA.AutoSnpGetSnappedDataSize(bufout.Length) - 1) {}

        Dim isnplen As Integer

        PBA.AutoSnpSnap(bufout(0), bufout.Length, 1, Width, Height, bufsnp(0), bufsnp.Length, isnplen)

        Try
            Dim biwriter As BinaryWriter = New BinaryWriter(File.Open(FileName, FileMode.Create))
            biwriter.Write(bufsnp, 0, isnplen)
            biwriter.Close()

        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Works as SaveAsDDS_RGB_SNP does, but takes 32bpp ARGB input and packs with type 4, the other
    ''' type LoadSNPFile accepts.
    ''' </summary>
    Public Sub SaveAsDDS_RGBA_SNP(ByRef bitImage As Bitmap, ByVal FileName As String)

        Dim Width As Integer = bitImage.Width
        Dim Height As Integer = bitImage.Height

        Dim ilout As Integer = PBA.AutoDdsGetCompressedDataSize(Width, Height, True)
        Dim bufout As Byte() = New Byte(ilout - 1) {}

        Dim bmpdata As System.Drawing.Imaging.BitmapData = bitImage.LockBits(New Rectangle(0, 0, bitImage.Width, bitImage.Height), Imaging.ImageLockMode.ReadWrite, System.Drawing.Imaging.PixelFormat.Format32bppArgb)


        Dim ilin As Integer = bitImage.Width * 4 * bitImage.Height
        Dim bufin As Byte() = New Byte(ilin - 1) {}

        Marshal.Copy(bmpdata.Scan0, bufin, 0, ilin)


        PBA.AutoDdsCompress(bufin(0), bmpdata.Stride, ilin, bitImage.Width, bitImage.Height, True, bufout(0), ilout, Width, Height, True, True)

        bitImage.UnlockBits(bmpdata)

        Dim bufsnp As Byte() = New Byte(PBA.AutoSnpGetSnappedDataSize(bufout.Length) - 1) {}

        Dim isnplen As Integer

        PBA.AutoSnpSnap(bufout(0), bufout.Length, 4, Width, Height, bufsnp(0), bufsnp.Length, isnplen)

        Try
            Dim biwriter As BinaryWriter = New BinaryWriter(File.Open(FileName, FileMode.Create))
            biwriter.Write(bufsnp, 0, isnplen)
            biwriter.Close()

        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Locks the image as 32bpp ARGB, copies it, and has PBA build the BMP bytes into a buffer of
    ''' AutoDdsGetPbBmapDataSize length, which is written whole. The BMP 32bit format uses it for
    ''' both single and batch saving.
    ''' </summary>
    Public Sub SaveAsPB_BMP32_RGBA(ByRef bitImage As Bitmap, ByVal FileName As String)
        'Use this to save a proper Bmp32 Image Format 

        Dim Width As Integer = bitImage.Width
        Dim Height As Integer = bitImage.Height

        Dim ilout As Integer = PBA.AutoDdsGetPbBmapDataSize(Width, Height)
        Dim bufout As Byte() = New Byte(ilout - 1) {}

        Dim bmpdata As System.Drawing.Imaging.BitmapData = bitImage.LockBits(New Rectangle(0, 0, bitImage.Width, bitImage.Height), Imaging.ImageLockMode.ReadWrite, System.Drawing.Imaging.PixelFormat.Format32bppArgb)


        Dim ilin As Integer = bitImage.Width * 4 * bitImage.Height
        Dim bufin As Byte() = New Byte(ilin - 1) {}

        Marshal.Copy(bmpdata.Scan0, bufin, 0, ilin)


        PBA.AutoDdsBuildPbBmap(bufin(0), bmpdata.Stride, ilin, -1, bufout(0), ilout, Width, Height)

        bitImage.UnlockBits(bmpdata)

        Try
            File.WriteAllBytes(FileName, bufout)

        Catch ex As Exception
            Throw
        End Try
    End Sub

#End Region

End Class
