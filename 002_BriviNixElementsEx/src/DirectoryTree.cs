/*
 * A Windows Forms control that shows the machine's logical drives and their folders in a tree,
 * loads folders lazily two levels at a time, and reports the chosen folder to listeners and to an
 * optional FileListView. Tree events set the selectedNode field, rebuild that node's children
 * through Populate, switch the drive's FileSystemWatcher on or off, and then raise
 * DirectorySelected. Watcher callbacks arrive off the UI thread, find the matching node by walking
 * path segments from its drive node, mark it for rebuild, and marshal tree changes through Invoke.
 * Each tree node carries its DirectoryInfo and a RefreshRequired flag that forces the next
 * Populate to read that folder again.
 */
namespace BriviNix.ElementsEx
{
	using System;
	using System.IO;
	using System.Drawing;
	using System.Windows.Forms;
    using System.Collections.Specialized;
    using System.ComponentModel;

	using BriviNix.ElementsEx.Bitmaps;
    
    [Serializable]
    [ToolboxItem(true)]
    [ToolboxBitmap(typeof(Utilities), "DirectoryTree.bmp")]
    public class DirectoryTree : ExBaseControl
    {
        /// <summary>
        /// Carries the exception that a file system call threw, so DirectoryError listeners can
        /// react to it without the control failing.
        /// </summary>
        public class DirectoryErrorEventArgs : EventArgs
        {
            private Exception _exception;

            public DirectoryErrorEventArgs(Exception e)
            {
                _exception = e;
            }

            public Exception Exception { get { return _exception; } }
        }

        public delegate void DirectoryErrorEventHandler(object sender, DirectoryErrorEventArgs e);
        /// <summary>
        /// Backing delegates for the two public events; the custom accessors below add to and
        /// remove from these fields.
        /// </summary>
        private DirectoryErrorEventHandler directoryError;
        public delegate void DirectorySelectedEventHandler(object sender, EventArgs e);
        private DirectorySelectedEventHandler directorySelected;

        private const int cDefWidth = 100;
        private const int cDefHeight = 100;

        /// <summary>
        /// Positions in imageList; they hold only because the constructor and RefreshImages add the
        /// images in this same order.
        /// </summary>
        private const int cDriveImageIndex = 0;
        private const int cClosedImageIndex = 1;
        private const int cOpenImageIndex = 2;
        private const string cDefDriveImage = "Drive.bmp";
        private const string cDefClosedImage = "ClosedFolder.bmp";
        private const string cDefOpenImage = "OpenFolder.bmp";

        private bool _showHidden;
        private bool _showSystem;
        /// <summary>
        /// Pixels of this color in the bitmaps are drawn transparent; changing it means re-adding
        /// every image, see RefreshImages.
        /// </summary>
        private Color _transparentColor = Color.Red;

        private FileListView _fileListView;
            
        private TreeView treeView;
        private ImageList imageList;

        /// <summary>
        /// Set for each drive in turn by PopulateRoot, so after that loop it refers to the last
        /// drive added.
        /// </summary>
        private DirectoryTreeNode rootNode;
        /// <summary>
        /// The node the control treats as current; it is set by the tree's after-collapse,
        /// after-select and after-expand handlers and by Populate(string). Most public members
        /// return an empty or false result while it is null.
        /// </summary>
        private DirectoryTreeNode selectedNode;
        /// <summary>
        /// Cached delegate to the parameterless Populate, passed to Invoke so watcher threads can
        /// rebuild the selected node on the UI thread.
        /// </summary>
        private MethodInvoker populateInvoker;
        /// <summary>
        /// Maps a drive node's Text, such as a drive root path, to the FileSystemWatcher for that
        /// drive.
        /// </summary>
        private HybridDictionary watchers = new HybridDictionary();

