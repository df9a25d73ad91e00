Imports NetworkSharesPicker
Imports System.Runtime.InteropServices

Partial Public Class NavA
	Private WithEvents cNavigator As New cNavigator
	Private WithEvents cFileList As New cFileList
	Private WithEvents cInfo As New TextBox
	Private WithEvents cPath As New TextBox
	Private WithEvents cToolTip As New ToolTip

	'themes
	Private m_ICON_OPERATION As Boolean

	'devices
	'cdroms
	Private m_CDROM_STATUS(0) As Object	'requires that first object is indexed to [0]

	'folders and drives
	Private m_ICON_SFI As SHFILEINFO

	'file system watcher
	Private m_D_FSW_DELETE(0) As String
	''' <summary>
	''' Each queue grows by ReDim Preserve and is then filled one slot below the new upper bound, so
	''' the last slot is always empty. An empty queue is a single empty slot (0). Readers test slot
	''' (0) and loop only to UBound - 1.
	''' </summary>
	Private m_D_FSW_CREATE(0) As String
	Private m_D_FSW_RENAME(0) As String
	Private m_F_FSW_DELETE(0) As String
	Private m_F_FSW_CREATE(0) As String
	Private m_F_FSW_RENAME(0) As String
	''' <summary>
	''' (0) counts file create and delete events; (1) holds the count seen at the previous timer
	''' tick.
	''' </summary>
	Private m_FILE_SYSTEM_COUNTER(1) As Integer
	''' <summary>
	''' Taken by the watcher threads that fill the queues and by Timer1_Tick that reads and resets them.
	''' </summary>
	Private m_FSW_LOCK As New Object

	'enhancements
	Private m_LaunchFileOnDoubleClick As Boolean = False
	Private m_FileFilter As String = "*.*"

	'events 
	Public Event FileSelectionChanged(ByVal strPath As String)
	Public Event FileSelected(ByVal strPath As String)

	Public Sub New()
		'constructors
		Dim lFoundFlag As Boolean

		InitializeComponent()

		Dim lpDrive(1) As IntPtr
		Dim lTemp As IntPtr
		Dim SFI As New SHFILEINFO
		Dim uFlags As SHGFI = SHGFI.SYSICONINDEX
		Dim intDrives As String = GetLogicalDrives()
		Dim strTitle As String
		Dim nodeRootFolder, nodeRootNodes, nodeSubs As TreeNode
		Dim intIdx, lpFlg, lFlags, intLen As Integer
		Dim lHandle As IntPtr
		Dim lpPIDL As IntPtr
		Dim shMalloc As Win32API.IMalloc

		APPLIANCE_STARTUP_PATH = Application.StartupPath

		For intIdx = 0 To 1
			'calculate root folder icon indexes
			lpDrive(intIdx) = SHGetFileInfo("c:\", 0, SFI, Marshal.SizeOf(SFI), SHGFI.SYSICONINDEX Or SHGFI.TYPENAME Or SHGFI.SMALLICON)

			'assign root folder small icon index [intIdx]
			SendMessage(cNavigator.Handle, TVM_SETIMAGELIST, intIdx, lpDrive(intIdx).ToInt32)

			'assign root folder small icon index [intIdx]
			SendMessage(cFileList.Handle, LVM_SETIMAGELIST, intIdx, lpDrive(intIdx).ToInt32)
		Next

		'Set properties for cInfo TextBox

		With cInfo
			.BorderStyle = BorderStyle.None
			.BackColor = Color.CornflowerBlue
			.ForeColor = Color.White
		End With

		'Set properties for cPath TextBox

		With cPath
			.BorderStyle = BorderStyle.None
			.BackColor = Color.CornflowerBlue
			.ForeColor = Color.White
		End With

		'set properties for cNavigator - TREEVIEW Control

		With cNavigator
			.Visible = False
			.ShowRootLines = False
			.BorderStyle = BorderStyle.None
			.ShowLines = False
			.HotTracking = True
			.HideSelection = False

			lFlags = 3
			lpFlg = Win32API.Shell32.BffStyles.NewDialogStyle
			strTitle = "Please select a folder below:"

			intLen = lFlags Or lpFlg
			If (intLen And Win32API.Shell32.BffStyles.NewDialogStyle) = Win32API.Shell32.BffStyles.NewDialogStyle Then
				Application.OleRequired()
			End If

			'default root folder to Desktop
			lpPIDL = IntPtr.Zero

			If (Not Parent Is Nothing) Then
				lHandle = Parent.Handle
			Else
				lHandle = Win32API.GetActiveWindow
			End If

			Try
				'create new root folder
				Win32API.Shell32.SHGetSpecialFolderLocation(lHandle, FolderID.Desktop, lpPIDL)
				If (lpPIDL.Equals(IntPtr.Zero)) Then
					' This Return, and the three below, leave the constructor at once, so the
					' later tree nodes, the list columns and all four child controls are never
					' added. The Finally block still runs and frees lpPIDL.
					Return
				End If

				'display root folder icon
				lTemp = SHGetFileInfo(lpPIDL, 0, SFI, Marshal.SizeOf(SFI), CInt(uFlags Or SHGFI.PIDL))

			Finally
				'release root folder memory handle
				shMalloc = Win32API.GetSHMalloc
				shMalloc.Free(lpPIDL)

			End Try

			'add root folder node
			nodeRootFolder = .Nodes.Add("Desktop")
			nodeRootFolder.ImageIndex = SFI.iIcon 'folder closed icon
			nodeRootFolder.SelectedImageIndex = SFI.iIcon 'folder open icon

			Try

				'create local drives root node
				Win32API.Shell32.SHGetSpecialFolderLocation(lHandle, FolderID.MyComputer, lpPIDL)
				If (lpPIDL.Equals(IntPtr.Zero)) Then
					Return
				End If

				'display root folder icon
				lTemp = SHGetFileInfo(lpPIDL, 0, SFI, Marshal.SizeOf(SFI), CInt(uFlags Or SHGFI.PIDL))

			Finally
				'release root folder memory handle
				shMalloc = Win32API.GetSHMalloc
				shMalloc.Free(lpPIDL)

			End Try

			'add root folder node under desktop
			nodeRootNodes = .Nodes(0).Nodes.Add("My Computer")
			nodeRootNodes.ImageIndex = SFI.iIcon 'folder closed icon
			nodeRootNodes.SelectedImageIndex = SFI.iIcon 'folder open icon

			Try
				'create my network drives root node
				Win32API.Shell32.SHGetSpecialFolderLocation(lHandle, FolderID.NetAndDialUpConnections, lpPIDL)
				If (lpPIDL.Equals(IntPtr.Zero)) Then
					Return
				End If

				'display root folder icon
				lTemp = SHGetFileInfo(lpPIDL, 0, SFI, Marshal.SizeOf(SFI), CInt(uFlags Or SHGFI.PIDL))

			Finally
				'release root folder memory window handle
				shMalloc = Win32API.GetSHMalloc
				shMalloc.Free(lpPIDL)

			End Try

			'add root folder node under desktop
			nodeRootNodes = .Nodes(0).Nodes.Add("My Network Drives")
			nodeRootNodes.ImageIndex = SFI.iIcon 'folder closed icon
			nodeRootNodes.SelectedImageIndex = SFI.iIcon 'folder open icon

			Try
				Dim Picker As New CompPicker
				' nodeRootNodes still holds the "My Network Drives" node here, so the servers go
				' under it. Each is tagged "Computer" for cNavigator_BeforeSelect.
				Dim Computers As ArrayList = Picker.GetServerList
				Dim Computer As String

				Win32API.Shell32.SHGetSpecialFolderLocation(lHandle, FolderID.NetworkNeighborhood, lpPIDL)
				If (lpPIDL.Equals(IntPtr.Zero)) Then
					Return
				End If

				'display root folder icon
				lTemp = SHGetFileInfo(lpPIDL, 0, SFI, Marshal.SizeOf(SFI), CInt(uFlags Or SHGFI.PIDL))

				For Each Computer In Computers
					nodeSubs = nodeRootNodes.Nodes.Add(Computer)
					nodeSubs.ImageIndex = SFI.iIcon
					nodeSubs.SelectedImageIndex = SFI.iIcon
					nodeSubs.Tag = "Computer"
				Next

			Finally

			End Try

			'add support folders
			For Each nodeRootFolder In .Nodes
				nodeRootFolder.Expand()
				For Each nodeRootNodes In nodeRootFolder.Nodes
					' Drives are added only under My Computer. The inner loop then visits every
					' second-level child, including the computer nodes.
					If nodeRootNodes.FullPath = "Desktop\My Computer" Then
						.AddLogicalDrives(nodeRootNodes, intDrives)
					End If

					For Each nodeSubs In nodeRootNodes.Nodes
						'add folders to iNet folder only, if appropriate
						intIdx = GetDriveType(GetUNCExplorerPath(nodeSubs.FullPath))

						' CD-ROM drives are not watched. They go into m_CDROM_STATUS and are
						' polled by Timer1_Tick instead.
						If intIdx = DRIVE_CDROM Then
							' Each entry is the drive root followed by the single flag from
							' IsDriveReady. Timer1_Tick reads the root as the first three
							' characters and the flag at position 4.
							ReDim Preserve m_CDROM_STATUS(UBound(m_CDROM_STATUS) + 1)
							m_CDROM_STATUS(UBound(m_CDROM_STATUS) - 1) = GetUNCExplorerPath(nodeSubs.FullPath) & IsDriveReady(GetUNCExplorerPath(nodeSubs.FullPath))
						ElseIf (intIdx = DRIVE_FIXED Or intIdx = DRIVE_REMOTE And GetUNCExplorerPath(nodeSubs.FullPath) > "") Then
							' The first fixed drive found becomes the starting EXPLORER_PATH;
							' later ones are only watched.
							If (intIdx = DRIVE_FIXED And Not lFoundFlag) Then
								'required for File System Watcher
								EXPLORER_PATH = GetUNCExplorerPath(nodeSubs.FullPath)
								lFoundFlag = True
							End If

							' A folder watcher starts only if the file watcher on the same path
							' started. Both return False instead of throwing when the path cannot
							' be watched.
							If (FileSystemWatcher(GetUNCExplorerPath(nodeSubs.FullPath))) Then
								DirSystemWatcher(GetUNCExplorerPath(nodeSubs.FullPath))
							End If
						End If

						'display folder icons for file expanders
						If (Len(nodeSubs.Text) - 2) > 0 Then

							'avoid server names like (\\SERVER) mucking
							'up the list when adding root folders.
							If (nodeSubs.Text.StartsWith("(\\")) Then
								' Share nodes are named "(" & UNC path & ")" in
								' cNavigator_BeforeSelect. This drops the parentheses and adds a
								' trailing separator.
								.AddRootFolders(nodeSubs, Mid(nodeSubs.Text, 2, Len(nodeSubs.Text) - 2) & "\")
							Else
								' This takes the two characters before the last one. Example:
								' "Remote Disk (Z:)" is 16 long, Mid from 14 for 2 gives "Z:", so
								' "Z:\" is passed.
								.AddRootFolders(nodeSubs, Mid(nodeSubs.Text, Len(nodeSubs.Text) - 2, 2) & "\")
							End If
						End If
					Next nodeSubs
				Next nodeRootNodes
			Next nodeRootFolder

			.Visible = True
		End With

		'Set properties for cFileList - LIST Control
		With cFileList
			.Visible = False
			.View = View.Details
			.BorderStyle = BorderStyle.None
			.FullRowSelect = True
			.Columns.Add("Name", 308, HorizontalAlignment.Left)
			.Columns.Add("Type", 135, HorizontalAlignment.Left)
			.Columns.Add("Size", 85, HorizontalAlignment.Left)
			.Columns.Add("Modified", 100, HorizontalAlignment.Left)
			.Visible = True
		End With

		'cToolTip - tooptip control
		With cToolTip
			.AutoPopDelay = 200
			.InitialDelay = 500
			.ReshowDelay = 100
			.ShowAlways = True
		End With


		Me.Controls.Add(cNavigator)
		Me.Controls.Add(cFileList)
		Me.Controls.Add(cInfo)
		Me.Controls.Add(cPath)
	End Sub
	Private Sub cFileList_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cFileList.SelectedIndexChanged
		' Paths are joined by plain concatenation, so EXPLORER_PATH must end with a separator.
		' Folders go to p_UNC_PATH, which expands the tree; only other items raise
		' FileSelectionChanged.
		Dim UNCPath As String = String.Concat(EXPLORER_PATH, cFileList.FocusedItem.Text)

		If System.IO.Directory.Exists(UNCPath) Then
			p_UNC_PATH = UNCPath
		Else
			RaiseEvent FileSelectionChanged(UNCPath)
		End If
	End Sub

	Public Property LaunchFileOnDoubleClick() As Boolean
		Get
			Return m_LaunchFileOnDoubleClick
		End Get
		Set(ByVal Value As Boolean)
            m_LaunchFileOnDoubleClick = Value
		End Set
	End Property

	Public Property FilePath() As String
		Get
			If cFileList.FocusedItem Is Nothing Then
				Return ""
			Else
				Return String.Concat(EXPLORER_PATH, cFileList.FocusedItem.Text)
			End If
		End Get
		Set(ByVal Value As String)

		End Set

	End Property

	Public Property FileName() As String
		Get
			If cFileList.FocusedItem Is Nothing Then
				Return ""
			Else
				Return Me.cFileList.FocusedItem.Text
			End If
		End Get
		Set(ByVal Value As String)

		End Set

	End Property

	Public Property FileFilter() As String
		Get
			Return m_FileFilter
		End Get
		Set(ByVal Value As String)
            m_FileFilter = Value
			If EXPLORER_PATH.Length > 1 And Not Me.cNavigator.SelectedNode Is Nothing Then
				' This re-runs the selection handler to relist the current folder with the new
				' filter. It is skipped before any folder has been shown or while nothing is
				' selected in the tree.
				Me.cNavigator_AfterSelect(Me, New TreeViewEventArgs(Me.cNavigator.SelectedNode))
			End If
		End Set
	End Property

	Public Sub LaunchCurrentFile()

		' Folders and missing files are ignored.
		If System.IO.File.Exists(Me.FilePath) Then
			With Me.cFileList
				Call ExecuteApplication(.Handle.ToInt32, .FocusedItem.Text, EXPLORER_PATH)
			End With
		End If

	End Sub

	Private Sub NavA_SizeChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.SizeChanged
		'set properties for cInfo - TEXTBOX Control above File List

		With cInfo
			.Text = "Information"
			.Top = 14
			.Left = 0
			.Height = 16
			.Width = Me.Width - 1

		End With

		'set properties for cPath - TEXTBOX Control above Navigator
		With cPath
			.Text = "UNC Path"
			.Top = 0
			.Left = 0
			.Height = 16
			.Width = Me.Width - 1

		End With

		'set properties for cNavigator - TREEVIEW Control
		With Me.cNavigator
			.Top = 28
			' The tree takes 40% of the width, and the list fills the rest less a 2-pixel gap. At
			' the default 448 x 312 size the tree is 179 wide, the list sits at Left 181 and is
			' 266 wide, and both are 268 high from Top 28.
			.Width = CInt(Me.Width / 2.5)
			.Height = Me.Height - 44

		End With

		'set properties for cFileList - LIST Control
		With Me.cFileList
			.Top = 28
			.Left = Me.cNavigator.Width + 2
			.Width = Me.Width - Me.cNavigator.Width - 3
			.Height = Me.Height - 44

		End With

	End Sub

	Private Sub cNavigator_AfterCollapse(ByVal sender As System.Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles cNavigator.AfterCollapse
		Dim UNCPath As String = GetUNCExplorerPath(e.Node.FullPath)
		' Only the selected folder is the one the list shows; another node's collapse leaves the path.
		If e.Node Is Me.cNavigator.SelectedNode AndAlso System.IO.Directory.Exists(UNCPath) Then
			Me.Cursor = Cursors.WaitCursor
			EXPLORER_PATH = UNCPath
			Me.Cursor = Cursors.Default
		End If
	End Sub

	Private Sub cNavigator_AfterSelect(ByVal sender As System.Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles cNavigator.AfterSelect
		Dim UNCPath As String = GetUNCExplorerPath(e.Node.FullPath)

		' AddIcons does nothing while this flag is False. It is set True only after ListFiles has
		' filled the list.
		m_ICON_OPERATION = False
		Me.Cursor = Cursors.WaitCursor
		' Timer1 is paused so a tick cannot reload the list in the middle of this load. It is
		' re-enabled below even when the load throws.
		Timer1.Enabled = False

		Try
			Me.cFileList.ListFiles(UNCPath, m_FileFilter)
			cInfo.Text = "Folders... " & FOLDER_COUNT & "   Files... " & FILE_COUNT
			m_ICON_OPERATION = True 'ok to process icon
			AddIcons(UNCPath)

		Catch ex As Exception
			MessageBox.Show(ex.Message, "Exception", MessageBoxButtons.OK, MessageBoxIcon.Error)
		End Try

		'required for File System Watcher
		EXPLORER_PATH = UNCPath

		Timer1.Enabled = True
		Me.Cursor = Cursors.Default

	End Sub

    Private Sub cNavigator_BeforeSelect(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewCancelEventArgs) Handles cNavigator.BeforeSelect
        'updated cPath when cNavigator selection changes

        Dim strEXPLORER_PATH As String

        If System.IO.Directory.Exists(GetUNCExplorerPath(e.Node.FullPath)) Then
            Dim SFI As New SHFILEINFO
            Dim uFlags As SHGFI = SHGFI.SYSICONINDEX Or SHGFI.OPENICON

            cPath.Text = GetUNCExplorerPath(e.Node.FullPath)
            'required for File System Watcher
            EXPLORER_PATH = cPath.Text

            strEXPLORER_PATH = EXPLORER_PATH

            SHGetFileInfo(strEXPLORER_PATH, 0, SFI, Marshal.SizeOf(SFI), uFlags)

            EXPLORER_PATH = strEXPLORER_PATH

            e.Node.SelectedImageIndex = SFI.iIcon

            'Release the icon resources.
            DestroyIcon(SFI.hIcon.ToInt32())

            'list the disk shares of a network computer
        ElseIf (e.Node.Tag = "Computer" And e.Node.Nodes.Count < 1) Then
            ' A computer node gets its disk shares as children only the first time it is chosen.
            ' The selection is then cancelled, so the file list keeps the folder it showed.
            Dim Shares As ShareCollection = ShareCollection.GetShares(e.Node.Text)
            Dim aShare As Share

            For Each aShare In Shares
                If (aShare.ShareType = NetworkSharesPicker.ShareType.DiskDrive) Then
                    e.Node.Nodes.Add("(" & ShareCollection.PathToUnc(aShare.Path) & ")")
                End If
            Next

            If (e.Node.Nodes.Count > 0) Then
                e.Node.Nodes(0).EnsureVisible()
            End If

            e.Cancel = True
        Else
            ' Nodes that are neither existing folders nor computers cannot be selected.
            e.Cancel = True
        End If
    End Sub

    Private Sub cFileList_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles cFileList.DoubleClick
        Dim UNCPath As String = String.Concat(EXPLORER_PATH, cFileList.FocusedItem.Text)
        ' FileSelected fires for folders as well as files, but only while double-click launching
        ' is off.
        If Not Me.LaunchFileOnDoubleClick Then
            RaiseEvent FileSelected(UNCPath)
        End If

        Timer1.Enabled = False

        Try

            If (System.IO.File.Exists(UNCPath) And Me.LaunchFileOnDoubleClick) Then
                With Me.cFileList
                    Call ExecuteApplication(.Handle.ToInt32, .FocusedItem.Text, EXPLORER_PATH)
                End With
            ElseIf System.IO.Directory.Exists(UNCPath) Then
                m_ICON_OPERATION = False
                Me.Cursor = Cursors.WaitCursor
                ' The trailing separator keeps EXPLORER_PATH usable for the concatenation in
                ' FilePath and the list handlers.
                Me.cFileList.ListFiles(UNCPath & "\", m_FileFilter)

                EXPLORER_PATH = UNCPath & "\"
                cInfo.Text = "Folders... " & FOLDER_COUNT & "   Files... " & FILE_COUNT
                cPath.Text = EXPLORER_PATH

                Me.Cursor = Cursors.Default
                ExpandDirectory(UNCPath & "\", Me.cNavigator.SelectedNode)
                m_ICON_OPERATION = True 'ok to process icon
                AddIcons(UNCPath & "\")

            ElseIf Me.cFileList.FocusedItem.Text = "Up Dir.." Then
                m_ICON_OPERATION = False
                Me.Cursor = Cursors.WaitCursor
                UNCPath = StripUNCExtension(EXPLORER_PATH & "\")
                Me.cFileList.ListFiles(StripUNCExtension(UNCPath), m_FileFilter)

                'required for File System Watcher
                EXPLORER_PATH = StripUNCExtension(UNCPath)
                cInfo.Text = "Folders... " & FOLDER_COUNT & "   Files... " & FILE_COUNT
                cPath.Text = EXPLORER_PATH
                Dim nodeSubs As TreeNode
                For Each nodeSubs In Me.cNavigator.Nodes
                    SearchTreeNodes("COLLAPSE_NODE", nodeSubs, StripUNCExtension(UNCPath), Nothing)
                Next nodeSubs
                Me.Cursor = Cursors.Default
                m_ICON_OPERATION = True 'ok to process icon
                AddIcons(StripUNCExtension(UNCPath))

            End If


        Catch ex As Exception
            MessageBox.Show(ex.Message, "Exception", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

        Timer1.Enabled = True

    End Sub

    ''' <summary>
    ''' This fills the shell icon, type name and modified time for every row except the first.
    ''' Folders, marked "File Folder" in the type column, are looked up on disk; other items use
    ''' USEFILEATTRIBUTES, so the shell works from the name alone. Any exception ends the whole pass
    ''' and leaves later rows unchanged.
    ''' </summary>
    Private Sub AddIcons(ByVal stPath As String)

        If Not m_ICON_OPERATION Then
            Exit Sub
        End If

        Dim intIdx As Integer

        With cFileList
            For intIdx = 0 To .Items.Count - 1
                Try
                    If intIdx > 0 Then
                        If .Items(intIdx).SubItems(1).Text.Equals("File Folder") Then
                            SHGetFileInfo(stPath & .Items(intIdx).Text, 0, m_ICON_SFI, Marshal.SizeOf(m_ICON_SFI), SHGFI.SYSICONINDEX Or SHGFI.TYPENAME)
                        Else
                            SHGetFileInfo(stPath & .Items(intIdx).Text, 0, m_ICON_SFI, Marshal.SizeOf(m_ICON_SFI), SHGFI.SYSICONINDEX Or SHGFI.TYPENAME Or SHGFI.USEFILEATTRIBUTES)
                        End If
                    End If

                    If Not m_ICON_SFI.szTypeName Is Nothing And intIdx > 0 Then
                        .Items(intIdx).ImageIndex = m_ICON_SFI.iIcon
                        .Items(intIdx).SubItems(1).Text = m_ICON_SFI.szTypeName
                        .Items(intIdx).SubItems(3).Text = System.IO.File.GetLastWriteTime(stPath & .Items(intIdx).Text)
                    End If

                    ' DoEvents lets other events run between rows during a long pass.
                    Application.DoEvents()
                Catch ex As Exception
                    Return
                End Try
            Next intIdx
        End With

    End Sub

	Private Function DirSystemWatcher(ByVal stPath As String) As Boolean
		Try
			With New System.IO.FileSystemWatcher
				.Path = stPath
				.IncludeSubdirectories = True
				.NotifyFilter = System.IO.NotifyFilters.DirectoryName
				.InternalBufferSize = 12
				AddHandler .Changed, AddressOf OnDirChanged
				AddHandler .Created, AddressOf OnDirCreated
				AddHandler .Deleted, AddressOf OnDirDeleted
				AddHandler .Renamed, AddressOf OnDirRenamed
				.EnableRaisingEvents = True
			End With
		Catch ex As Exception
			Return False
		End Try
		Return True
	End Function

	Private Sub OnDirChanged(ByVal obSource As Object, ByVal SIF As System.IO.FileSystemEventArgs)
	End Sub

	Private Sub OnDirCreated(ByVal obSource As Object, ByVal SIF As System.IO.FileSystemEventArgs)
		' Empty paths are not queued, because an empty slot (0) means the queue holds nothing.
		SyncLock m_FSW_LOCK
			If SIF.FullPath > Trim("") Then
				ReDim Preserve m_D_FSW_CREATE(UBound(m_D_FSW_CREATE) + 1)
				m_D_FSW_CREATE(UBound(m_D_FSW_CREATE) - 1) = SIF.FullPath
			End If
		End SyncLock
	End Sub

	Private Sub OnDirDeleted(ByVal obSource As Object, ByVal SIF As System.IO.FileSystemEventArgs)
		SyncLock m_FSW_LOCK
			If SIF.FullPath > Trim("") Then
				ReDim Preserve m_D_FSW_DELETE(UBound(m_D_FSW_DELETE) + 1)
				m_D_FSW_DELETE(UBound(m_D_FSW_DELETE) - 1) = SIF.FullPath
			End If
		End SyncLock

	End Sub

	Private Sub OnDirRenamed(ByVal obSource As Object, ByVal SIF As System.IO.RenamedEventArgs)
		SyncLock m_FSW_LOCK
			If SIF.FullPath > Trim("") Then
				ReDim Preserve m_D_FSW_RENAME(UBound(m_D_FSW_RENAME) + 1)
				' A rename entry holds the old path, "¬" and the new path in one string. Readers pass
				' it to GetUNCRenameBefAftPaths.
				m_D_FSW_RENAME(UBound(m_D_FSW_RENAME) - 1) = SIF.OldFullPath & "¬" & SIF.FullPath
			End If
		End SyncLock
	End Sub

	Private Function FileSystemWatcher(ByVal stPath As String) As Boolean

		Try
			With New System.IO.FileSystemWatcher
				.Path = stPath
				.IncludeSubdirectories = True
				.NotifyFilter = System.IO.NotifyFilters.FileName
				.InternalBufferSize = 12
				AddHandler .Changed, AddressOf OnFileChanged
				AddHandler .Created, AddressOf OnFileCreated
				AddHandler .Deleted, AddressOf OnFileDeleted
				AddHandler .Renamed, AddressOf OnFileRenamed
				.EnableRaisingEvents = True

			End With

		Catch
			Return False

		End Try

		Return True

	End Function

	Private Sub OnFileChanged(ByVal obSource As Object, ByVal SIF As System.IO.FileSystemEventArgs)

	End Sub

	Private Sub OnFileCreated(ByVal obSource As Object, ByVal SIF As System.IO.FileSystemEventArgs)

		SyncLock m_FSW_LOCK
			If SIF.FullPath > Trim("") Then
				ReDim Preserve m_F_FSW_CREATE(UBound(m_F_FSW_CREATE) + 1)
				m_F_FSW_CREATE(UBound(m_F_FSW_CREATE) - 1) = SIF.FullPath
	
				' Only creates and deletes are counted. Renames reload on the next tick without
				' waiting for a quiet interval.
				m_FILE_SYSTEM_COUNTER(0) = m_FILE_SYSTEM_COUNTER(0) + 1
			End If
		End SyncLock

	End Sub

	Private Sub OnFileDeleted(ByVal obSource As Object, ByVal SIF As System.IO.FileSystemEventArgs)

		SyncLock m_FSW_LOCK
			If SIF.FullPath > Trim("") Then
				ReDim Preserve m_F_FSW_DELETE(UBound(m_F_FSW_DELETE) + 1)
				m_F_FSW_DELETE(UBound(m_F_FSW_DELETE) - 1) = SIF.FullPath
	
				m_FILE_SYSTEM_COUNTER(0) = m_FILE_SYSTEM_COUNTER(0) + 1
			End If
		End SyncLock

	End Sub

	Private Sub OnFileRenamed(ByVal obSource As Object, ByVal SIF As System.IO.RenamedEventArgs)

		SyncLock m_FSW_LOCK
			If SIF.FullPath > Trim("") Then
				ReDim Preserve m_F_FSW_RENAME(UBound(m_F_FSW_RENAME) + 1)
				m_F_FSW_RENAME(UBound(m_F_FSW_RENAME) - 1) = SIF.OldFullPath & "¬" & SIF.FullPath
	
			End If
		End SyncLock

	End Sub

	Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick
		'this procedure monitors all installed CD-ROM devices for any changes
		'this procedure monitors EXPLORER_PATH for any changes in file status
		'this procedure monitors all navigator root folders for any changes in folder status

		'The file system counters make the UI wait until no more changes are being
		'made to the EXPLORER_PATH view before the listview is updated; both are then reset to 0.

		Dim intUbound As Integer = UBound(m_CDROM_STATUS) - 1
		Dim stAnswer As String
		Dim lAttributes As Integer, stTemp As String
		Dim intIdx As Short
		Dim nodeRootFolder, nodeRootNodes, nodeSubs, nodeRemove As TreeNode
		Dim lvlItem As ListViewItem
		Dim shItems() As String

		' Every CD entry is polled on each tick. The last slot of m_CDROM_STATUS is always empty,
		' so the loop stops at UBound - 1.
		For intIdx = LBound(m_CDROM_STATUS) To intUbound
			stAnswer = IsDriveReady(Mid(m_CDROM_STATUS(intIdx), 1, 3))

			If stAnswer <> Mid(m_CDROM_STATUS(intIdx), 4, 1) Then
				Dim SFI As New SHFILEINFO
				Dim uFlags As SHGFI = SHGFI.SYSICONINDEX Or SHGFI.OPENICON

				Me.Cursor = Cursors.WaitCursor
				Me.cNavigator.BeginUpdate()
				Me.cFileList.BeginUpdate()

				' The Mid statement overwrites the stored flag in place, so each change of drive
				' state is handled once rather than on every tick.
				Mid(m_CDROM_STATUS(intIdx), 4, 1) = stAnswer

				For Each nodeRootFolder In Me.cNavigator.Nodes
					For Each nodeRootNodes In nodeRootFolder.Nodes
						For Each nodeSubs In nodeRootNodes.Nodes

							If Mid(m_CDROM_STATUS(intIdx), 4, 1) = "N" Then
								'insert no media icon into navigator treeview
								If LCase(GetUNCExplorerPath(nodeSubs.FullPath)) = LCase(Mid(m_CDROM_STATUS(intIdx), 1, 3)) Then

									'file folder icon: replace folder system icon here
									stTemp = Mid(GetUNCExplorerPath(nodeSubs.FullPath), 1, 3)
									SHGetFileInfo(stTemp, 0, SFI, Marshal.SizeOf(SFI), uFlags)

									'change Drive Node icon to folder icon
									nodeSubs.ImageIndex = SFI.iIcon
									nodeSubs.SelectedImageIndex = SFI.iIcon

									For Each nodeRemove In nodeSubs.Nodes
										'strip everything beneath node removed
										nodeSubs.FirstNode.Remove()
									Next nodeRemove

									'release the icon resources
									DestroyIcon(SFI.hIcon.ToInt32())
								End If

								'insert no media icon into file list view
								If LCase(Mid(EXPLORER_PATH, 1, 3)) = LCase(Mid(m_CDROM_STATUS(intIdx), 1, 3)) Then
									Me.cFileList.Items.Clear()

									'file folder icon: replace folder system icon here
									stTemp = Mid(EXPLORER_PATH, 1, 3)
									SHGetFileInfo(stTemp, 0, SFI, Marshal.SizeOf(SFI), uFlags)
									lvlItem = Me.cFileList.Items.Add("Media Removed", SFI.iIcon)
									cInfo.Text = "Folders... " & "0" & "   Files... " & "0"

									'release the icon resources
									DestroyIcon(SFI.hIcon.ToInt32())
								End If

							ElseIf Mid(m_CDROM_STATUS(intIdx), 4, 1) = "R" Then

								'replace no media icon with CD-ROM media contents in navigator treeview
								If LCase(GetUNCExplorerPath(nodeSubs.FullPath)) = LCase(Mid(m_CDROM_STATUS(intIdx), 1, 3)) Then
									shItems = System.IO.Directory.GetDirectories(Mid(m_CDROM_STATUS(intIdx), 1, 3), "*.*")
									Dim shCounter As Short
									For shCounter = LBound(shItems) To UBound(shItems)
										lAttributes = GetFileAttributes(shItems(shCounter))
										'file folder icon: replace folder system icon here
										SHGetFileInfo(shItems(shCounter), 0, SFI, Marshal.SizeOf(SFI), uFlags)

										'change Drive Node icon to folder icon
										nodeSubs.Nodes.Add(CDInserted(shItems(shCounter)))

										'mark offline attribute nodes by changing ForeColor property
										If lAttributes <> FILE_ATTRIBUTE_DIRECTORY Then
											' Any attribute value other than FILE_ATTRIBUTE_DIRECTORY gets the
											' pale colour, so a folder with any further attribute
											' bit is marked too. The child index equals shCounter
											' only because the "N" branch stripped every child of
											' this node when the media went away.
											nodeSubs.Nodes(shCounter).ForeColor = Color.LightSteelBlue
										End If

										nodeSubs.Nodes(shCounter).ImageIndex = SFI.iIcon
										nodeSubs.Nodes(shCounter).SelectedImageIndex = SFI.iIcon

										nodeSubs.Collapse()

										'release the icon resources
										DestroyIcon(SFI.hIcon.ToInt32())
									Next shCounter
								End If

								If LCase(Mid(EXPLORER_PATH, 1, 3)) = LCase(Mid(m_CDROM_STATUS(intIdx), 1, 3)) Then
									' the shown subfolder went with the old media: the drive root is shown instead
									EXPLORER_PATH = Mid(EXPLORER_PATH, 1, 3)
									Me.cFileList.ListFiles(EXPLORER_PATH, m_FileFilter)
									cInfo.Text = "Folders... " & FOLDER_COUNT & "   Files... " & FILE_COUNT
									AddIcons(EXPLORER_PATH)
								End If
							End If
						Next nodeSubs
					Next nodeRootNodes
					Application.DoEvents()
				Next nodeRootFolder
				Me.cNavigator.EndUpdate()
				Me.cFileList.EndUpdate()
				Me.Cursor = Cursors.Default

			End If
			Application.DoEvents()
		Next intIdx

		' The watcher threads queue under the same lock, so no entry is lost to a reset here.
		SyncLock m_FSW_LOCK
			If Trim(m_F_FSW_CREATE(0)) > "" Then
				' Only the first queued path is tested. Its folder part, as StripUNCExtension returns
				' it, must equal EXPLORER_PATH, ignoring case.
				If LCase(EXPLORER_PATH) = LCase(StripUNCExtension(m_F_FSW_CREATE(0))) Then
					' Create and delete events share counter (0), and counter (1) holds the value seen
					' on the previous tick. The list is reloaded only on a tick that finds no new
					' events since the last one, which means a quiet Timer1 interval of 2000 ms.
					' Example: five creates arrive, so tick one copies 5 into (1) and waits; if
					' nothing more arrives, tick two sees 5 is not below 5 and reloads.
					If m_FILE_SYSTEM_COUNTER(1) < m_FILE_SYSTEM_COUNTER(0) Then
						m_FILE_SYSTEM_COUNTER(1) = m_FILE_SYSTEM_COUNTER(0)
					Else
						Me.Cursor = Cursors.WaitCursor
						Me.cFileList.ListFiles(EXPLORER_PATH, m_FileFilter)
						cInfo.Text = "Folders... " & FOLDER_COUNT & "   Files... " & FILE_COUNT
						ReDim m_F_FSW_CREATE(0)
						ReDim m_FILE_SYSTEM_COUNTER(1)
						AddIcons(EXPLORER_PATH)
						Me.Cursor = Cursors.Default
					End If
				Else
					' If the first queued file lies outside the shown folder, the whole queue and both
					' counters are discarded, even if later entries lie inside it.
					ReDim m_F_FSW_CREATE(0)
					ReDim m_FILE_SYSTEM_COUNTER(1)

				End If
			End If

			If Trim(m_F_FSW_DELETE(0)) > "" Then
				If LCase(EXPLORER_PATH) = LCase(StripUNCExtension(m_F_FSW_DELETE(0))) Then
					If m_FILE_SYSTEM_COUNTER(1) < m_FILE_SYSTEM_COUNTER(0) Then
						m_FILE_SYSTEM_COUNTER(1) = m_FILE_SYSTEM_COUNTER(0)
					Else
						Me.Cursor = Cursors.WaitCursor
						Me.cFileList.ListFiles(EXPLORER_PATH, m_FileFilter)
						cInfo.Text = "Folders... " & FOLDER_COUNT & "   Files... " & FILE_COUNT
						ReDim m_F_FSW_DELETE(0)
						ReDim m_FILE_SYSTEM_COUNTER(1)
						AddIcons(EXPLORER_PATH)
						Me.Cursor = Cursors.Default
					End If
				Else
					ReDim m_F_FSW_DELETE(0)
					ReDim m_FILE_SYSTEM_COUNTER(1)

				End If
			End If

			If Trim(m_F_FSW_RENAME(0)) > "" Then
				Dim lsPath(1) As String
				lsPath(0) = GetUNCRenameBefAftPaths(m_F_FSW_RENAME(0), "FIRST_PART")
				lsPath(1) = StripUNCExtension(lsPath(0))

				If LCase(EXPLORER_PATH) = LCase(StripUNCExtension(lsPath(0))) Then
					Me.Cursor = Cursors.WaitCursor
					Me.cFileList.ListFiles(EXPLORER_PATH, m_FileFilter)
				End If

				ReDim m_F_FSW_RENAME(0)
				Me.Cursor = Cursors.Default

			End If

			If Trim(m_D_FSW_CREATE(0)) > "" Then
				Me.Cursor = Cursors.WaitCursor
				With Me.cNavigator
					.BeginUpdate()

					For intIdx = LBound(m_D_FSW_CREATE) To UBound(m_D_FSW_CREATE) - 1
						For Each nodeSubs In .Nodes
							SearchTreeNodes("CREATE_FOLDER", nodeSubs, StripUNCExtension(m_D_FSW_CREATE(intIdx)), ftnGetUNCExtension(m_D_FSW_CREATE(intIdx)))
							'only the first root node is searched; SearchTreeNodes walks beneath it
							Exit For
						Next nodeSubs
					Next intIdx

					.EndUpdate()
				End With

				'initialize ListView
				If LCase(EXPLORER_PATH) = LCase(Mid(m_D_FSW_CREATE(0), 1, Len(EXPLORER_PATH))) Then
					Me.cFileList.ListFiles(EXPLORER_PATH, m_FileFilter)
					cInfo.Text = "Folders... " & FOLDER_COUNT & "   Files... " & FILE_COUNT
					AddIcons(EXPLORER_PATH)
				End If

				ReDim m_D_FSW_CREATE(0)
				Me.Cursor = Cursors.Default

			End If

			If Trim(m_D_FSW_RENAME(0)) > "" Then

				Me.Cursor = Cursors.WaitCursor
				With Me.cNavigator
					.BeginUpdate()
					For intIdx = LBound(m_D_FSW_RENAME) To UBound(m_D_FSW_RENAME) - 1
						For Each nodeSubs In .Nodes
							SearchTreeNodes("RENAME_FOLDER", nodeSubs, GetUNCRenameBefAftPaths(m_D_FSW_RENAME(intIdx), "FIRST_PART"), ftnGetUNCExtension(m_D_FSW_RENAME(intIdx)))
							'only the first root node is searched; SearchTreeNodes walks beneath it
							Exit For
						Next nodeSubs
					Next intIdx
					.EndUpdate()
				End With

				'initialize ListView
				If LCase(EXPLORER_PATH) = LCase(Mid(GetUNCRenameBefAftPaths(m_D_FSW_RENAME(0), "FIRST_PART"), 1, Len(EXPLORER_PATH))) Then
					Me.cFileList.ListFiles(EXPLORER_PATH, m_FileFilter)
					cInfo.Text = "Folders... " & FOLDER_COUNT & "   Files... " & FILE_COUNT
					AddIcons(EXPLORER_PATH)
				End If

				ReDim m_D_FSW_RENAME(0)
				Me.Cursor = Cursors.Default

			End If

			If Trim(m_D_FSW_DELETE(0)) > "" Then

				Me.Cursor = Cursors.WaitCursor
				With Me.cNavigator
					.BeginUpdate()
					For intIdx = LBound(m_D_FSW_DELETE) To UBound(m_D_FSW_DELETE) - 1
						' Deleted folders are searched under every root node, unlike creates and
						' renames.
						For Each nodeSubs In .Nodes
							SearchTreeNodes("DELETE_FOLDER", nodeSubs, m_D_FSW_DELETE(intIdx), Nothing)
						Next nodeSubs
					Next intIdx
					.EndUpdate()
				End With

				'initialize ListView
				If LCase(EXPLORER_PATH) = LCase(Mid(m_D_FSW_DELETE(0), 1, Len(EXPLORER_PATH))) Then
					Me.cFileList.ListFiles(EXPLORER_PATH, m_FileFilter)
					cInfo.Text = "Folders... " & FOLDER_COUNT & "   Files... " & FILE_COUNT
					AddIcons(EXPLORER_PATH)
				End If

				ReDim m_D_FSW_DELETE(0)
				Me.Cursor = Cursors.Default

			End If
		End SyncLock
	End Sub

	''' <summary>
	''' The getter opens the connection dialog for the given window handle and updates the tree. It
	''' always returns "", and the setter does nothing.
	''' </summary>
	Default Public Property p_CONNECT_NETWORK_OBJECTS(ByVal hwnd As Integer) As String
		Get
			' A result of 0 from the dialog means success; any other result leaves the tree
			' unchanged.
			Dim intMaps As Integer = WNetConnectionDialog(hwnd, RESOURCETYPE_DISK)

			If intMaps = NO_ERROR Then
				Dim lType As Integer
				Dim udtSFI As New SHFILEINFO
				Dim lFlags As SHGFI = SHGFI.SYSICONINDEX
				Dim intTemp, intIdx As Short
				Dim intDrives As String = GetLogicalDrives()

				Dim nodeRootFolder, nodeRootNodes, nodeSubs As TreeNode
				For Each nodeRootFolder In Me.cNavigator.Nodes

					For Each nodeRootNodes In nodeRootFolder.Nodes
						If nodeRootNodes.Text = "My Network Drives" Then

							' Each drive takes three characters of the string. The For step plus
							' the +2 at the loop end move intIdx by 3; two characters name the
							' drive and three give its root. Example: entries start at 1, 4 and 7.
							For intIdx = 1 To Len(intDrives) - 1
								lType = GetDriveType(Mid(intDrives, intIdx, 2))
								If lType = DRIVE_REMOTE Then
									'determine if disk allready connected and stop if it is because the
									'user attempted to disconnect before closing the Connection UI.
									intTemp = InStr(NETWORK_OBJECTS, Mid(intDrives, intIdx, 1))

									' NETWORK_OBJECTS keeps one letter per remote drive already in
									' the tree, and a letter found there is skipped. Only the
									' first new remote drive is added per call.
									If intTemp <= 0 Then
										SHGetFileInfo(Mid(intDrives, intIdx, 3), 0, udtSFI, Marshal.SizeOf(udtSFI), lFlags)
										nodeSubs = nodeRootNodes.Nodes.Add("Remote Disk (" & Mid(intDrives, intIdx, 2) & ")")
										nodeSubs.ImageIndex = udtSFI.iIcon                               'closed icons
										nodeSubs.SelectedImageIndex = udtSFI.iIcon                       'open icons
										Me.cNavigator.AddRootFolders(nodeSubs, Mid(intDrives, intIdx, 3))   'expander folders
										NETWORK_OBJECTS = NETWORK_OBJECTS & Mid(intDrives, intIdx, 1)    'disconnect Network Object

										DirSystemWatcher(Mid(intDrives, intIdx, 2) & "\")
										FileSystemWatcher(Mid(intDrives, intIdx, 2) & "\")

										Return ""
									End If
								End If
								intIdx = intIdx + 2
							Next intIdx
						End If
					Next nodeRootNodes
				Next nodeRootFolder
			End If
			Return ""
		End Get
		Set(ByVal Value As String)

		End Set
	End Property

	Public Property p_DISCONNECT_NETWORK_OBJECTS(ByVal hwnd As Integer) As String
		Get
			Dim lReturn As Integer
			Dim lSavedNetObjects As String
			Dim lRemainingDrives As String
			Dim intActiveDrives As String = GetLogicalDrives()

			lReturn = WNetDisconnectDialog(hwnd, RESOURCETYPE_DISK)
			lRemainingDrives = GetLogicalDrives()
			lSavedNetObjects = NETWORK_OBJECTS

			' This acts only when the dialog succeeded and the drive string got shorter, meaning a
			' drive really went away.
			If lReturn = NO_ERROR And Len(lRemainingDrives) < Len(intActiveDrives) Then
				Dim blnFound As Boolean
				Dim lType As Integer
				Dim lvlItem As ListViewItem
				Dim intIdx As Short
				Dim nodeRootFolder, nodeSubs As TreeNode

				' When a single letter is recorded, that letter is taken as the one disconnected.
				If Len(NETWORK_OBJECTS) = 1 Then
					'Disconnect Objects has been defined

                    For Each nodeRootFolder In Me.cNavigator.Nodes
                        For Each nodeSubs In nodeRootFolder.Nodes

                            'disconnect network objects from the Explorer's ListView current path
                            blnFound = SearchTreeNodes("DELETE_FOLDER", nodeSubs, NETWORK_OBJECTS & ":", Nothing)

                            'compare current listview path to disconnected object path listview
                            If LCase(EXPLORER_PATH) = LCase(NETWORK_OBJECTS) & ":\" Then
                                Me.cFileList.Items.Clear()
                                lvlItem = Me.cFileList.Items.Add("Network Object Disconnected")
                                lvlItem.BackColor = Color.LightGray
                                cInfo.Text = "Folders... " & "0" & "   Files... " & "0"
                            End If

                            If blnFound = True Then
                                NETWORK_OBJECTS = ""
                                Return ""
                            End If
                        Next nodeSubs
                    Next nodeRootFolder

                    NETWORK_OBJECTS = ""

                    Return ""
                End If

				intActiveDrives = GetLogicalDrives()

				For intIdx = 1 To Len(intActiveDrives) - 1
					lType = GetDriveType(Mid(intActiveDrives, intIdx, 2))
					' check to see if there was a Disconnect Local Device =? True
					If lType = DRIVE_REMOTE Then

						' Removing every remote letter still present, ignoring case, from the
						' saved copy leaves the disconnected one. Example: saved "XYZ" with X and
						' Z still mapped leaves "Y". Only a single leftover letter is handled, and
						' only one drive per call.
						lSavedNetObjects = Replace(lSavedNetObjects, Mid(intActiveDrives, intIdx, 1), "", 1, -1, CompareMethod.Text)
						If Len(lSavedNetObjects) = 1 Then
                            For Each nodeRootFolder In Me.cNavigator.Nodes
                                For Each nodeSubs In nodeRootFolder.Nodes

                                    blnFound = SearchTreeNodes("DELETE_FOLDER", nodeSubs, lSavedNetObjects & ":", Nothing)
                                    If blnFound = True Then
                                        NETWORK_OBJECTS = Replace(NETWORK_OBJECTS, lSavedNetObjects, "", 1, -1, CompareMethod.Text)

                                        'compare current listview path to disconnected object path listview
                                        If LCase(EXPLORER_PATH) = LCase(lSavedNetObjects) & ":\" Then
                                            Me.cFileList.Items.Clear()
                                            lvlItem = Me.cFileList.Items.Add("Network Object Disconnected")
                                            lvlItem.BackColor = Color.LightGray
                                            cInfo.Text = "Folders... " & "0" & "   Files... " & "0"
                                        End If

                                        Return ""    'execute command once for each application call even if there
                                        'is more than one disconnected item
                                    End If
                                Next nodeSubs
                            Next nodeRootFolder
                        End If
					End If
					intIdx = intIdx + 2
				Next intIdx
				'check for no change in disconnected items exit without causing an error
				NETWORK_OBJECTS = Replace(NETWORK_OBJECTS, lSavedNetObjects, "", 1, -1, CompareMethod.Text)
			End If

			Return ""
		End Get
		Set(ByVal Value As String)

		End Set
	End Property

	Public Property p_SET_FILELIST_ICONS(ByVal stCommand As String) As String
		Get
			Dim SFI As New SHFILEINFO
			Dim uFlags As SHGFI = SHGFI.SYSICONINDEX
			Dim intUBound As Integer = 1
			Dim intInx As Short
			Dim lpDrive(intUBound) As IntPtr
			' Only "LARGE_ICONS" and "SMALL_ICONS" change the image list; any other command just
			' relists EXPLORER_PATH. The getter always returns "".
			Select Case stCommand

				Case "LARGE_ICONS"
					'calculate root folder icon indexes
					For intInx = 0 To intUBound
						lpDrive(intInx) = SHGetFileInfo(vbNullString, 0, SFI, Marshal.SizeOf(SFI), uFlags Or SHGFI.LARGEICON)

						'assign root folder large icon index [intIdx]
						SendMessage(cFileList.Handle, LVM_SETIMAGELIST, intInx, lpDrive(intInx).ToInt32)
					Next intInx

				Case "SMALL_ICONS"
					'calculate root folder icon indexes
					For intInx = 0 To intUBound
						lpDrive(intInx) = SHGetFileInfo(vbNullString, 0, SFI, Marshal.SizeOf(SFI), uFlags Or SHGFI.SMALLICON)

						'assign root folder small icon index [intIdx]
						SendMessage(cFileList.Handle, LVM_SETIMAGELIST, intInx, lpDrive(intInx).ToInt32)
					Next intInx

			End Select

			With Me.cFileList
				.ListFiles(EXPLORER_PATH, Nothing)
				AddIcons(EXPLORER_PATH)
			End With

			Return ""
		End Get
		Set(ByVal Value As String)

		End Set
	End Property

	Public Property p_SET_TREEVIEW_ICONS(ByVal stCommand As String) As String
		Get
			Dim SFI As New SHFILEINFO
			Dim uFlags As SHGFI = SHGFI.SYSICONINDEX
			Dim intUBound As Integer = 1
			Dim intInx As Short
			Dim lpDrive(intUBound) As IntPtr
			Select Case stCommand

				Case "LARGE_ICONS"
					'calculate root folder icon indexes
					For intInx = 0 To intUBound
						lpDrive(intInx) = SHGetFileInfo(vbNullString, 0, SFI, Marshal.SizeOf(SFI), uFlags Or SHGFI.LARGEICON)

						'assign root folder large icon index [intIdx]
						SendMessage(cNavigator.Handle, TVM_SETIMAGELIST, intInx, lpDrive(intInx).ToInt32)
					Next intInx

				Case "SMALL_ICONS"
					'calculate root folder icon indexes
					For intInx = 0 To intUBound
						lpDrive(intInx) = SHGetFileInfo(vbNullString, 0, SFI, Marshal.SizeOf(SFI), uFlags Or SHGFI.SMALLICON)

						'assign root folder small icon index [intIdx]
						SendMessage(cNavigator.Handle, TVM_SETIMAGELIST, intInx, lpDrive(intInx).ToInt32)
					Next intInx

			End Select

			Return ""
		End Get
		Set(ByVal Value As String)

		End Set
	End Property

	Public Property p_UNC_PATH() As String
		Get
			Return EXPLORER_PATH
		End Get
		Set(ByVal Value As String)

            If Not Value Is Nothing Then
                If Value.Length < 1 Then
                    Exit Property
                End If

                If (System.IO.Directory.Exists(Value)) Then
                    m_ICON_OPERATION = False
                    Timer1.Enabled = False
                    Me.Cursor = Cursors.WaitCursor
                    ' Expansion starts at the Desktop root node. Null, empty or missing paths are
                    ' ignored, and Timer1 and the icon pass stay off while the tree expands.
                    ExpandDirectory(Value, Me.cNavigator.Nodes(0))
                    Me.Cursor = Cursors.Default
                    Timer1.Enabled = True
                    m_ICON_OPERATION = True
                End If

            End If

		End Set
	End Property

	Private Sub cFileList_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles cFileList.MouseMove

	End Sub

End Class
