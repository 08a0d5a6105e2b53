' Lets the user browse the file system and pick a path to open or save. A tree holds the Desktop
' and every drive and is filled lazily: each folder node gets a placeholder child and is
' repopulated when expanded, while clicking a node lists its folders and filter-matching files in
' the list view. GetFilesAndFolder is the shared listing routine; it records the shown folder in
' m_LastPath, which OK later joins with the typed name to form Filename. The Filter setter parses
' a description|pattern string into parallel arrays indexed like the filter combo box, and it
' reads the open/save mode, so the mode must be set first. The loaded flag is set on Shown and
' cleared before the form hides, and it gates expansion and filter-change reloads.
Imports System.IO
Imports System.Runtime.InteropServices
Public Class OpenSaveFileDialog

    Private lastOpenedNode As String = ""
    ''' <summary>
    ''' False until the form is shown; while False, expanding a node or changing the filter reloads
    ''' nothing, so the tree built in the constructor is not relisted.
    ''' </summary>
    Private loaded As Boolean = False
    Private m_ShowFilesInTree As Boolean
    ''' <summary>
    ''' Snapshot of the drives taken in the constructor and again by the refresh button;
    ''' RefreshFileSystemTree builds one root node per entry.
    ''' </summary>
    Private drives() As DriveInfo

    Private Sub OpenSaveFileDialog_FormClosing(sender As System.Object, e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing


    End Sub

    Private Sub OpenSaveFileDialog_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load

    End Sub
    Public Property ShowFilesInTree() As Boolean
        Get
            Return m_ShowFilesInTree
        End Get
        Set(ByVal value As Boolean)
            m_ShowFilesInTree = value
        End Set
    End Property
    Private m_Filename As String = ""
    Public Property Filename() As String
        Get
            Return m_Filename
        End Get
        Set(ByVal value As String)
            m_Filename = value
        End Set
    End Property
    Private m_Filenames() As String
    Public ReadOnly Property Filenames() As String()
        Get
            Return m_Filenames
        End Get
    End Property

    Private m_MultiSelect As Boolean = False
    Public Property MultiSelect() As Boolean
        Get
            Return m_MultiSelect
        End Get
        Set(ByVal value As Boolean)
            ' The list view's own flag is set too, so the setting applies to the list at once.
            ListViewFiles.MultiSelect = value
            m_MultiSelect = value
        End Set
    End Property
    ''' <summary>
    ''' Parallel arrays: m_Filters holds the descriptions shown in cmbFilter and m_FilterExtensions
    ''' the matching patterns at equal indexes, so cmbFilter.SelectedIndex picks the pattern used
    ''' for listing and by OK.
    ''' </summary>
    Private m_Filters() As String = {"All Files *.*"}
    Private m_FilterExtensions() As String = {""}
    Private m_Filter As String = "All Files (*.*)|*.*"
    Public Property Filter() As String
        Get
            Return m_Filter
        End Get
        Set(ByVal value As String)
            m_Filter = value
            ' Parts alternate description, pattern; an odd count cannot pair up and goes to the
            ' fallback below.
            Dim spl() As String = m_Filter.Split("|")
            If spl.Length Mod 2 = 0 Then
                Try
                    If m_isOpenFileDialog Then
                        ' An open dialog reserves one extra trailing slot for a built-in All Files
                        ' entry. Example: "Text (*.txt)|*.txt|Images|*.jpg;*.png" has 4 parts and
                        ' 2 pairs, so the upper bound is 2 and the arrays hold 3 entries; a save
                        ' dialog gets exactly 2.
                        ReDim m_Filters(spl.Length / 2)
                        ReDim m_FilterExtensions(spl.Length / 2)
                    Else
                        ReDim m_Filters(spl.Length / 2 - 1)
                        ReDim m_FilterExtensions(spl.Length / 2 - 1)
                    End If
                    Dim pos As Int32 = 0
                    For i As Int32 = 0 To spl.Length - 1 Step 2
                        ' Patterns drop their asterisks, so "*.txt" becomes ".txt" and
                        ' "*.jpg;*.png" becomes ".jpg;.png"; "*.*" is kept whole as the
                        ' match-everything marker.
                        If Not spl(i + 1) = "*.*" Then
                            m_FilterExtensions(pos) = spl(i + 1).Replace("*", "")
                        Else
                            m_FilterExtensions(pos) = spl(i + 1)
                        End If
                        m_Filters(pos) = spl(i)
                        pos += 1
                    Next
                    ' Fills the reserved slot; its empty pattern makes OK keep the typed name
                    ' unchanged.
                    If m_isOpenFileDialog Then
                        m_Filters(m_Filters.Length - 1) = "All Files *.*"
                        m_FilterExtensions(m_FilterExtensions.Length - 1) = ""
                    End If
                    cmbFilter.Items.Clear()
                    For i As Int32 = 0 To m_Filters.Length - 1
                        m_Filters(i).Replace(".", "")
                        cmbFilter.Items.Add(m_Filters(i))
                    Next
                    ' A single pair selects that filter; otherwise the last entry is shown, which
                    ' is All Files for an open dialog and the last supplied pair for a save
                    ' dialog. In the example above the open dialog starts on All Files *.*.
                    If spl.Length = 2 Then
                        cmbFilter.Text = spl(0)
                    Else
                        cmbFilter.Text = m_Filters(m_Filters.Length - 1)
                    End If
                Catch ex As Exception
                    ' On any failure here, and for an odd part count below, the combo is emptied;
                    ' only an open dialog is reset to the single All Files entry, while a save
                    ' dialog keeps its earlier arrays with no items to choose.
                    cmbFilter.Items.Clear()

                    If m_isOpenFileDialog Then
                        cmbFilter.Text = "All Files *.*"
                        m_Filters = {"All Files *.*"}
                        m_FilterExtensions = {""}
                        cmbFilter.Items.Add("All Files *.*")
                    End If
                End Try

            Else
                ' Same fallback as the Catch above.
                cmbFilter.Items.Clear()
                If m_isOpenFileDialog Then
                    cmbFilter.Text = "All Files *.*"
                    m_Filters = {"All Files *.*"}
                    m_FilterExtensions = {""}
                    cmbFilter.Items.Add("All Files *.*")
                End If
            End If
        End Set
    End Property
    ''' <summary>
    ''' Rebuilds the tree from the drives snapshot: a Desktop root with an unfilled placeholder
    ''' child, then one root per drive whose first level of folders is loaded at once. Selecting
    ''' node 0 at the end raises AfterSelect, which puts the Desktop path in txtPath.
    ''' </summary>
    Public Sub RefreshFileSystemTree()
        trvFileSystem.Nodes.Clear()
        Try
            Dim DesktopDirectory As String = System.Environment.GetFolderPath(Environment.SpecialFolder.Desktop)
            Dim rootNode As New TreeNode("Desktop")
            rootNode.Text = "Desktop"
            rootNode.Tag = DesktopDirectory
            rootNode.ImageIndex = GetIconOfFile_Folder(DesktopDirectory)
            rootNode.SelectedImageIndex = rootNode.ImageIndex
            trvFileSystem.Nodes.Add(rootNode)
            ' The "*" child only makes the node expandable; BeforeExpand clears it and lists the
            ' real folders once loaded is True.
            rootNode.Nodes.Add("*")
            For Each drive As DriveInfo In drives

                Dim driveNode As New TreeNode(drive.Name)
                driveNode.Text = drive.Name
                driveNode.Tag = drive.Name
                driveNode.ImageIndex = GetIconOfFile_Folder(drive.Name)
                driveNode.SelectedImageIndex = driveNode.ImageIndex
                trvFileSystem.Nodes.Add(driveNode)

                ' A drive that cannot be read, such as one not ready, keeps its node with no
                ' children; the error is dropped here so the remaining drives are still added.
                Try
                    addSourceChildNodes(driveNode)
                Catch ex As Exception

                End Try


            Next
            trvFileSystem.SelectedNode = trvFileSystem.Nodes(0)
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Walks the whole subtree and attaches cmsTree to every descendant of inNode, but not to
    ''' inNode itself.
    ''' </summary>
    Private Sub AddFSCMSToNode(ByRef inNode As TreeNode)
        For Each mynode As TreeNode In inNode.Nodes
            mynode.ContextMenuStrip = cmsTree
            AddFSCMSToNode(mynode)
        Next
    End Sub

    Private Sub addSourceChildNodes(ByVal dirNode As TreeNode)
        ' Drive nodes are roots, so FullPath is the drive name such as "C:\". Children made here
        ' carry their full path in Tag, which selecting, clicking and expanding read.
        Dim dirInfo As DirectoryInfo = New DirectoryInfo(dirNode.FullPath)
        Try
            ' Only access denial is absorbed here; other IO errors reach the caller's Catch in
            ' RefreshFileSystemTree.
            For Each folder As DirectoryInfo In dirInfo.GetDirectories()
                Dim folderNode As TreeNode
                folderNode = New TreeNode(folder.Name)
                folderNode.Tag = folder.FullName
                dirNode.Nodes.Add(folderNode)
                ' Placeholder child, so the folder shows an expand button before its contents are
                ' read.
                folderNode.Nodes.Add("*")
            Next
        Catch uae As UnauthorizedAccessException
            'no permission
        End Try

    End Sub

    Private Sub trvProject_AfterSelect(sender As Object, e As TreeViewEventArgs) Handles trvFileSystem.AfterSelect
        Try
            ' Selecting the first root, the Desktop, clears lastSelectedNode, so showing the form
            ' again does not re-list it; any other node is remembered. Either way the node's Tag
            ' path is shown.
            lastSelectedNode = e.Node
            If Not trvFileSystem.Nodes(0).FullPath = e.Node.FullPath Then
            Else
                lastSelectedNode = Nothing
            End If
            txtPath.Text = e.Node.Tag

        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Folder node to restore when the form is shown; Nothing stands for the Desktop or for no
    ''' node.
    ''' </summary>
    Private lastSelectedNode As TreeNode
    ''' <summary>
    ''' A click lists the node under the cursor in the list view without adding tree children
    ''' (addtoTree False) and follows the same Desktop rule as AfterSelect. A click on empty space
    ''' forgets the node.
    ''' </summary>
    Private Sub trvProject_MouseDown(ByVal sender As Object, ByVal e As MouseEventArgs) Handles trvFileSystem.MouseDown
        Dim point As Point = New Point(e.X, e.Y)
        Dim tn As System.Windows.Forms.TreeNode = trvFileSystem.GetNodeAt(point)
        If tn IsNot Nothing Then
            lastSelectedNode = tn
            If trvFileSystem.Nodes.Count > 0 AndAlso trvFileSystem.Nodes(0).FullPath = tn.FullPath Then
                lastSelectedNode = Nothing
            End If
            trvFileSystem.SelectedNode = tn
            GetFilesAndFolder(tn, tn.Tag, False)
            lastOpenedNode = tn.FullPath
        Else
            lastSelectedNode = Nothing
        End If
    End Sub
    ''' <summary>
    ''' Called on Shown: re-lists the remembered folder and reselects it, so the list and the tree
    ''' agree when the form appears.
    ''' </summary>
    Private Sub UpdateLastSelectedNode()
        If lastSelectedNode IsNot Nothing Then
            GetFilesAndFolder(lastSelectedNode, lastSelectedNode.Tag, False)
            trvFileSystem.SelectedNode = lastSelectedNode
            trvFileSystem.Focus()
        End If
    End Sub
    ''' <summary>
    ''' Set only when a listing receives a node; listings from the path box or a double-click pass
    ''' Nothing, so this can trail m_LastPath.
    ''' </summary>
    Private m_LastTN As TreeNode 'Last opened treenode in the filesystem
    Private m_LastPath As String = System.Environment.GetFolderPath(Environment.SpecialFolder.Desktop) 'last opened path in the filesystem; the Desktop the tree starts on until a folder is opened
    ''' <summary>
    ''' Sets m_LastPath and txtPath first, so both change even if reading the folder then fails;
    ''' that failure is swallowed before the list is cleared, so the list keeps its old items. With
    ''' a node and addtoTree True, one child per subfolder is appended to tn, each with a " "
    ''' placeholder.
    ''' </summary>
    Private Sub GetFilesAndFolder(ByRef tn As TreeNode, ByVal Path As String, Optional ByVal addtoTree As Boolean = True)
        Try

            m_LastPath = Path
            txtPath.Text = Path
            Dim folderArray() As String = Directory.GetDirectories(Path)
            Dim fileArray() As String = IO.Directory.GetFiles(Path)
            If Not tn Is Nothing Then
                Dim node As TreeNode

                m_LastTN = tn
                If addtoTree Then
                    For Each folder As String In folderArray

                        node = New TreeNode
                        node.Tag = folder
                        node.Text = New DirectoryInfo(folder).Name
                        node.ImageIndex = GetIconOfFile_Folder(folder)
                        node.SelectedImageIndex = node.ImageIndex
                        node.Nodes.Add(" ")
                        tn.Nodes.Add(node)
                    Next
                End If
            End If

            ListViewFiles.Items.Clear()

            ListViewFiles.SmallImageList = imageList1

            ' Folders are always listed, whatever the filter; only files are tested against it.
            For Each folder As String In folderArray
                Dim item As New ListViewItem
                item.Text = New DirectoryInfo(folder).Name
                item.ImageIndex = GetIconOfFile_Folder(folder)
                ListViewFiles.Items.Add(item)
            Next
            For Each f As String In fileArray
                ' Lower-cased extension including the dot, so "photo.JPG" gives ".jpg", compared
                ' with the pattern chosen in cmbFilter.
                Dim ext As String = IO.Path.GetExtension(New IO.FileInfo(f).Name).ToLower()
                Dim matchesFilter As Boolean
                matchesFilter = False
                Try
                    ' This is a substring test, so ".jpg;.png" matches both extensions; a "*.*"
                    ' pattern, whatever its description, matches every file. A file with no
                    ' extension gives "" and always passes. With no filter item selected the index
                    ' is -1, the lookup throws, and only the "All Files" texts below let files
                    ' through.
                    If m_FilterExtensions(cmbFilter.SelectedIndex) = "*.*" OrElse m_FilterExtensions(cmbFilter.SelectedIndex).ToLower.Contains(ext.ToLower) Then
                        matchesFilter = True
                    End If
                Catch ex As Exception

                End Try
                ' Either All Files spelling bypasses the pattern test, so every file shows even
                ' when the extension lookup threw.
                If cmbFilter.Text = "All Files *.*" Or cmbFilter.Text = "All Files(*.*)" Or matchesFilter Then
                    Dim item As New ListViewItem
                    item.Text = New IO.FileInfo(f).Name
                    item.ImageIndex = GetIconOfFile_Folder(f)
                    ListViewFiles.Items.Add(item)
                End If


            Next
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Expansion replaces the placeholder or stale children with a fresh listing and also shows the
    ''' folder in the list view; before Shown nothing is reloaded.
    ''' </summary>
    Private Sub trvProject_BeforeExpand(sender As Object, e As TreeViewCancelEventArgs) Handles trvFileSystem.BeforeExpand
        If loaded Then
            e.Node.Nodes.Clear()
            GetFilesAndFolder(e.Node, e.Node.Tag)
            txtPath.Text = e.Node.Tag
        End If
    End Sub


    Private imageList1 As New ImageList


    ''' <summary>
    ''' Returns an index into imageList1 for the shell's small icon of Path. A new image is added
    ''' only when the extension differs from the previous call's or is empty; otherwise the previous
    ''' index is reused. Example: a.txt then b.txt share one image, while a.txt, c.doc, d.txt add
    ''' three, since only consecutive repeats share. Paths without an extension, such as drive
    ''' roots, always add an image.
    ''' </summary>
    Private Function GetIconOfFile_Folder(ByVal Path As String) As Int32
        Dim fi As SHFILEINFO
        ' Asks SHGetFileInfo for the small icon.
        Win32.SHGetFileInfo(Path, 0, fi, Marshal.SizeOf(fi), Win32.SHGFI_ICON Or Win32.SHGFI_SMALLICON)
        Dim ic As Icon = Icon.FromHandle(fi.hIcon)
        Dim thisExt As String = IO.Path.GetExtension(Path)
        If m_lastExt <> thisExt Or thisExt = "" Then

            imageList1.Images.Add(ic)
            m_lastIndex = imageList1.Images.Count - 1
            m_lastExt = thisExt
        End If
        Return m_lastIndex
    End Function
    Private m_lastExt As String = "" 'last extension added to ImageList1
    Private m_lastIndex As Int32 'last lastindex in ImageList1



    ''' <summary>
    ''' Re-lists the current folder under the new filter, but only once some listing has received a
    ''' tree node; until then m_LastTN is Nothing and the list does not change.
    ''' </summary>
    Private Sub cmbFilter_SelectedIndexChanged(sender As System.Object, e As System.EventArgs) Handles cmbFilter.SelectedIndexChanged
        If loaded Then
            If Not m_LastTN Is Nothing Then
                GetFilesAndFolder(m_LastTN, m_LastPath, False)
            End If
        End If
    End Sub


    ''' <summary>
    ''' Builds Filename from the typed name and m_LastPath, checks it against the dialog mode, and
    ''' on success hides the form with DialogResult OK.
    ''' </summary>
    Private Sub OK()
        Dim Files As String
        Files = cmbFile.Text

        Try

            ' With a specific filter the name loses only its last extension and gets the filter's:
            ' "report.old.doc" under ".txt" becomes "report.old.txt", and "scan.2024.txt" stays whole.
            ' Multi-extension filters, "All Files" and a missing selection keep the text as typed.
            If Not m_FilterExtensions(cmbFilter.SelectedIndex) = "*.*" And Not m_FilterExtensions(cmbFilter.SelectedIndex) = "" Then
                ' String.Split always returns at least one element, so the last extension is
                ' always stripped before a single-pattern filter's extension is appended.
                Dim splitt() As String = Files.Split(".")
                If splitt.Length > 0 Then
                    Files = IO.Path.ChangeExtension(Files, Nothing)
                End If
                If Not m_FilterExtensions(cmbFilter.SelectedIndex).Contains(";") Then
                    Files = Files + m_FilterExtensions(cmbFilter.SelectedIndex)
                Else
                    ' A pattern list such as ".jpg;.png" cannot be appended, so the text typed in
                    ' cmbFile is restored.
                    Files = cmbFile.Text
                End If
            End If
        Catch ex As Exception

        End Try

        ' The name is always resolved against the last listed folder, or the Desktop before one is.
        m_Filename = m_LastPath & "\" & Files
        ' Save: an existing file prompts first. Yes accepts, No closes the dialog as cancelled,
        ' and Cancel returns to the dialog with nothing changed.
        If Not m_isOpenFileDialog Then
            If IO.File.Exists(m_Filename) Then

                Dim dres As System.Windows.Forms.DialogResult = Sellaza.Tools.Ui.MsgBox.Show("Do you want to overwrite File?", "File Exists", System.Windows.Forms.MessageBoxButtons.YesNoCancel, MessageBoxIcon.None, MessageBoxDefaultButton.Button1)
                If dres = System.Windows.Forms.DialogResult.Cancel Then
                    Exit Sub
                ElseIf dres = System.Windows.Forms.DialogResult.Yes Then
                    Me.DialogResult = System.Windows.Forms.DialogResult.OK
                    loaded = False
                    Me.Hide()
                ElseIf dres = System.Windows.Forms.DialogResult.No Then
                    Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
                    loaded = False
                    Me.Hide()
                    Exit Sub
                End If

            End If
        Else
            ' Open: the combined path must name an existing file; otherwise the user is told and
            ' the form stays open.
            If Not IO.File.Exists(m_Filename) Then
                Sellaza.Tools.Ui.MsgBox.Show("Please select a file.", "No File Selected", System.Windows.Forms.MessageBoxButtons.OK, MessageBoxIcon.None, MessageBoxDefaultButton.Button1)
                Exit Sub
            End If
        End If
        ' Hiding rather than closing keeps the form instance and its fields, such as Filename,
        ' intact; loaded returns to False.
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        loaded = False
        Me.Hide()
    End Sub

    Private Sub btnOK_Click(sender As System.Object, e As System.EventArgs) Handles btnOK.Click
        OK()
    End Sub

    Private Sub btnCancel_Click(sender As System.Object, e As System.EventArgs) Handles btnCancel.Click
        loaded = False
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Hide()
    End Sub

    ''' <summary>
    ''' The mode is stored before any Filter is set, since the Filter setter reads it. The image
    ''' list is attached before the tree is built, so the icon indexes from GetIconOfFile_Folder
    ''' refer to it.
    ''' </summary>
    Public Sub New(ByVal isOpenFileDialog As Boolean)
        MyBase.New()
        Me.InitializeComponent()
        Me.m_isOpenFileDialog = isOpenFileDialog
        If isOpenFileDialog Then
            Me.Text = ("Open")
            Me.btnOK.Text = ("Open")
        Else
            Me.Text = ("Save")
            Me.btnOK.Text = ("Save")

        End If
        trvFileSystem.ImageList = imageList1
        drives = DriveInfo.GetDrives()
        RefreshFileSystemTree()


    End Sub
    Private m_isOpenFileDialog As Boolean
    ''' <summary>
    ''' Changing the mode only retitles the form and button; the filter arrays keep the shape the
    ''' earlier mode gave them, so Filter must be set again to gain or lose the All Files slot.
    ''' </summary>
    Public Property isOpenFileDialog() As Boolean
        Get
            Return m_isOpenFileDialog
        End Get
        Set(ByVal value As Boolean)
            m_isOpenFileDialog = value
            If m_isOpenFileDialog Then
                Me.Text = ("Open")
                Me.btnOK.Text = ("Open")
            Else
                Me.Text = ("Save")
                Me.btnOK.Text = ("Save")

            End If
        End Set
    End Property

    ''' <summary>
    ''' Enter in the name box submits just as the OK button does.
    ''' </summary>
    Private Sub cmbFile_KeyDown(sender As System.Object, e As System.Windows.Forms.KeyEventArgs) Handles cmbFile.KeyDown
        If e.KeyCode = Keys.Return Then
            OK()
        End If
    End Sub

    ''' <summary>
    ''' Copies the chosen item's name into cmbFile. When the selection becomes empty the index
    ''' lookup throws and the text stays as it was.
    ''' </summary>
    Private Sub ListViewFiles_SelectedIndexChanged(sender As System.Object, e As System.EventArgs) Handles ListViewFiles.SelectedIndexChanged
        Try
            cmbFile.Text = ListViewFiles.SelectedItems(0).SubItems(0).Text
        Catch ex As Exception

        End Try
    End Sub

    Private Sub ListViewFiles_DoubleClick(sender As System.Object, e As System.EventArgs) Handles ListViewFiles.DoubleClick
        If IO.File.Exists(ListViewFiles.SelectedItems(0).Text) Then
            OK()
        Else
            ' Joins the shown folder with the item name and collapses doubled backslashes.
            ' Example: "C:\" with "Users" gives "C:\\Users", reduced to "C:\Users". A UNC path
            ' keeps its leading pair: "\\srv\share\" with "x" becomes "\\srv\share\x".
            Dim newPath As String = (txtPath.Text + "\" + ListViewFiles.SelectedItems(0).Text)
            If Not (newPath.StartsWith("\\")) Then
                newPath = newPath.Replace("\\", "\")
            Else
                Dim cleaned As String = newPath.Substring(2)
                If cleaned.Contains("\\") Then
                    newPath = "\\" + cleaned.Replace("\\", "\")
                End If
            End If
            If IO.Directory.Exists(newPath) Then

                Dim tn As System.Windows.Forms.TreeNode = Nothing
                ' Listed with no node, so the tree stays as it is while m_LastPath moves to the
                ' new folder.
                GetFilesAndFolder(tn, newPath, False)
            ElseIf IO.File.Exists(newPath) Then
                OK()
            End If

        End If

    End Sub

    ''' <summary>
    ''' Enables the handlers gated by loaded, restores the remembered folder, and clears any name
    ''' left from an earlier use.
    ''' </summary>
    Private Sub OpenSaveFileDialog_Shown(sender As System.Object, e As System.EventArgs) Handles MyBase.Shown
        loaded = True

        UpdateLastSelectedNode()
        cmbFile.Text = ""
    End Sub

    ''' <summary>
    ''' Re-reads the drives so newly attached or removed ones appear.
    ''' </summary>
    Private Sub btnRefreshFileTree_Click(sender As System.Object, e As System.EventArgs) Handles btnRefreshFileTree.Click
        drives = DriveInfo.GetDrives()
        RefreshFileSystemTree()
    End Sub

    Private Sub txtPath_KeyUp(ByVal sender As Object, ByVal e As KeyEventArgs) Handles txtPath.KeyUp
        If e.KeyCode = Keys.Enter Then
            If IO.Directory.Exists(txtPath.Text) Then
                Dim tn As System.Windows.Forms.TreeNode = Nothing
                GetFilesAndFolder(tn, txtPath.Text, False)
            End If


            If txtPath.Text.StartsWith("\\") Then
                Dim cleaned As String = txtPath.Text.Substring(2)

                If cleaned.Contains(".") Then

                    If cleaned.Contains("\") Then
                        cleaned = cleaned.Replace("\", "")
                    End If
                    If cleaned.Split(".").Count = 4 Then
                        ListViewFiles.Items.Clear()

                        ListViewFiles.SmallImageList = imageList1

                        Try

                            Dim myDict As Dictionary(Of String, String) = GetNetworkShareDetailUsingWMI(cleaned)
                            For Each kvp As KeyValuePair(Of String, String) In myDict
                                ' Share names containing $ are left out of the list.
                                If Not kvp.Key.Contains("$") Then
                                    Dim item As New ListViewItem
                                    item.Text = kvp.Key
                                    item.ImageIndex = 4
                                    ListViewFiles.Items.Add(item)
                                End If
                            Next
                        Catch ex As Exception
                            ' If the share query fails, the typed path is listed as an ordinary
                            ' folder instead.
                            Dim tn As System.Windows.Forms.TreeNode = Nothing
                            GetFilesAndFolder(tn, txtPath.Text, False)
                        End Try
                    Else
                        ' Other UNC paths are listed as folders, even when the first step above
                        ' already listed them.
                        Dim tn As System.Windows.Forms.TreeNode = Nothing
                        GetFilesAndFolder(tn, txtPath.Text, False)
                    End If

                Else
                    Dim tn As System.Windows.Forms.TreeNode = Nothing
                    GetFilesAndFolder(tn, txtPath.Text, False)
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Connects to the server's root\CIMV2 namespace and returns each Win32_Share as share name
    ''' mapped to local path. Connection and query errors are not caught here and reach the caller,
    ''' and Dictionary.Add throws on a repeated name.
    ''' </summary>
    Public Shared Function GetNetworkShareDetailUsingWMI(serverName As String) As Dictionary(Of String, String)
        Dim dict As New Dictionary(Of String, String)

        'Method requires Add > Reference > System.Management namespace

        Dim connectionOptions As System.Management.ConnectionOptions = New System.Management.ConnectionOptions
        Dim scope As System.Management.ManagementScope = New System.Management.ManagementScope(Convert.ToString("\\") & serverName & "\root\CIMV2", connectionOptions)
        scope.Connect()
        Dim query As System.Management.ObjectQuery = New System.Management.ObjectQuery("select Name,Path from win32_share")
        Dim searcher As System.Management.ManagementObjectSearcher = New System.Management.ManagementObjectSearcher(scope, query)
        For Each obj As System.Management.ManagementObject In searcher.Get()
            dict.Add(obj("Name").ToString, obj("Path").ToString)
        Next

        Return dict

    End Function

End Class