        public DirectoryTree()
        {
            // Setting the size here raises OnSizeChanged before treeView exists, which is why that
            // override checks for null.
            this.Width = cDefWidth;
            this.Height = cDefHeight;

            populateInvoker = new MethodInvoker(this.Populate);

            imageList = new ImageList();
            // Adding in drive, closed, open order gives indices 0, 1 and 2, matching the constants
            // above.
            imageList.Images.Add(Utilities.LoadBitmap(cDefDriveImage), _transparentColor);
            imageList.Images.Add(Utilities.LoadBitmap(cDefClosedImage), _transparentColor);
            imageList.Images.Add(Utilities.LoadBitmap(cDefOpenImage), _transparentColor);

            treeView = new TreeView();			
            treeView.Parent = this;
            // The inner tree takes the control's whole size; OnSizeChanged keeps them equal
            // afterwards.
            treeView.Size = Size;
            treeView.HideSelection = false;
            treeView.ImageList = imageList;
            // Folder nodes use these default indices; drive nodes override both with the drive
            // image in PopulateRoot.
            treeView.ImageIndex = cClosedImageIndex;
            treeView.SelectedImageIndex = cOpenImageIndex;
            treeView.ShowLines = false;

            treeView.AfterCollapse += new TreeViewEventHandler(this.treeView_AfterCollapse);
            treeView.AfterSelect += new TreeViewEventHandler(this.treeView_AfterSelect);
            treeView.AfterExpand += new TreeViewEventHandler(this.treeView_AfterExpand);
            // Key events are forwarded to this control's own handlers, so code handling keys on
            // the DirectoryTree sees keys pressed inside the tree.
            treeView.KeyDown += new KeyEventHandler(this.treeView_KeyDown);
            treeView.KeyPress += new KeyPressEventHandler(this.treeView_KeyPress);
            treeView.KeyUp += new KeyEventHandler(this.treeView_KeyUp);

            // Batches the drive and folder nodes added by PopulateRoot into one repaint.
            treeView.BeginUpdate();
            try
            {
                PopulateRoot();
            }
            finally
            {
                treeView.EndUpdate();
            }
        }

        [Category("Focus"), 
        Description("Occurs after the user selects a directory."),
        Browsable(true)]
        public event DirectorySelectedEventHandler DirectorySelected
        {
            // Synchronized accessors lock on the control instance, so adding and removing handlers
            // from several threads does not lose one.
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            add
            {
                directorySelected += value;
            }
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            remove
            {
                directorySelected -= value;
            }
        }

        [Description("Occurs when an exception is caught by the DirectoryTree."), Browsable(true), Category("Behavior")]
        public event DirectoryErrorEventHandler DirectoryError
        {
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            add
            {
                directoryError += value;
            }
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            remove
            {
                directoryError -= value;
            }
        }

        /// <summary>
        /// Gets and sets the transparent color associated with the directory tree images.
        /// </summary>
        [Category("Appearance"),
        Browsable(true),
        DefaultValue(typeof(Color), "Red"),
        Description("The transparent color of the directory tree images")]
        public Color TransparentColor
        {
            get
            {
                return _transparentColor;
            }
            set
            {
                _transparentColor = value;
                // RefreshImages re-adds the bitmaps with the new color; Populate then rebuilds the
                // selected node only if it is flagged or has no children.
                RefreshImages();
                Populate();
            }
        }

        /// <summary>
        /// Gets or sets the image that represents a logical drive in
        /// the DirectoryTree.
        /// </summary>
        [Category("Appearance"),
        Browsable(true),
        DefaultValue(null),
        Description("The image that represents a logical drive")]        
        public Image DriveImage
        {
            get
            {
                return imageList.Images[cDriveImageIndex];
            }
            set
            {
                // Replaces the bitmap at the fixed drive index, so every drive node picks it up
                // without changing its ImageIndex.
                imageList.Images[cDriveImageIndex] = value;
                Populate();
            }
        }

        /// <summary>
        /// Gets or sets the image that represents a closed directory.
        /// </summary>
        [Category("Appearance"),
        Browsable(true),
        DefaultValue(null),
        Description("The image that represents a non-selected directory")]
        public Image ClosedImage
        {
            get
            {
                return imageList.Images[cClosedImageIndex];
            }
            set
            {
                imageList.Images[cClosedImageIndex] = value;
                Populate();
            }
        }

