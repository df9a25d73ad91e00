/*
 * Exercises DirectoryTree against a temporary folder tree on disk. The tests cover lazy loading of
 * subfolders as nodes are selected, the linked FileListView, hidden-entry filtering, reactions to
 * watcher events for created, deleted and renamed folders, and the results of Rename and Delete.
 * Each test gets its own folder named with a fresh GUID and a shown form that holds the tree and
 * the file list; Dispose closes the form and removes the folder. Reach selects every node on the
 * way down because deeper levels are loaded only once a node above them is selected.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using Xunit;

namespace BriviNix.ElementsEx.Tests
{
	public class DirectoryTreeTests : IDisposable
	{
		/// <summary>
		/// xUnit builds a new instance for each test, so each test gets a fresh path and no test
		/// shares a folder with another.
		/// </summary>
		private readonly string _folder = Path.Combine(Path.GetTempPath(), "tree-" + Guid.NewGuid().ToString("N"));
		private readonly Form _form = new Form();
		private readonly DirectoryTree _tree = new DirectoryTree();
		private readonly FileListView _files = new FileListView();
		private readonly List<string> _events = new List<string>();

		public DirectoryTreeTests()
		{
			Directory.CreateDirectory(Path.Combine(_folder, "sub", "deeper"));
			// The dot-named folder and file are the entries that the ShowHidden checks below
			// expect to be filtered out by default.
			Directory.CreateDirectory(Path.Combine(_folder, ".hidden"));
			Directory.CreateDirectory(Path.Combine(_folder, "full", "content"));
			File.WriteAllText(Path.Combine(_folder, "one.txt"), "1");
			File.WriteAllText(Path.Combine(_folder, "two.log"), "22");
			File.WriteAllText(Path.Combine(_folder, ".secret"), "s");
			_form.Controls.Add(_tree);
			_form.Controls.Add(_files);
			_tree.FileListView = _files;
			// Events are logged as strings so tests can assert on their order and count.
			_tree.DirectorySelected += (s, e) => _events.Add("selected " + _tree.DirectoryName);
			_tree.DirectoryError += (s, e) => _events.Add("error");
			_form.Show();
		}

		public void Dispose()
		{
			_form.Dispose();
			if (Directory.Exists(_folder))
				Directory.Delete(_folder, true);
		}

		/// <summary>
		/// Walks the tree's nodes from its root down the folder's path, selecting each.
		/// </summary>
		private TreeNode Reach(string path)
		{
			TreeView view = _tree.Controls.OfType<TreeView>().Single();
			TreeNode node = view.Nodes[0];
			// Splitting drops the empty leading entry, so an absolute path is walked from the root
			// node "/".
			foreach (string name in path.Split(new[] { Path.DirectorySeparatorChar }, StringSplitOptions.RemoveEmptyEntries))
			{
				// Each node is selected before its children are searched, which makes the tree
				// load them.
				view.SelectedNode = node;
				node = node.Nodes.Cast<TreeNode>().Single(n => n.Text == name);
			}
			view.SelectedNode = node;
			return node;
		}

		private static string[] Texts(TreeNode node)
		{
			// Sorted so the assertions do not depend on the order of the directory listing.
			return node.Nodes.Cast<TreeNode>().Select(n => n.Text).OrderBy(n => n).ToArray();
		}

		[Fact]
		public void SelectingAFolderLoadsItLazilyAndListsItsFiles()
		{
			TreeView view = _tree.Controls.OfType<TreeView>().Single();
			Assert.Equal("/", view.Nodes[0].Text);
			TreeNode node = Reach(_folder);
			Assert.Equal(_folder, _tree.FullPathName);
			Assert.Equal(new[] { "full", "sub" }, Texts(node));
			// one level below is loaded for the expanders, the next only when selected
			TreeNode sub = node.Nodes.Cast<TreeNode>().Single(n => n.Text == "sub");
			Assert.Equal(new[] { "deeper" }, Texts(sub));
			Assert.Empty(sub.Nodes[0].Nodes);
			Assert.Equal("selected " + Path.GetFileName(_folder), _events.Last());
			Assert.Equal(new[] { "one.txt", "two.log" }, _files.Items.Cast<ListViewItem>().Select(i => i.Text).OrderBy(n => n).ToArray());
			// The second column holds the file size: two.log was written as "22", which is 2
			// bytes.
			Assert.Equal("2", _files.Items.Cast<ListViewItem>().Single(i => i.Text == "two.log").SubItems[1].Text);

			// After ShowHidden is turned on, the folder is reselected and refreshed before the
			// dot-named folder and file are expected.
			_tree.ShowHidden = true;
			node = Reach(_folder);
			_tree.RefreshDirectories();
			Assert.Equal(new[] { ".hidden", "full", "sub" }, Texts(node));
			Assert.Contains(".secret", _files.Items.Cast<ListViewItem>().Select(i => i.Text));
		}

		/// <summary>
		/// Hands the tree a watcher event for a change made on disk. (Mono cannot watch "/" with
		/// subdirectories: it stops at /proc, so the event is delivered here as the watcher would.)
		/// </summary>
		private void Watched(string handler, FileSystemEventArgs e)
		{
			// The private handler is called by reflection with a null sender, as the watcher would
			// call it.
			typeof(DirectoryTree).GetMethod(handler, System.Reflection.BindingFlags.NonPublic | System.Reflection.BindingFlags.Instance)
				.Invoke(_tree, new object[] { null, e });
		}

		[Fact]
		public void FoldersMadeRemovedOrRenamedOnDiskAppearGoAndChange()
		{
			TreeNode node = Reach(_folder);
			node.Expand();
			// The event names are relative to "/", so the folder path loses its leading separator.
			string relative = _folder.Substring(1);
			Directory.CreateDirectory(Path.Combine(_folder, "made"));
			Watched("watcher_FileSystemEvent", new FileSystemEventArgs(WatcherChangeTypes.Created, "/", Path.Combine(relative, "made")));
			Assert.Contains("made", Texts(node));

			Directory.Delete(Path.Combine(_folder, "made"));
			Watched("watcher_FileSystemEvent", new FileSystemEventArgs(WatcherChangeTypes.Deleted, "/", Path.Combine(relative, "made")));
			Assert.DoesNotContain("made", Texts(node));

			Directory.Move(Path.Combine(_folder, "sub"), Path.Combine(_folder, "moved"));
			// RenamedEventArgs takes the new name before the old one.
			Watched("watcher_RenamedEvent", new RenamedEventArgs(WatcherChangeTypes.Renamed, "/", Path.Combine(relative, "moved"), Path.Combine(relative, "sub")));
			Assert.Equal(new[] { "full", "moved" }, Texts(node));
			TreeNode moved = Reach(Path.Combine(_folder, "moved"));
			Assert.Equal(Path.Combine(_folder, "moved"), _tree.FullPathName);
			// The renamed node still loads the folder's child from its new path.
			Assert.Equal(new[] { "deeper" }, Texts(moved));
		}

		[Fact]
		public void RenameAndDeleteActOnDiskAndReportFailures()
		{
			Reach(Path.Combine(_folder, "sub"));
			Assert.True(_tree.Rename(Path.Combine(_folder, "renamed")));
			Assert.True(Directory.Exists(Path.Combine(_folder, "renamed")));
			Reach(Path.Combine(_folder, "full"));
			// Renaming onto an existing folder and deleting a non-empty folder without the
			// recursive flag both fail, and each raises DirectoryError once.
			Assert.False(_tree.Rename(Path.Combine(_folder, "renamed")));
			Assert.False(_tree.Delete(false));
			Assert.Equal(2, _events.Count(e => e == "error"));
			Assert.True(Directory.Exists(Path.Combine(_folder, "full")));
			// With true, the folder is removed together with its content subfolder.
			Assert.True(_tree.Delete(true));
			Assert.False(Directory.Exists(Path.Combine(_folder, "full")));
		}
	}
}
