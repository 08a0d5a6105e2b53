' Keeps a recent-files list in My.Settings.LastLoadedFiles, stored oldest first. Add moves a
' repeated path to the newest end, trims to the cap and saves the settings. GetFiles returns the
' list newest first.
Option Strict On
Option Explicit On
Imports Sellaza.IO

Public Class FileList

   Private m_maximum As Integer = 10

   Public Sub New(ByVal capacity As Integer)
      ' Replaces the default of 10.
      m_maximum = capacity
   End Sub

   Public Property Maximum() As Integer
      Get
         Return (m_maximum)
      End Get
      Set(ByVal Value As Integer)
         ' Lowering the cap does not trim the stored list; trimming happens only on the next Add.
         m_maximum = Value
      End Set
   End Property
   Public Sub Add(ByVal Item As String)
      If (My.Settings.LastLoadedFiles Is Nothing) Then
         My.Settings.LastLoadedFiles = New ArrayList
      End If
      ' A path that is already present is moved to the end rather than stored twice.
      If My.Settings.LastLoadedFiles.Contains(Item) Then
         My.Settings.LastLoadedFiles.Remove(Item)
      End If
      ' At or over the cap, index 0 is the oldest entry and is dropped until there is room.
      While My.Settings.LastLoadedFiles.Count >= m_maximum AndAlso My.Settings.LastLoadedFiles.Count > 0
         My.Settings.LastLoadedFiles.RemoveAt(0)
      End While

      ' With capacity 3 and [a,b,c], adding d drops a, giving [b,c,d]. A cap of 0 or less empties
      ' the list, and it then still holds the one new item.
      My.Settings.LastLoadedFiles.Add(Item)
      My.Settings.Save()
   End Sub
   Public Sub Clear()
      If My.Settings.LastLoadedFiles Is Nothing Then
         Exit Sub
      End If
      ' Clear does not call Save itself.
      My.Settings.LastLoadedFiles.Clear()
   End Sub

   Public Function GetFiles() As String()
      If My.Settings.LastLoadedFiles Is Nothing Then
         Return Nothing
      End If
      ' An empty list gives an upper bound of -1, so the result is a zero-length array rather than
      ' Nothing.
      Dim saRet(My.Settings.LastLoadedFiles.Count - 1) As String
      Dim iIdx As Integer = 0
      ' The loop walks backward, so [b,c,d] comes back as {d,c,b}.
      For i As Integer = My.Settings.LastLoadedFiles.Count - 1 To 0 Step -1
         saRet(iIdx) = CType(My.Settings.LastLoadedFiles.Item(i), String)
         iIdx += 1
      Next
      Return saRet
   End Function

End Class