        /// <summary>
        /// Gets or sets the image that represents an opened (
        /// selected) directory
        /// </summary>
        [Category("Appearance"),
        Browsable(true),
        DefaultValue(null),
        Description("The image that represents the selected directory")]
        public Image OpenImage
        {
            get
            {
                return imageList.Images[cOpenImageIndex];
            }
            set
            {
                imageList.Images[cOpenImageIndex] = value;
                Populate();
            }
        }

        /// <summary>
        /// Gets or sets a value indicating whether or not hidden directories 
        /// are shown in the DirectoryTree.
        /// </summary>
        [Category("Appearance"),
        Browsable(true),
        DefaultValue(false),
        Description("Indicates whether or not hidden directories are displayed")]
        public bool ShowHidden
        {
            get
            {
                return _showHidden;
            }
            set
            {
                _showHidden = value;
                // Populate rebuilds just the selected node, and only when it is flagged or
                // childless; folders loaded elsewhere keep their children until they are rebuilt.
                Populate();
            }
        }

        /// <summary>
        /// Gets or sets a value indicating whether or not system directories 
        /// are shown in the DirectoryTree.
        /// </summary>
        [Category("Appearance"),
        Browsable(true),
        DefaultValue(false),
        Description("Indicates whether or not system directories are displayed")]
        public bool ShowSystem
        {
            get
            {
                return _showSystem;
            }
            set
            {
                _showSystem = value;
                Populate();
            }
        }

        [Category("Data"),
        Browsable(true),
        Description("A FileListView control to be associated with the directory tree")]
        public FileListView FileListView
        {
            get { return _fileListView; }
            set
            {
                // Assigning the same view again does nothing, so its contents are not reloaded.
                if (value != _fileListView)
                {
                    // When the view is detached, the old view is handed a null node before the
                    // reference is dropped.
                    if (value == null)
                        _fileListView.Populate(this, null);
                    _fileListView=value;
                    // A newly attached view is filled straight away with the current folder, if
                    // one is selected.
                    if (selectedNode!=null && _fileListView!=null)                    
                        _fileListView.Populate(this, selectedNode);
                }
            }
        }

        [Browsable(false)]
        public string DirectoryName
        {
            get
            {
                // Refresh re-reads the folder from disk so the name reflects its current state
                // rather than the state cached when the node was built.
                if (selectedNode != null)
                {
                    selectedNode.DirInfo.Refresh();
                    return selectedNode.DirInfo.Name;
                }
                return "";
            }
        }

        [Browsable(false)]
        public DirectoryInfo SelectedDirectory
        {
            get { return selectedNode.DirInfo; }
        }

        [Browsable(false)]
        public string FullPathName
        {
            get
            {
                if (selectedNode != null)
                {
                    selectedNode.DirInfo.Refresh();
                    return selectedNode.DirInfo.FullName;
                }
                return "";
            }
        }

        [Browsable(false)]
        public bool IsReadOnly
        {
            get
            {
                if (selectedNode != null)
                {
                    selectedNode.DirInfo.Refresh();
                    // Masks the one attribute bit; for example Attributes of ReadOnly | Directory
                    // still gives true.
                    return (selectedNode.DirInfo.Attributes & FileAttributes.ReadOnly) == FileAttributes.ReadOnly;
                }
                return false;               
            }
        }

        [Browsable(false)]
        public bool IsHidden
        {
            get
            {
                if (selectedNode != null)
                {
                    selectedNode.DirInfo.Refresh();
                    return (selectedNode.DirInfo.Attributes & FileAttributes.Hidden) == FileAttributes.Hidden;
                }
                return false;
            }
        }

        [Browsable(false)]
        public bool IsCompressed
        {
            get
            {
                if (selectedNode != null)
                {
                    selectedNode.DirInfo.Refresh();
                    return (selectedNode.DirInfo.Attributes & FileAttributes.Compressed) == FileAttributes.Compressed;
                }
                return false;
            }
        }

