''' <summary>
''' Wraps the standard open and save file dialogs so that they appear at an offset from a parent
''' form instead of at their default position. ShowDialog works out a screen point from the parent's
''' location, sets a fixed title and starts a BackgroundWorker before it enters the blocking modal
''' call. The worker polls for a visible window with the standard dialog class "#32770" and that
''' title. It moves the first one it finds without resizing it or changing its z-order. Win32Api
''' holds the user32 declarations and flag constants that both wrappers share.
''' </summary>
Public Class OpenFileDialogExt

    ''' <summary>
    ''' Created once per wrapper in the constructor, so property values set before ShowDialog carry
    ''' into the displayed dialog.
    ''' </summary>
    Dim dlg As OpenFileDialog
    Public Sub New()
        dlg = New OpenFileDialog
    End Sub


    Public Property Filename As String
        Get
            Return dlg.FileName
        End Get
        Set(ByVal value As String)
            dlg.FileName = value
        End Set
    End Property
    Public ReadOnly Property Filenames As String()
        Get
            Return dlg.FileNames
        End Get
    End Property

    Public Property Filter As String
        Get
            Return dlg.Filter
        End Get
        Set(ByVal value As String)
            dlg.Filter = value
        End Set
    End Property

    Public Property MultiSelect As Boolean
        Get
            Return dlg.Multiselect
        End Get
        Set(ByVal value As Boolean)
            dlg.Multiselect = value
        End Set
    End Property

    ''' <summary>
    ''' The result is the wrapped dialog's DialogResult, returned as Object because the function
    ''' declares no return type.
    ''' </summary>
    Public Function ShowDialog(parent As Form, Optional X As Integer = 100, Optional Y As Integer = 100)
        Dim pt As New Point(parent.Location.X + X, parent.Location.Y + Y)
        ' Example: a parent at (300, 200) with X = 100 and Y = 100 gives (400, 300), and after
        ' this offset (420, 320).
        pt.Offset(20, 20)
        dlg.Title = "Open"
        ' Must come before dlg.ShowDialog, because that call blocks this thread until the dialog
        ' closes; the worker must already be polling when the window appears.
        MoveDialogWhenOpened(dlg.Title, pt)
        Return dlg.ShowDialog
    End Function

    Private Sub MoveDialogWhenOpened(windowCaption As String, location As Point)
        ' Worker thread to detect the open file dialog, and change its location 
        ' Pass data to thread 
        Dim data As Object() = New Object() {windowCaption, location, toolBox.Handle}
        ' Start the worker thread 
        Dim thread As New System.ComponentModel.BackgroundWorker()
        AddHandler thread.DoWork, AddressOf MoveDialogThread
        ' MoveDialogThread unpacks the array by position, so the element order here must match the
        ' indexes read there.
        thread.RunWorkerAsync(data)

    End Sub

    ''' <summary>
    ''' Runs on a worker thread, not the UI thread. It tries up to 400 times with a 10 ms pause,
    ''' about four seconds in all, then stops without moving anything.
    ''' </summary>
    Private Sub MoveDialogThread(sender As Object, e As System.ComponentModel.DoWorkEventArgs)
        ' Get data passed to thread 
        Dim data As Object() = CType(e.Argument, Object())
        Dim windowCaption As String = CType(data(0), String)
        Dim location As Point = CType(data(1), Point)
        Dim parentHwnd As IntPtr = CType(data(2), IntPtr)
        Dim sleepTime As Integer = 10

        For index As Integer = 0 To 400 - 1
            Dim toolbar As IntPtr = Win32Api.FindWindow("#32770", windowCaption)
            ' A window that exists but is not yet visible is skipped and polled again, so the move
            ' applies only once the dialog is on screen; after one move the loop ends.
            If toolbar.ToInt32() > 0 AndAlso Win32Api.IsWindowVisible(toolbar) > 0 Then
                Win32Api.SetWindowPos(toolbar, System.IntPtr.Zero, location.X, location.Y, 0, 0, Win32Api.SWP_NOSIZE Or Win32Api.SWP_NOZORDER)
                Exit For
            End If

            System.Threading.Thread.Sleep(sleepTime)
        Next

    End Sub


End Class


