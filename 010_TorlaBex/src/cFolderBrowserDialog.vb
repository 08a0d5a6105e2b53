Imports System.Runtime.InteropServices
Imports System.IO


Public Class cFolderBrowserDialog
    Public Sub New()
        MyBase.New()
        ' This call is required by the Windows Form Designer.

        InitializeComponent()
        Me.Text = "Select Folder"
        ' Add any initialization after the InitializeComponent() call.

    End Sub
    Private Sub OpenSaveFileDialog_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load

        ' The ImageList must be set and drives filled before RefreshFileSystemTree, which adds
        ' icons and iterates drives.
        trvFileSystem.ImageList = imageList1 ' Set the icon list for the FileSystem-Treeview
        drives = DriveInfo.GetDrives() ' Get all drives (A:\,...,C:\) 

        RefreshFileSystemTree()
    End Sub
    Private m_ShowFilesInTree As Boolean = False
    Public Property ShowFilesInTree() As Boolean
        Get
            Return m_ShowFilesInTree
        End Get
        Set(ByVal Value As Boolean)
            m_ShowFilesInTree = Value
        End Set
    End Property


#Region "General"

    Private drives() As DriveInfo

    Private m_FolderName As String = ""

    Public Property FolderName() As String
        Get
            Return m_FolderName
        End Get
        Set(ByVal Value As String)
            m_FolderName = Value
        End Set
    End Property


    Private m_SelectedPath As String
    ''' <summary>
    ''' Returns and sets the selected path, Only works if the given path is in the FileSystem-Treeview
    ''' </summary>

    Public Property SelectedPath() As String
        Get
            ' FullPath joins node texts with the tree's "\" separator, so a drive node "C:\" with
            ' a child "Windows" gives "C:\\Windows"; the next line collapses this to "C:\Windows".
            m_SelectedPath = trvFileSystem.SelectedNode.FullPath
            If m_SelectedPath.Contains("\\") Then m_SelectedPath = m_SelectedPath.Replace("\\", "\")
            ' The Desktop root node shows the text "Desktop" rather than a path, so that text is
            ' swapped for the real Desktop folder.
            If m_SelectedPath.StartsWith("Desktop") Then
                ' Get the full path of the Desktop
                Dim DesktopPath As String = System.Environment.GetFolderPath(System.Environment.SpecialFolder.Desktop)

                ' Replace the leading "Desktop" of the Treeview-Path with the full Desktop path
                m_SelectedPath = DesktopPath & m_SelectedPath.Substring("Desktop".Length)
            End If
            Return m_SelectedPath
        End Get
        Set(ByVal Value As String)
            Try
                ' Find throws when nothing matches; the catch then leaves both the selection and
                ' m_SelectedPath unchanged.
                trvFileSystem.SelectedNode = trvFileSystem.Nodes.Find(Value, True)(0)
                m_SelectedPath = Value
            Catch ex As Exception
            End Try
        End Set
    End Property

#End Region

#Region "FileSystem Tree"


    Private lastSelectedNode As TreeNode

    Public Sub RefreshFileSystemTree()
        ' Clear the FileSystem-Treeview
        trvFileSystem.Nodes.Clear()

        ' Get the full path of the Desktop
        Dim DesktopPath As String = System.Environment.GetFolderPath(System.Environment.SpecialFolder.Desktop)
        Dim desktopNode As New TreeNode("Desktop")
        desktopNode.Text = "Desktop"
        desktopNode.Tag = DesktopPath ' Store its full path in the .Tag-Property
        desktopNode.Name = DesktopPath ' and as its key, which SelectedPath finds
        desktopNode.ImageIndex = GetIconOfFile_Folder(DesktopPath)
        desktopNode.SelectedImageIndex = desktopNode.ImageIndex
        trvFileSystem.Nodes.Add(desktopNode)
        ' Add a child node (A dummy) so the TreeViewEvent "BeforeExpand" fires (It fires only if a Node has expandable Children)
        desktopNode.Nodes.Add("*")
        ' Iterate all drives (A:\,...,C:\)
        For Each d As DriveInfo In drives
            ' Create a TreeNode and show the name of the drive in its Text-Property
            Dim nod As New TreeNode(d.Name)
            nod.Text = d.Name
            ' Store its full path (like d.Name) in the .Tag-Property
            nod.Tag = d.Name
            nod.Name = d.Name
            nod.ImageIndex = GetIconOfFile_Folder(d.Name)
            nod.SelectedImageIndex = nod.ImageIndex

            ' Add the TreeNode to the Treeview-Node of the FileSystem-Treeview
            trvFileSystem.Nodes.Add(nod)

            ' Add subfolders to the newly generated nodes
            Try
                ' Catches every exception so one unreadable drive, such as an empty CD, does not
                ' stop the loop; addSourceChildNodes itself only catches
                ' UnauthorizedAccessException.
                addSourceChildNodes(nod)
            Catch ex As Exception
                ' Skip drives that are empty (DVD/CD)
            End Try
        Next

        ' Make the first node (Desktop) the selected one
        trvFileSystem.SelectedNode = trvFileSystem.Nodes(0)

    End Sub

    ' Add same ContextMenuStrip to all existing nodes
    Private Sub AddFSCMSToNode(ByRef inNode As TreeNode)
        Dim childNode As TreeNode
        ' Recurses through all descendants; inNode itself does not get the menu.
        For Each childNode In inNode.Nodes
            childNode.ContextMenuStrip = cmsTree
            AddFSCMSToNode(childNode)
        Next
    End Sub
    Private Sub addSourceChildNodes(ByVal dirNode As TreeNode)
        ' Get subfolders of the current node
        Dim parentDI As New IO.DirectoryInfo(dirNode.FullPath)
        Try
            Dim subDI As IO.DirectoryInfo
            For Each subDI In parentDI.GetDirectories
                ' Add node without subnodes
                Dim newNode As New TreeNode(subDI.Name)
                newNode.Tag = subDI.FullName
                newNode.Name = subDI.FullName
                dirNode.Nodes.Add(newNode)
                ' Add a child node (A dummy) so the TreeViewEvent "BeforeExpand" fires (It fires only if a Node has expandable Children)
                newNode.Nodes.Add("*")
            Next
        Catch ex As UnauthorizedAccessException
            ' Skip files without access or Invalid names
        End Try
    End Sub
    Private Sub trvProject_AfterSelect(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles trvFileSystem.AfterSelect
        lastSelectedNode = e.Node
        ' The top-level Desktop node is never kept as lastSelectedNode.
        If trvFileSystem.Nodes(0).FullPath = e.Node.FullPath Then
            lastSelectedNode = Nothing
        End If
    End Sub

    ' Add ContextMenuStrip to the node that was right clicked
    Private Sub trvProject_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles trvFileSystem.MouseDown

        ' Get the point were the node was clicked
        Dim pnt As New Point(e.X, e.Y)

        ' Get the node that was clicked
        Dim tn As TreeNode = trvFileSystem.GetNodeAt(pnt)

        ' Add ContextMenuStrip (SELECTED TREE NODE)
        If Not tn Is Nothing Then
            lastSelectedNode = tn
            If trvFileSystem.Nodes.Count > 0 Then
                If trvFileSystem.Nodes(0).FullPath = tn.FullPath Then
                    lastSelectedNode = Nothing
                End If
            End If
            trvFileSystem.SelectedNode = tn
            ' Records this node and its Tag path for OK without adding children to the tree.
            GetFilesAndFolder(tn, tn.Tag, False)
        Else
            lastSelectedNode = Nothing
        End If

    End Sub
    Private m_LastTN As TreeNode
    Private m_LastPath As String
    ''' <summary>
    ''' Errors reading Path are shown in a message box instead of being thrown; the node and path
    ''' are recorded even when the read fails.
    ''' </summary>
    Private Sub GetFilesAndFolder(ByRef tn As TreeNode, ByVal Path As String, Optional ByVal addToTree As Boolean = True)
        m_LastTN = tn
        m_LastPath = Path
        Try
            Dim dirs() As String = IO.Directory.GetDirectories(Path)
            Dim files() As String = IO.Directory.GetFiles(Path)
            If addToTree Then
                For Each dir As String In dirs
                    Dim dirNode As New TreeNode()
                    ' Expansion reads the folder path from Tag, so it must hold the full path, not
                    ' the display name.
                    dirNode.Tag = dir
                    dirNode.Name = dir
                    dirNode.Text = (New DirectoryInfo(dir)).Name
                    dirNode.ImageIndex = GetIconOfFile_Folder(dir)
                    dirNode.SelectedImageIndex = dirNode.ImageIndex
                    ' Add a child node (A dummy) so the TreeViewEvent "BeforeExpand" fires (It fires only if a Node has expandable Children)
                    dirNode.Nodes.Add(" ")
                    tn.Nodes.Add(dirNode)
                Next
            End If
        Catch ex As Exception
            Sellaza.Tools.Ui.MsgBox.Show(ex.Message, ex.Source, MessageBoxButtons.OK, MessageBoxIcon.None, MessageBoxDefaultButton.Button1)
        End Try
    End Sub
    Private Sub trvProject_BeforeExpand(ByVal sender As Object, ByVal e As TreeViewCancelEventArgs) Handles trvFileSystem.BeforeExpand
        ' Removes the dummy child before loading the real entries, so the placeholder never shows
        ' next to them.
        e.Node.Nodes.Clear()
        GetFilesAndFolder(e.Node, e.Node.Tag, True) ' Retrieve the Files and Folder of the current node and add them to the TreeView
    End Sub

    Private m_lastExt As String = ""
    Private imageList1 As New System.Windows.Forms.ImageList()
    Private m_lastIndex As Integer
    Private Function GetIconOfFile_Folder(ByVal Path As String) As Integer
        Dim f As SHFILEINFO
        f = New SHFILEINFO

        ' Get ImageList-Index of the current Item
        Win32.SHGetFileInfo(Path, 0, f, Marshal.SizeOf(f), Win32.SHGFI_ICON Or Win32.SHGFI_SMALLICON)

        ' Get Icon
        Dim ico As Icon

        ico = Icon.FromHandle(f.hIcon)

        ' Add Image to the ImageList if it is new
        Dim ext As String = IO.Path.GetExtension(Path)
        ' Only the previous extension is remembered: "a.txt" then "b.txt" share one image, but
        ' folders and drives have no extension and always add a new one.
        If m_lastExt <> ext Or ext = "" Then
            imageList1.Images.Add(ico)
            ' Get Index
            m_lastIndex = imageList1.Images.Count - 1
            ' Remember the current extension
            m_lastExt = ext
        End If
        ' Retrieve the index of the Item
        Return m_lastIndex

    End Function
    Private Sub cmbFilter_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs)
        If m_LastTN IsNot Nothing Then
            ' Update tree once
            m_LastTN.Nodes.Clear()
            GetFilesAndFolder(m_LastTN, m_LastPath, True)
        End If
    End Sub

    Private Sub OK()
        ' FolderName is the path of the selected node, however it was selected, each time OK is
        ' pressed.
        m_FolderName = SelectedPath
        Me.DialogResult = DialogResult.OK
        ' The form is hidden rather than closed, so the caller can still read FolderName and
        ' SelectedPath after ShowDialog returns.
        Me.Hide()
    End Sub
#End Region

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        OK()
    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Me.DialogResult = DialogResult.Cancel
        Me.Hide()
    End Sub

    Private Sub cmbFile_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)
        If e.KeyCode = System.Windows.Forms.Keys.Enter Then
            OK()
        End If
    End Sub


End Class