        [Browsable(false)]
        public bool IsEncrypted
        {
            get
            {
                if (selectedNode != null)
                {
                    selectedNode.DirInfo.Refresh();
                    return (selectedNode.DirInfo.Attributes & FileAttributes.Encrypted) == FileAttributes.Encrypted;
                }
                return false;
            }
        }

        [Browsable(false)]
        public bool IsOffline
        {
            get
            {
                if (selectedNode != null)
                {
                    selectedNode.DirInfo.Refresh();
                    return (selectedNode.DirInfo.Attributes & FileAttributes.Offline) == FileAttributes.Offline;
                }
                return false;
            }
        }

        [Browsable(false)]
        public DateTime LastWriteTime
        {
            get
            {
                // With no selection this returns the zero-tick DateTime; unlike the properties
                // above it does not call Refresh first.
                if (selectedNode == null)
                    return new DateTime(0);
                return selectedNode.DirInfo.LastWriteTime;
            }
        }

        public void RefreshDirectories()
        {
            if (selectedNode != null)
            {
                // Flagging the node makes Populate clear and re-read it even though it already has
                // children.
                selectedNode.RefreshRequired = true;
                this.Populate();
            }
        }

        public bool Rename(string newFullName)
        {
            if (selectedNode == null)
                return false;
            try
            {
                selectedNode.DirInfo.Refresh();
                // Moves the selected folder to the new full path; the tree node's Text and DirInfo
                // are not updated here. Any failure is reported through DirectoryError and turns
                // into false instead of an exception.
                selectedNode.DirInfo.MoveTo(newFullName);
                return true;
            }
            catch (Exception e)
            {
                if (directoryError != null)
                    directoryError(this, new DirectoryErrorEventArgs(e));
                return false;
            }
        }
        
        public bool Delete(bool recursive)
        {
            if (selectedNode == null)
                return false;
            try
            {
                selectedNode.DirInfo.Refresh();
                // A folder that has already gone yields false without raising DirectoryError; only
                // exceptions from Refresh or Delete are reported.
                if (selectedNode.DirInfo.Exists)
                {
                    selectedNode.DirInfo.Delete(recursive);
                    return true;
                }
                return false;
            }
            catch (Exception e)
            {
                if (directoryError != null)
                    directoryError(this, new DirectoryErrorEventArgs(e));
                return false;
            }
        }

        protected virtual void OnDirectorySelected(EventArgs e)
        {
            // Listeners are notified first, then the linked FileListView is refilled with the same
            // selected node.
            if (directorySelected != null)            
                directorySelected(this, e);            
            if (_fileListView != null)
                _fileListView.Populate(this, selectedNode);
        }

        protected override void OnSizeChanged(EventArgs e)
        {
            // Null during construction, because setting Width in the constructor raises this
            // before the tree is created.
            if (treeView != null)
                treeView.Size = this.Size;
            base.OnSizeChanged (e);
        }

        protected override void OnGotFocus(EventArgs e)
        {
            base.OnGotFocus(e);
            // The control itself has nothing to focus, so focus is handed to the inner tree, where
            // the key events come from.
            treeView.Focus();
        }

        #region Event/Other handler methods