''' <summary>
''' Works like OpenFileDialogExt, with the title "Save" and no multi-select option.
''' </summary>
Public Class SaveFileDialogExt

    Dim dlg As SaveFileDialog
    Public Sub New()
        dlg = New SaveFileDialog
    End Sub


    Public Property Filename As String
        Get
            Return dlg.FileName
        End Get
        Set(ByVal value As String)
            dlg.FileName = value
        End Set
    End Property
    Public ReadOnly Property Filenames As String()
        Get
            Return dlg.FileNames
        End Get
    End Property

    Public Property Filter As String
        Get
            Return dlg.Filter
        End Get
        Set(ByVal value As String)
            dlg.Filter = value
        End Set
    End Property

  
    Public Function ShowDialog(parent As Form, Optional X As Integer = 100, Optional Y As Integer = 100)
        Dim pt As New Point(parent.Location.X + X, parent.Location.Y + Y)
        pt.Offset(20, 20)
        dlg.Title = "Save"
        MoveDialogWhenOpened(dlg.Title, pt)
        Return dlg.ShowDialog
    End Function

    Private Sub MoveDialogWhenOpened(windowCaption As String, location As Point)
        ' Worker thread to detect the save file dialog, and change its location 
        ' Pass data to thread 
        Dim data As Object() = New Object() {windowCaption, location}
        ' Start the worker thread 
        Dim thread As New System.ComponentModel.BackgroundWorker()
        AddHandler thread.DoWork, AddressOf MoveDialogThread
        ' The worker reads only the caption and the location from this two-element array.
        thread.RunWorkerAsync(data)

    End Sub

    Private Sub MoveDialogThread(sender As Object, e As System.ComponentModel.DoWorkEventArgs)
        ' Get data passed to thread 
        Dim data As Object() = CType(e.Argument, Object())
        Dim windowCaption As String = CType(data(0), String)
        Dim location As Point = CType(data(1), Point)
        Dim sleepTime As Integer = 10

        ' Uses the same limits as the open dialog: 400 polls 10 ms apart, and the loop gives up
        ' silently after that.
        For index As Integer = 0 To 400 - 1
            Dim savebox As IntPtr = Win32Api.FindWindow("#32770", windowCaption)
            If savebox.ToInt32() > 0 AndAlso Win32Api.IsWindowVisible(savebox) > 0 Then
                Win32Api.SetWindowPos(savebox, System.IntPtr.Zero, location.X, location.Y, 0, 0, Win32Api.SWP_NOSIZE Or Win32Api.SWP_NOZORDER)

                Exit For
            End If

            System.Threading.Thread.Sleep(sleepTime)
        Next
    End Sub

End Class


''' <summary>
''' Shared P/Invoke declarations into user32, used by both dialog wrappers from their worker
''' threads.
''' </summary>
Public Class Win32Api

    ''' <summary>
    ''' Combined with Or in SetWindowPos calls: NOSIZE keeps the current size so cx and cy are
    ''' ignored, and NOZORDER keeps the stacking order so hwndInsertAfter is ignored.
    ''' </summary>
    Public Const SWP_NOSIZE As Integer = &H1
    Public Const SWP_NOZORDER As Integer = &H4


    ''' <summary>
    ''' Returns a zero handle when no top-level window matches both the class and the title; callers
    ''' treat a handle above zero as found.
    ''' </summary>
    <System.Runtime.InteropServices.DllImportAttribute("user32")> _
    Public Shared Function FindWindow(ByVal lpClassName As String, _
       ByVal lpWindowName As String) As IntPtr
    End Function

    <System.Runtime.InteropServices.DllImportAttribute("user32")> _
    Public Shared Function IsWindowVisible(ByVal hwnd As IntPtr) As Integer
    End Function

    <System.Runtime.InteropServices.DllImportAttribute("user32")> _
    Public Shared Function SetWindowPos( _
       ByVal hwnd As IntPtr, _
       ByVal hwndInsertAfter As IntPtr, _
       ByVal x As Integer, _
       ByVal y As Integer, _
       ByVal cx As Integer, _
       ByVal cy As Integer, _
       ByVal wFlags As Integer) As Integer
    End Function

    ' To set parent in VB.NET 
    <System.Runtime.InteropServices.DllImport("user32.dll", SetLastError:=True)> _
    Public Shared Function SetParent(ByVal hWndChild As IntPtr, ByVal hWndNewParent As IntPtr) As IntPtr
    End Function
End Class
