Option Strict Off
Option Explicit On
Imports System.Runtime.InteropServices

''' <summary>
''' The folder tree of NavA. Node texts build the display paths that mStrings maps to real ones:
''' drives read "Local Disk (C:)", folders carry their own name. A node's subfolders are read
''' when its parent is expanded, so every visible folder shows its expander.
''' </summary>
Public Class cNavigator
	Inherits TreeView

	''' <summary>
	''' One child per three-character root in drives ("C:\D:\"), named "Local Disk (C:)".
	''' </summary>
	Public Sub AddLogicalDrives(ByVal parent As TreeNode, ByVal drives As String)
		Dim SFI As New SHFILEINFO
		Dim nodeDrive As TreeNode
		Dim intIdx As Integer

		For intIdx = 1 To Len(drives) Step 3
			SHGetFileInfo(Mid(drives, intIdx, 3), 0, SFI, Marshal.SizeOf(SFI), SHGFI.SYSICONINDEX Or SHGFI.SMALLICON)
			nodeDrive = parent.Nodes.Add("Local Disk (" & Mid(drives, intIdx, 2) & ")")
			nodeDrive.ImageIndex = SFI.iIcon
			nodeDrive.SelectedImageIndex = SFI.iIcon
		Next intIdx
	End Sub

	''' <summary>
	''' One child per subfolder of path, named after the folder; folders with any attribute but the
	''' directory bit are drawn pale. A path that is missing or not ready adds nothing.
	''' </summary>
	Public Sub AddRootFolders(ByVal node As TreeNode, ByVal path As String)
		Dim SFI As New SHFILEINFO
		Dim nodeFolder As TreeNode
		Dim stFolders() As String

		Try
			stFolders = System.IO.Directory.GetDirectories(path)
			Array.Sort(stFolders)
		Catch
			Exit Sub
		End Try

		For Each stFolder As String In stFolders
			SHGetFileInfo(stFolder, 0, SFI, Marshal.SizeOf(SFI), SHGFI.SYSICONINDEX Or SHGFI.SMALLICON)
			nodeFolder = node.Nodes.Add(System.IO.Path.GetFileName(stFolder))
			nodeFolder.ImageIndex = SFI.iIcon
			nodeFolder.SelectedImageIndex = SFI.iIcon
			If GetFileAttributes(stFolder) <> FILE_ATTRIBUTE_DIRECTORY Then
				nodeFolder.ForeColor = Color.LightSteelBlue
			End If
		Next stFolder
	End Sub

	Private Sub cNavigator_BeforeExpand(ByVal sender As Object, ByVal e As TreeViewCancelEventArgs) Handles Me.BeforeExpand
		Dim nodeSubs As TreeNode

		' Computers list their shares when selected, not when expanded.
		If e.Node.Tag = "Computer" Then Exit Sub

		For Each nodeSubs In e.Node.Nodes
			If nodeSubs.Nodes.Count = 0 And nodeSubs.Tag <> "Computer" Then
				AddRootFolders(nodeSubs, GetUNCExplorerPath(nodeSubs.FullPath))
			End If
		Next nodeSubs
	End Sub
End Class