        /// <summary>
        /// Adds one node per subfolder, skipping folders the ShowHidden and ShowSystem settings
        /// exclude. The Hidden test comes first, so a folder that is both hidden and system is
        /// shown only when ShowHidden is true. With recurseOneLevel, each new child is filled with
        /// its own subfolders, without going deeper, so it shows an expand button, and it is
        /// flagged so it is read again when it is selected.
        /// </summary>
        private void AddDirs(DirectoryTreeNode parentNode, DirectoryInfo[] subDirs, bool recurseOneLevel)
        {
            DirectoryTreeNode dtNode;

            foreach (DirectoryInfo subDir in subDirs)
            {
                if ((subDir.Attributes & FileAttributes.Hidden) == FileAttributes.Hidden)
                {
                    if (_showHidden)
                    {
                        dtNode = new DirectoryTreeNode(subDir);
                        parentNode.Nodes.Add(dtNode);
                        if (recurseOneLevel)
                        {
                            // Recursion is passed false, so a call for C:\Users loads Users'
                            // children and their children, but stops there.
                            this.Populate(dtNode, false);
                            // Set after filling, because Populate(node, false) clears the flag it
                            // finds; the child's first real selection therefore re-reads it from
                            // disk.
                            dtNode.RefreshRequired = true;
                        }
                    }
                }
                else if ((subDir.Attributes & FileAttributes.System) == FileAttributes.System)
                {
                    if (_showSystem)
                    {
                        dtNode  = new DirectoryTreeNode(subDir);
                        parentNode.Nodes.Add(dtNode);
                        if (recurseOneLevel)
                        {
                            this.Populate(dtNode, false);
                            dtNode.RefreshRequired = true;
                        }
                    }
                }
                else
                {
                    DirectoryTreeNode tn = new DirectoryTreeNode(subDir);
                    parentNode.Nodes.Add(tn);
                    if (recurseOneLevel)
                    {
                        this.Populate(tn, false);
                        tn.RefreshRequired = true;
                    }
                }
            }
        }

        /// <summary>
        /// Maps a full path to a node already loaded in the tree by matching the drive, then each
        /// path segment in turn. With findParentOf it stops one segment short and returns the
        /// parent's node. It returns null when the drive or any segment has no loaded node.
        /// </summary>
        private DirectoryTreeNode FindNode(string fullPath, bool findParentOf)
        {
            // Gives the drive part, for example C:\ for C:\Users\Bob\New, which must equal a drive
            // node's Text.
            string root = Directory.GetDirectoryRoot(fullPath);
            DirectoryTreeNode rootNode = null;
            DirectoryTreeNode refNode = null;
            
            foreach (DirectoryTreeNode dtn in this.treeView.Nodes)
            {
                if (StringUtilities.Compare(dtn.Text, root))
                {
                    rootNode = dtn;
                    break;
                }
            }
            
            if (rootNode != null)
            {
                // For C:\Users\Bob\New this gives Users\Bob\New, split into Users, Bob and New.
                string subpath = fullPath.Substring(root.Length);
                string[] subNames = subpath.Split(Path.DirectorySeparatorChar);
                bool searching;

                if (subNames.Length > 0)
                {
                    int idx = 0;
                    DirectoryTreeNode actingNode = rootNode;
                    // With findParentOf, len is 2 in that example, so the walk ends at the Bob
                    // node; otherwise it goes on to New.
                    int len = findParentOf ? subNames.Length - 1 : subNames.Length;

                    while (actingNode != null && idx < len)
                    {
                        searching = false;

                        foreach (DirectoryTreeNode dtn in actingNode.Nodes)
                        {
                            if (StringUtilities.Compare(dtn.Text, subNames[idx]))
                            {
                                searching = true;
                                actingNode = dtn;
                                break;
                            }
                        }
                        // A segment with no matching child ends the walk with null, so folders
                        // whose parents were never expanded are not found.
                        if (!searching)
                            actingNode = null;
                        else
                            idx++;
                    }
                    refNode = actingNode;
                } 
            }
            return refNode;
        }
        
