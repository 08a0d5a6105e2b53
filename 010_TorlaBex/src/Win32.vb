' Declares a binding to the Windows shell function SHGetFileInfo and the structure it fills, so
' callers can get a file's icon handle, display name and type name; the flag constants pick icon
' and size.
Imports System.Runtime.InteropServices

Friend Class Win32

    '   FIELDS
    Public Const SHGFI_ICON As UInt32 = &H100
    Public Const SHGFI_LARGEICON As UInt32 = &H0 'Large icon
    Public Const SHGFI_SMALLICON As UInt32 = &H1 ' Small icon

    '   METHODS
    <DllImport("shell32.dll", EntryPoint:="SHGetFileInfo")>
    Public Shared Function SHGetFileInfo(ByVal pszPath As String, ByVal dwFileAttributes As UInt32, _
    ByRef psfi As SHFILEINFO, ByVal cbSizeFileInfo As UInt32, ByVal uFlags As UInt32) As IntPtr
    End Function

End Class

<StructLayout(LayoutKind.Sequential, CharSet:=CharSet.Auto)>
Friend Structure SHFILEINFO
    Public hIcon As IntPtr
    Public iIcon As Integer
    Public dwAttributes As UInteger
    ''' <summary>
    ''' Both strings are marshalled as fixed inline buffers of 260 and 80 characters, keeping the
    ''' field layout the native function expects.
    ''' </summary>
    <MarshalAs(UnmanagedType.ByValTStr, SizeConst:=260)> Public szDisplayName As String
    <MarshalAs(UnmanagedType.ByValTStr, SizeConst:=80)> Public szTypeName As String
End Structure
