Option Strict Off
Option Explicit On

''' <summary>
''' The file list of NavA: "Up Dir.." first, then the folders, then the files that match the
''' filter, with the columns Name, Type, Size and Modified. The counts go to FOLDER_COUNT and
''' FILE_COUNT.
''' </summary>
Public Class cFileList
	Inherits ListView

	''' <summary>
	''' Nothing as filter lists every file ("*.*"). A folder that cannot be read lists nothing.
	''' </summary>
	Public Sub ListFiles(ByVal path As String, ByVal filter As String)
		Dim lvlItem As ListViewItem
		Dim stFolders() As String = New String() {}
		Dim stFiles() As String = New String() {}

		If filter Is Nothing Then filter = "*.*"

		Me.BeginUpdate()
		Me.Items.Clear()
		Me.Items.Add("Up Dir..")

		Try
			stFolders = System.IO.Directory.GetDirectories(path)
			stFiles = System.IO.Directory.GetFiles(path, filter)
			Array.Sort(stFolders)
			Array.Sort(stFiles)
		Catch
		End Try

		For Each stFolder As String In stFolders
			lvlItem = Me.Items.Add(System.IO.Path.GetFileName(stFolder))
			lvlItem.SubItems.Add("File Folder")
			lvlItem.SubItems.Add("")
			lvlItem.SubItems.Add(System.IO.Directory.GetLastWriteTime(stFolder).ToString())
		Next stFolder

		For Each stFile As String In stFiles
			Dim fiFile As New System.IO.FileInfo(stFile)
			lvlItem = Me.Items.Add(fiFile.Name)
			lvlItem.SubItems.Add(UCase(Mid(fiFile.Extension, 2)) & " File")
			lvlItem.SubItems.Add(Math.Ceiling(fiFile.Length / 1024) & " KB")
			lvlItem.SubItems.Add(fiFile.LastWriteTime.ToString())
		Next stFile

		FOLDER_COUNT = stFolders.Length
		FILE_COUNT = stFiles.Length
		Me.EndUpdate()
	End Sub
End Class
