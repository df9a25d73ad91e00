Imports System.IO
Imports System.Reflection
Imports Xunit

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' A NavA on a shown form, over a folder the test makes; paths are the navigator's Windows form
''' of this machine's paths ("/.\tmp\..."), reached through MONO_IOMAP=all.
''' </summary>
Public Class NavATests
    Implements IDisposable

    ''' <summary>
    ''' Each test instance gets its own folder, named with a fresh GUID, so no two runs share files;
    ''' Dispose deletes it again.
    ''' </summary>
    Private ReadOnly Folder As String = Path.Combine(Path.GetTempPath(), "nav-" & Guid.NewGuid().ToString("N"))
    Private ReadOnly WindowsFolder As String
    Private ReadOnly Form As New Form With {.Size = New Size(800, 500)}
    Private ReadOnly Nav As New NavA With {.Dock = DockStyle.Fill}
    Private ReadOnly Tree As cNavigator
    Private ReadOnly List As cFileList
    Private ReadOnly Info As TextBox
    ''' <summary>
    ''' The expected order is "Up Dir.." first, then the folders, then the files, each group sorted
    ''' by Array.Sort, so "data.csv" comes before "notes.txt".
    ''' </summary>
    Private ReadOnly FullListing As String() = {"Up Dir..", "alpha", "beta", "data.csv", "notes.txt"}

    Public Sub New()
        Directory.CreateDirectory(Path.Combine(Folder, "alpha"))
        Directory.CreateDirectory(Path.Combine(Folder, "beta"))
        File.WriteAllText(Path.Combine(Folder, "notes.txt"), "n")
        File.WriteAllText(Path.Combine(Folder, "data.csv"), "d")
        File.WriteAllText(Path.Combine(Folder, "alpha", "inner.txt"), "i")
        ' Turns the machine path into the navigator's form. For example, "/tmp/nav-1a2b" becomes
        ' "/.\tmp\nav-1a2b\". The leading "/." is the two-character drive text shown in "Local
        ' Disk (/.)", and the trailing backslash matches what p_UNC_PATH returns.
        WindowsFolder = "/." & Folder.Replace("/", "\") & "\"

        Form.Controls.Add(Nav)
        ' Showing the form and pumping messages lets the navigator build its tree before the child
        ' controls are looked up.
        Form.Show()
        Application.DoEvents()
        ' Single fails the constructor if the navigator holds no tree or list, or more than one of
        ' either.
        Tree = Nav.Controls.OfType(Of cNavigator)().Single()
        List = Nav.Controls.OfType(Of cFileList)().Single()
        Info = Nav.Controls.OfType(Of TextBox)().First()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Form.Dispose()
        ' The delete is recursive, so it also removes the subfolders and files the tests add, such
        ' as beta\gamma.
        Directory.Delete(Folder, True)
    End Sub

    Private Function Names() As String()
        Return List.Items.Cast(Of ListViewItem).Select(Function(i) i.Text).ToArray()
    End Function

    ''' <summary>
    ''' Single fails the test right here when no item, or more than one item, carries the name.
    ''' </summary>
    Private Function Item(ByVal name As String) As ListViewItem
        Return List.Items.Cast(Of ListViewItem).Single(Function(i) i.Text = name)
    End Function

    ''' <summary>
    ''' Leaves focus and selection as a user's click does; setting Selected is what makes the
    ''' navigator raise FileSelectionChanged.
    ''' </summary>
    Private Sub Click(ByVal name As String)
        Item(name).Focused = True
        Item(name).Selected = True
    End Sub

    ''' <summary>
    ''' As a user's double-click: its first click selects the item, then DoubleClick is raised.
    ''' </summary>
    Private Sub DoubleClick(ByVal name As String)
        Click(name)
        ' OnDoubleClick is protected, so it is called through reflection on Control to raise the
        ' list's DoubleClick without a mouse.
        GetType(Control).GetMethod("OnDoubleClick", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(List, {EventArgs.Empty})
    End Sub

    <Fact>
    Public Sub BuildsTheTreeAndListsTheSelectedFolder()
        Dim desktop As TreeNode = Tree.Nodes(0)
        Assert.Equal("Desktop", desktop.Text)
        Assert.Equal({"My Computer", "My Network Drives"}, desktop.Nodes.Cast(Of TreeNode).Select(Function(n) n.Text).ToArray())
        ' The drive node's text is built from the first two characters of the root string, here
        ' "/.".
        Assert.Equal("Local Disk (/.)", desktop.Nodes(0).Nodes(0).Text)
        Assert.Contains(desktop.Nodes(0).Nodes(0).Nodes.Cast(Of TreeNode), Function(n) n.Text = "tmp")
        Dim computer As TreeNode = desktop.Nodes(1).Nodes(0)
        Assert.Equal(Environment.MachineName, computer.Text)
        Assert.Equal("Computer", computer.Tag)

        ' Setting the path selects the matching tree node and fills the list from that folder.
        Nav.p_UNC_PATH = WindowsFolder
        Assert.Equal(Path.GetFileName(Folder), Tree.SelectedNode.Text)
        Assert.Equal(FullListing, Names())
        Assert.Equal("File Folder", Item("alpha").SubItems(1).Text)
        Assert.Equal("TXT File", Item("notes.txt").SubItems(1).Text)
        ' The counts come from FOLDER_COUNT and FILE_COUNT, so "Up Dir.." is not counted.
        Assert.Equal("Folders... 2   Files... 2", Info.Text)

        ' The filter applies to files only; both folders stay in the list.
        Nav.FileFilter = "*.txt"
        Assert.Equal({"Up Dir..", "alpha", "beta", "notes.txt"}, Names())
        Assert.Equal("Folders... 2   Files... 1", Info.Text)
    End Sub

    <Fact>
    Public Sub DoubleClicksEnterFoldersReturnAndReportFiles()
        Dim selected As String = Nothing
        AddHandler Nav.FileSelected, Sub(p) selected = p
        Nav.p_UNC_PATH = WindowsFolder

        DoubleClick("alpha")
        Assert.Equal({"Up Dir..", "inner.txt"}, Names())
        ' Entering a folder appends its name and a backslash to the current path.
        Assert.Equal(WindowsFolder & "alpha\", Nav.p_UNC_PATH)
        Assert.Equal("alpha", Tree.SelectedNode.Text)

        DoubleClick("inner.txt")
        ' A double-click on a file does not change folder. It reports the file's full path through
        ' FileSelected.
        Assert.Equal(WindowsFolder & "alpha\inner.txt", selected)
        Assert.True(File.Exists(selected))

        ' "Up Dir.." returns to the parent folder and lists it again.
        DoubleClick("Up Dir..")
        Assert.Equal(WindowsFolder, Nav.p_UNC_PATH)
        Assert.Equal(FullListing, Names())
    End Sub

    <Fact>
    Public Sub SingleClicksReportAFileAndLeaveFoldersToTheDoubleClick()
        Dim changed As String = Nothing
        AddHandler Nav.FileSelectionChanged, Sub(p) changed = p
        Nav.p_UNC_PATH = WindowsFolder

        Click("notes.txt")
        Assert.Equal(WindowsFolder & "notes.txt", changed)
        Assert.Equal("notes.txt", Nav.FileName)

        ' A single click on a folder neither changes the path nor reports anything, so changed
        ' still holds the earlier file.
        Click("beta")
        Assert.Equal(WindowsFolder, Nav.p_UNC_PATH)
        Assert.Equal(FullListing, Names())
        Assert.Equal(WindowsFolder & "notes.txt", changed)
    End Sub

    <Fact>
    Public Sub IconSizeCommandsKeepTheListFilled()
        Nav.p_UNC_PATH = WindowsFolder
        For Each command As String In {"LARGE_ICONS", "SMALL_ICONS"}
            ' Each icon command returns "" when it is accepted, and the list keeps every item
            ' after the view changes.
            Assert.Equal("", Nav.p_SET_FILELIST_ICONS(command))
            Assert.Equal("", Nav.p_SET_TREEVIEW_ICONS(command))
            Assert.Equal(FullListing, Names())
        Next
    End Sub

    <Fact>
    Public Sub CollapsingAnotherFolderKeepsTheListedFolderCurrent()
        ' gamma gives beta a subfolder, so expanding beta has nodes to load.
        Directory.CreateDirectory(Path.Combine(Folder, "beta", "gamma"))
        Nav.p_UNC_PATH = WindowsFolder
        Dim beta As TreeNode = Tree.SelectedNode.Nodes.Cast(Of TreeNode).Single(Function(n) n.Text = "beta")
        beta.Expand()
        ' Collapsing a node other than the selected one must leave the current path and FilePath
        ' pointing at the listed folder.
        beta.Collapse()
        Assert.Equal(WindowsFolder, Nav.p_UNC_PATH)
        Click("notes.txt")
        Assert.Equal(WindowsFolder & "notes.txt", Nav.FilePath)
    End Sub
End Class
