Option Strict On

Imports System
Imports System.Runtime.InteropServices
Imports System.Windows.Forms

Module mSearchNodes

    Public Function ExpandDirectory(ByRef path As String, rootNode As TreeNode) As Boolean

        ' DESC: Expands a directory. If it exists, specified path is expanded from the 
        '       specified root node, else it returns false
        ' PARMS: directory path, and treenode
        ' RETURNS: true, or false

        Dim newNode As New TreeNode
        Dim cNodes, count As Integer
        Dim rootNodes As TreeNodeCollection


        If (rootNode Is Nothing) Then Return False
        rootNodes = rootNode.Nodes

        Dim parentNode As TreeNode
        Dim nodes As TreeNodeCollection
        Dim curPath, searchPath As String

        ' Both sides are lowercased, so the match ignores case.
        searchPath = path.ToLower()

        curPath = mStrings.GetUNCExplorerPath(rootNode.FullPath)
        If (curPath IsNot Nothing AndAlso curPath.ToLower().Equals(searchPath)) Then
            rootNode.TreeView.SelectedNode = rootNode
            rootNode.EnsureVisible()
            Return True
        End If

        ' EndUpdate sits in Finally, so drawing resumes after an early Return or an exception.
        rootNode.TreeView.BeginUpdate()

        Try

            For Each parentNode In rootNodes

                curPath = mStrings.GetUNCExplorerPath(parentNode.FullPath).ToLower()

                If (searchPath.StartsWith(curPath)) Then 

                    parentNode.Expand()

                    If (searchPath.Equals(curPath)) Then
                        parentNode.TreeView.SelectedNode = parentNode
                        Return True
                    End If

                End If

                nodes = parentNode.Nodes

                cNodes = nodes.Count
                count = 0

                While (count < cNodes)

                    newNode = nodes(count)

                    curPath = mStrings.GetUNCExplorerPath(newNode.FullPath).ToLower()

                    ' On a prefix match the loop goes down one level and restarts at index 0 over
                    ' the matched node's children, so it never climbs back up.
                    If (searchPath.StartsWith(curPath)) Then

                        newNode.Expand()
                        nodes = newNode.Nodes
                        cNodes = nodes.Count
                        count = 0

                        If (searchPath.Equals(curPath)) Then
                            newNode.TreeView.SelectedNode = newNode
                            newNode.EnsureVisible()
                            Return True
                        End If

                    Else
                        count = count + 1
                    End If

                End While

            Next

        Catch e As Exception
            Throw e
        Finally
            rootNode.TreeView.EndUpdate()
        End Try

    End Function
    ''' <summary>
    ''' Only the five command strings do anything; any other string just recurses.
    ''' </summary>
    Public Function SearchTreeNodes(stCommand As String, tnTreeNode As TreeNode, stPathToSearchFor As String, stPathToAdd As String) As Boolean

        ' DESC: Finds the tree node that equals the directory path and carries out
        '       the command on it
        ' PARMS: stCommand - command to carry out, tnTreeNode - node to search under,
        '        stPathToSearchFor - directory path, stPathToAdd - new folder name
        ' RETURNS: true if the command was carried out, else false

        Dim sSelector As SHFILEINFO
        Dim fFlags As Integer
        Dim tnNewFolder As TreeNode

        With sSelector
            fFlags = SHGFI.SYSICONINDEX Or SHGFI.TYPENAME
        End With

        'Add a backslash to end if not already there
        If Right$(stPathToSearchFor, 1) <> Trim$("\") Then stPathToSearchFor = stPathToSearchFor & "\"

        'Look through all nodes in stPathToSearchFor and compare them with stPathToSearchFor
        For Each tnSubNode As TreeNode In tnTreeNode.Nodes

            If LCase(stPathToSearchFor) = mStrings.GetUNCExplorerPath(LCase(tnSubNode.FullPath)) Then

                Select Case stCommand

                    Case "EXPAND_NODE"
                        tnSubNode.Expand()
                        Return True

                    Case "COLLAPSE_NODE"
                        tnSubNode.Collapse()
                        Return True

                    Case "CREATE_FOLDER"

                        ' A node whose parent is not expanded has not read its own children yet,
                        ' so it gets no new child, and the search then goes on into it.
                        If tnTreeNode.IsExpanded = True Then
                            ' With SHGFI_SYSICONINDEX, iIcon is an index in the system image list,
                            ' used here for both the normal and the selected image.
                            SHGetFileInfo(stPathToSearchFor & stPathToAdd, 0, sSelector, Marshal.SizeOf(sSelector), fFlags)
                            'Add new folder to the current folder's sub nodes
                            tnNewFolder = tnSubNode.Nodes.Add(stPathToAdd)
                            tnNewFolder.ImageIndex = sSelector.iIcon
                            tnNewFolder.SelectedImageIndex = sSelector.iIcon
                            Return True
                        End If

                    Case "RENAME_FOLDER"

                        ' The parent is expanded, so the renamed child shows.
                        tnTreeNode.Expand()
                        tnSubNode.Text = stPathToAdd
                        Return True

                    Case "DELETE_FOLDER"
                        ' Returning right after Remove keeps the loop from going on over the
                        ' changed collection.
                        tnSubNode.Remove()
                        Return True

                End Select

            End If

            ' A command carried out on a deeper node ends the search here too.
            If SearchTreeNodes(stCommand, tnSubNode, stPathToSearchFor, stPathToAdd) Then Return True

        Next tnSubNode

    End Function

End Module
