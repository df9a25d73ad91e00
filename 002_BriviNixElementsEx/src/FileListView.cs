using System;
using System.ComponentModel;
using System.IO;
using System.Windows.Forms;

namespace BriviNix.ElementsEx
{
    /// <summary>
    /// Lists the files of the folder selected in its DirectoryTree, in detail columns.
    /// </summary>
    [ToolboxItem(true)]
    public class FileListView : ListView
    {
        public FileListView()
        {
            View = View.Details;
            FullRowSelect = true;
            Columns.Add("Name", 160, HorizontalAlignment.Left);
            Columns.Add("Size", 80, HorizontalAlignment.Right);
            Columns.Add("Modified", 130, HorizontalAlignment.Left);
        }

        /// <summary>
        /// Fills the list with the node's files as the tree's ShowHidden and ShowSystem allow
        /// (Hidden is tested before System, as the tree does for folders); null clears it.
        /// </summary>
        internal void Populate(DirectoryTree tree, DirectoryTreeNode node)
        {
            BeginUpdate();
            Items.Clear();
            try
            {
                if (node != null)
                {
                    foreach (FileInfo file in node.DirInfo.GetFiles())
                    {
                        if ((file.Attributes & FileAttributes.Hidden) == FileAttributes.Hidden ? !tree.ShowHidden
                            : (file.Attributes & FileAttributes.System) == FileAttributes.System && !tree.ShowSystem)
                            continue;
                        Items.Add(new ListViewItem(new string[] { file.Name, file.Length.ToString("N0"), file.LastWriteTime.ToString("g") }));
                    }
                }
            }
            catch (IOException)
            {
            }
            catch (UnauthorizedAccessException)
            {
            }
            finally
            {
                EndUpdate();
            }
        }
    }
}
