Imports Xunit

Public Class mSearchNodesTests

    ''' <summary>
    ''' Desktop > My Computer > Local Disk (C:) > Windows > System32, shown in a form.
    ''' </summary>
    Private Shared Function BuildTree(ByVal form As Form) As TreeView
        Dim tree As New TreeView With {.Dock = DockStyle.Fill}
        form.Controls.Add(tree)
        ' Builds one chain whose full path reads "Desktop\My Computer\Local Disk
        ' (C:)\Windows\System32".
        tree.Nodes.Add("Desktop").Nodes.Add("My Computer").Nodes.Add("Local Disk (C:)").Nodes.Add("Windows").Nodes.Add("System32")
        form.Show()
        Return tree
    End Function

    <Fact>
    Public Sub SearchTreeNodesCarriesOutEachCommandOnTheMatchingFolder()
        Using form As New Form
            Dim tree As TreeView = BuildTree(form)
            Dim drive As TreeNode = tree.Nodes(0).Nodes(0).Nodes(0)
            Dim windows As TreeNode = drive.Nodes(0)

            ' found below the node searched: carried out, and the answer comes back up
            Assert.True(SearchTreeNodes("EXPAND_NODE", tree.Nodes(0), "C:\Windows", Nothing))
            Assert.True(windows.IsExpanded)
            Assert.True(SearchTreeNodes("COLLAPSE_NODE", drive, "C:\Windows\", Nothing))
            Assert.False(windows.IsExpanded)

            tree.ExpandAll()
            ' The new folder is appended after the existing child, so the order is System32, then
            ' Fonts.
            Assert.True(SearchTreeNodes("CREATE_FOLDER", drive, "C:\Windows\", "Fonts"))
            Assert.Equal({"System32", "Fonts"}, windows.Nodes.Cast(Of TreeNode).Select(Function(n) n.Text).ToArray())
            ' The rename and delete calls start from Windows and act on its child named in the
            ' path.
            Assert.True(SearchTreeNodes("RENAME_FOLDER", windows, "C:\Windows\Fonts", "Typefaces"))
            Assert.Equal("Typefaces", windows.Nodes(1).Text)
            Assert.True(SearchTreeNodes("DELETE_FOLDER", windows, "C:\Windows\Typefaces", Nothing))
            Assert.Equal(1, windows.Nodes.Count)

            ' A path with no match, or a command the search does not know, returns False and
            ' leaves the tree unchanged.
            Assert.False(SearchTreeNodes("DELETE_FOLDER", windows, "C:\Nowhere", Nothing))
            Assert.False(SearchTreeNodes("UNKNOWN", drive, "C:\Windows", Nothing))
            Assert.Equal(1, drive.Nodes.Count)
        End Using
    End Sub

    <Fact>
    Public Sub ExpandDirectorySelectsTheFolderAndRefusesAMissingOne()
        Using form As New Form
            Dim tree As TreeView = BuildTree(form)
            Dim system32 As TreeNode = tree.Nodes(0).Nodes(0).Nodes(0).Nodes(0).Nodes(0)

            ' The path is upper case while the node reads "Windows", so matching ignores case. On
            ' success the parent is also expanded.
            Assert.True(ExpandDirectory("C:\WINDOWS\System32\", tree.Nodes(0)))
            Assert.Same(system32, tree.SelectedNode)
            Assert.True(system32.Parent.IsExpanded)

            ' A drive that is not in the tree, or Nothing as the start node, gives False.
            Assert.False(ExpandDirectory("D:\Other\", tree.Nodes(0)))
            Assert.False(ExpandDirectory("C:\", Nothing))
        End Using
    End Sub
End Class