        /// <summary>
        /// Rebuilds the top level with one node per logical drive. Drives whose root cannot be
        /// reached still get a node but no children and no watcher.
        /// </summary>
        private void PopulateRoot()
        {
            treeView.Nodes.Clear();

            string[] drives = Directory.GetLogicalDrives();

            DirectoryTreeNode firstValidRoot = null;

            if (drives == null)
                return;
				
            for (int i=0;i<drives.Length;i++)
            {
                DirectoryInfo driveInfo = new DirectoryInfo(drives[i]);
                rootNode = new DirectoryTreeNode(driveInfo);
                rootNode.ImageIndex = cDriveImageIndex;
                rootNode.SelectedImageIndex = cDriveImageIndex;
                treeView.Nodes.Add(rootNode);

                //	See if we have a drive with a valid directory.  Workaround for floppy
                //	and CD-ROM problem in the currently released .NET framework

                if (driveInfo.Exists)
                {
                    if (firstValidRoot == null)
                        firstValidRoot = rootNode;

                    // Loads two levels under the drive at start-up so the drive and its top
                    // folders can show expand buttons.
                    DirectoryInfo[] subDirs = driveInfo.GetDirectories();
                    //	Recursive one level down.
                    AddDirs(rootNode, subDirs, true);
                    
                    FileSystemWatcher watcher = new FileSystemWatcher();
                    watcher.Created += new FileSystemEventHandler(this.watcher_FileSystemEvent);
                    watcher.Deleted += new FileSystemEventHandler(this.watcher_FileSystemEvent);
                    watcher.Renamed += new RenamedEventHandler(this.watcher_RenamedEvent);
                    // Watchers start off; UpdateWatcher turns a drive's watcher on once a node
                    // under it is selected or expanded.
                    watcher.EnableRaisingEvents = false;
                    watcher.IncludeSubdirectories = true;
                    watcher.Path = rootNode.Text;
                    // Keyed by the drive node's Text, which UpdateWatcher later uses to look the
                    // watcher up from any node under that drive.
                    watchers.Add(rootNode.Text, watcher);
                }
            }

            // Selecting the first reachable drive raises AfterSelect, which sets selectedNode,
            // populates it and enables its watcher. If none is reachable the selection is null.
            treeView.SelectedNode = firstValidRoot;
        }

        /// <summary>
        /// Rebuilds the selected node's children from disk when it is flagged or has none, two
        /// levels deep. A folder with no subfolders has no children, so it is re-read on every
        /// call. Read errors such as denied access go to DirectoryError and leave the node with the
        /// children added before the failure.
        /// </summary>
        private void Populate()
        {
            if (selectedNode ==  null)
                return;

            if (selectedNode.RefreshRequired || selectedNode.Nodes.Count == 0)
            {
                selectedNode.Nodes.Clear();
                selectedNode.DirInfo.Refresh();
                try
                {
                    DirectoryInfo[] subDirs = selectedNode.DirInfo.GetDirectories();
                    AddDirs(selectedNode, subDirs, true);
                }
                catch (Exception e)
                {
                    if (directoryError != null)
                        directoryError(this, new DirectoryErrorEventArgs(e));
                }

                // The flag is cleared even when reading failed, so a later call re-reads only if
                // the node still has no children.
                if (selectedNode.RefreshRequired)
                    selectedNode.RefreshRequired = false;
            }
        }

        /// <summary>
        /// Moves the selection down to the child of the selected node whose Text equals dirName
        /// exactly; if no child matches, nothing changes.
        /// </summary>
        internal void Populate(string dirName)
        {
            if (selectedNode ==  null)
                return;
            
            foreach (DirectoryTreeNode dtn in selectedNode.Nodes)
            {
                if (dtn.Text == dirName)
                {
                    selectedNode.Expand();
                    treeView.BeginUpdate();
                    try
                    {
                        // selectedNode is set before SelectedNode, so the AfterSelect raised by
                        // that assignment and the Populate call below both work on the child.
                        selectedNode = dtn;
                        treeView.SelectedNode = dtn;
                        Populate();
                        dtn.Expand();
                    }
                    finally
                    {
                        treeView.EndUpdate();
                    }
                    // Raised after EndUpdate so listeners see the tree in its new state.
                    OnDirectorySelected(EventArgs.Empty);
                    break;
                }
            }
        }

        /// <summary>
        /// Same rebuild as Populate() but for any node, with the caller choosing whether the new
        /// children are filled one level further.
        /// </summary>
        private void Populate(DirectoryTreeNode node, bool recurseOneLevel)
        {
            if (node == null)
                return;

            if ((node.RefreshRequired) || (node.Nodes.Count==0))
            {
                node.Nodes.Clear();
                node.DirInfo.Refresh();
                try
                {
                    DirectoryInfo[] subDirs = node.DirInfo.GetDirectories();
                    AddDirs(node, subDirs, recurseOneLevel);
                }
                catch (Exception e)
                {
                    if (directoryError != null)
                        directoryError(this, new DirectoryErrorEventArgs(e));
                }

                if (node.RefreshRequired)
                    node.RefreshRequired = false;
            }
        }

