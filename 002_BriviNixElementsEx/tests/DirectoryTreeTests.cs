using System;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using Xunit;

namespace BriviNix.ElementsEx.Tests
{
	public class DirectoryTreeTests : IDisposable
	{
		private readonly string _folder = Path.Combine(Path.GetTempPath(), "tree-" + Guid.NewGuid().ToString("N"));

		public DirectoryTreeTests()
		{
			Directory.CreateDirectory(Path.Combine(_folder, "sub"));
			File.WriteAllText(Path.Combine(_folder, "one.txt"), "1");
			File.WriteAllText(Path.Combine(_folder, "two.log"), "22");
		}

		public void Dispose()
		{
			Directory.Delete(_folder, true);
		}

		/// <summary>
		/// Walks the tree's nodes from its root down the folder's path, expanding each.
		/// </summary>
		internal static TreeNode Reach(DirectoryTree tree, string path)
		{
			TreeView view = tree.Controls.OfType<TreeView>().Single();
			TreeNode node = view.Nodes[0];
			foreach (string name in path.Split(new[] { Path.DirectorySeparatorChar }, StringSplitOptions.RemoveEmptyEntries))
			{
				view.SelectedNode = node;
				node.Expand();
				node = node.Nodes.Cast<TreeNode>().Single(n => n.Text == name);
			}
			view.SelectedNode = node;
			return node;
		}

		[Fact]
		public void SelectingAFolderListsItsFiles()
		{
			using (Form form = new Form())
			using (DirectoryTree tree = new DirectoryTree())
			using (FileListView files = new FileListView())
			{
				form.Controls.Add(tree);
				form.Controls.Add(files);
				tree.FileListView = files;
				Reach(tree, _folder);
				Assert.Equal(_folder, tree.FullPathName);
				Assert.Equal(new[] { "one.txt", "two.log" }, files.Items.Cast<ListViewItem>().Select(i => i.Text).OrderBy(n => n).ToArray());
				Assert.Equal("2", files.Items.Cast<ListViewItem>().Single(i => i.Text == "two.log").SubItems[1].Text);
			}
		}
	}
}
