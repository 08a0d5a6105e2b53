Imports System.Runtime.InteropServices

''' <summary>
''' The colour dialog of the toolbox: a ColorDialog that opens at Location (screen coordinates),
''' which the toolbox sets just beside itself before ShowDialog.
''' </summary>
Public Class cColorDialog
    Inherits ColorDialog

    Public Property Location As Point

    Private Const WM_INITDIALOG As Integer = &H110
    Private Const SWP_NOSIZE As Integer = &H1
    Private Const SWP_NOZORDER As Integer = &H4

    <DllImport("user32.dll")>
    Private Shared Function SetWindowPos(ByVal hWnd As IntPtr, ByVal hWndInsertAfter As IntPtr, ByVal x As Integer, ByVal y As Integer, ByVal cx As Integer, ByVal cy As Integer, ByVal flags As Integer) As Boolean
    End Function

    Protected Overrides Function HookProc(ByVal hWnd As IntPtr, ByVal msg As Integer, ByVal wparam As IntPtr, ByVal lparam As IntPtr) As IntPtr
        Dim result As IntPtr = MyBase.HookProc(hWnd, msg, wparam, lparam)
        If msg = WM_INITDIALOG Then SetWindowPos(hWnd, IntPtr.Zero, Location.X, Location.Y, 0, 0, SWP_NOSIZE Or SWP_NOZORDER)
        Return result
    End Function
End Class