        /// <summary>
        /// Walks up to the drive node and switches that drive's watcher. It is enabled for a select
        /// or expand, and for a collapse it is enabled unless the drive node itself is the selected
        /// one. For example, collapsing C:\ while it is selected turns the C:\ watcher off.
        /// </summary>
        private void UpdateWatcher(DirectoryTreeNode node, bool collapsing)
        {
            if (node == null)
                throw new ArgumentNullException("node");
            DirectoryTreeNode tNode = node;
            while(tNode.Parent!=null)
            {
                tNode= (DirectoryTreeNode)tNode.Parent;
            }
            if (tNode != null)
            {
                FileSystemWatcher watcher = (FileSystemWatcher)watchers[tNode.Text];
                if (watcher != null)
                    watcher.EnableRaisingEvents = !collapsing || (collapsing && !tNode.IsSelected);
            }
        }

        /// <summary>
        /// Runs on a watcher thread, not the UI thread, so it touches tree nodes only through
        /// FindNode and Invoke.
        /// </summary>
        private void watcher_FileSystemEvent(Object sender, FileSystemEventArgs e)
        {
            DirectoryTreeNode foundNode = null;
            if (e.ChangeType == WatcherChangeTypes.Deleted || e.ChangeType == WatcherChangeTypes.Created)
            {
                // Invoke needs a window handle, so one is created if the control has none yet.
                if(!IsHandleCreated)
                    RecreateHandle();                				
                // For a created or deleted folder, the node to rebuild is its parent, so the
                // parent path is searched.
                foundNode = this.FindNode(e.FullPath, true);
                if (foundNode != null)
                {
                    // The flag makes the parent re-read from disk the next time Populate reaches
                    // it.
                    foundNode.RefreshRequired = true;
                    if (foundNode.IsExpanded)
                    {
                        // Invoke blocks this watcher thread until Populate has run on the UI
                        // thread; that call rebuilds selectedNode, which need not be foundNode.
                        this.Invoke(populateInvoker);
                    }
                }
            }
            else if (selectedNode != null)
            {
                // Other change types look up the folder that holds the changed entry and act only
                // when it is the selected folder.
                foundNode = this.FindNode(Path.GetDirectoryName(e.FullPath), false);
                if(foundNode == selectedNode)
                {
                    if(!IsHandleCreated)
                        RecreateHandle();
                    // Rebuilds the selected folder on the UI thread; the FileListView call after
                    // it then runs on this watcher thread.
                    this.Invoke(populateInvoker);
                    if (_fileListView != null)
                        _fileListView.Populate(this, selectedNode);
                }
            }
        }

        /// <summary>
        /// e.Name is relative to the watched drive and may hold several segments. Only the last one
        /// is the node's new Text, e.g. "Users\Bob\New" gives "New". The node is changed through
        /// Invoke, on the tree's own thread, and reads its folder, and its subfolders, anew.
        /// </summary>
        private void watcher_RenamedEvent(Object sender, RenamedEventArgs e)
        {
            // Looked up by the old path, because the tree still holds the old name; renames under
            // folders that were never loaded find nothing and are ignored.
            DirectoryTreeNode changedNode = this.FindNode(e.OldFullPath, false);
            
            if (changedNode != null)
            {
                string[] names = e.Name.Split(Path.DirectorySeparatorChar);
                if(!IsHandleCreated)
                    RecreateHandle();
                this.Invoke((MethodInvoker)delegate
                {
                    changedNode.Text = names[names.Length-1];
                    changedNode.DirInfo = new DirectoryInfo(e.FullPath);
                    changedNode.RefreshRequired = true;
                });
            }
        }

        /// <summary>
        /// Copies the three current bitmaps, clears the list and adds them back in drive, closed,
        /// open order so the index constants still match, now with the current transparent color.
        /// </summary>
        private void RefreshImages()
        {
            Bitmap driveImage = (Bitmap)imageList.Images[cDriveImageIndex];
            Bitmap closedImage = (Bitmap)imageList.Images[cClosedImageIndex];
            Bitmap openImage = (Bitmap)imageList.Images[cOpenImageIndex];
            imageList.Images.Clear();
            imageList.Images.Add(driveImage, _transparentColor);
            imageList.Images.Add(closedImage, _transparentColor);
            imageList.Images.Add(openImage, _transparentColor);
        }       

        private void treeView_AfterCollapse(object sender, TreeViewEventArgs e)
        {
            try
            {
                // The collapsed node becomes the selection, so collapsing a folder makes it the
                // current folder.
                selectedNode = (e.Node as DirectoryTreeNode);
                treeView.BeginUpdate();
                try
                {
                    Populate();
                }
                finally
                {
                    treeView.EndUpdate();
                }
                // The action is Collapse here, so the drive watcher is turned off when the
                // collapsed node is the drive node and is selected.
                UpdateWatcher(selectedNode, e.Action.Equals(TreeViewAction.Collapse));
                OnDirectorySelected(EventArgs.Empty);
            }
            catch{;}
        }

        private void treeView_AfterSelect(object sender, TreeViewEventArgs e)
        {
            try
            {
                selectedNode = (e.Node as DirectoryTreeNode);
                treeView.BeginUpdate();
                try
                {
                    Populate();
                }
                finally
                {
                    treeView.EndUpdate();
                }
                // A selection by mouse or keyboard is not a collapse, so the drive's watcher is
                // switched on.
                UpdateWatcher(selectedNode, e.Action.Equals(TreeViewAction.Collapse));
                OnDirectorySelected(EventArgs.Empty);
            }
            catch { ; }
        }

        private void treeView_AfterExpand(object sender, TreeViewEventArgs e)
        {
            try
            {
                selectedNode = (e.Node as DirectoryTreeNode);
                treeView.BeginUpdate();
                try
                {
                    // Expanding a node also selects it, which raises AfterSelect inside this
                    // update block.
                    treeView.SelectedNode = e.Node;
                    Populate();
                }
                finally
                {
                    treeView.EndUpdate();
                }
                UpdateWatcher(selectedNode, e.Action.Equals(TreeViewAction.Collapse));
                OnDirectorySelected(EventArgs.Empty);
            }
            catch { ; }
        }

        private void treeView_KeyDown(object sender, KeyEventArgs e)
        {
            OnKeyDown(e);
        }

        private void treeView_KeyPress(object sender, KeyPressEventArgs e)
        {
            OnKeyPress(e);
        }

        private void treeView_KeyUp(object sender, KeyEventArgs e)
        {
            OnKeyUp (e);
        }

        #endregion
    }

    /// <summary>
    /// A tree node that keeps the DirectoryInfo it shows and a flag telling Populate to re-read
    /// that folder even when it already has children.
    /// </summary>
    [Serializable]
    internal class DirectoryTreeNode : TreeNode
    {
        private DirectoryInfo _dirInfo;
        private bool _refreshRequired;

        public DirectoryTreeNode(DirectoryInfo dirInfo)
        {
            _dirInfo = dirInfo;
            // For a drive root such as C:\ the Name is the whole root, which FindNode compares
            // with Directory.GetDirectoryRoot.
            Text = dirInfo.Name;
        }

        public DirectoryTreeNode(DirectoryInfo dirInfo, bool refreshRequired)
            :this(dirInfo)
        {
            // Lets a node be created already flagged, so its first Populate reads the folder again
            // even if it has children.
            _refreshRequired = refreshRequired;
        }

        public DirectoryInfo DirInfo
        {
            get
            {
                return _dirInfo;
            }
            set
            {
                _dirInfo = value;
            }
        }

        /// <summary>
        /// True means the children are stale: Populate clears them, reads the folder again and then
        /// resets this to false.
        /// </summary>
        public bool RefreshRequired
        {
            get
            {
                return _refreshRequired;
            }
            set
            {
                _refreshRequired = value;
            }
        }
    }
}
