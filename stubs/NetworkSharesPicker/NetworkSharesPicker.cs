// Stands in for the outside NetworkSharesPicker library. No network is browsable here, so the
// only computer is this machine, and its disk shares are those Samba's smb.conf defines.
using System;
using System.Collections;
using System.IO;
using System.Text.RegularExpressions;

namespace NetworkSharesPicker
{
	public enum ShareType
	{
		DiskDrive,
		PrintQueue
	}

	public class Share
	{
		internal Share(string name, string path, ShareType shareType)
		{
			Name = name;
			Path = path;
			ShareType = shareType;
		}

		internal string Name { get; private set; }
		public string Path { get; private set; }
		public ShareType ShareType { get; private set; }
	}

	public class CompPicker
	{
		/// <summary>The computers that can be browsed: this machine alone.</summary>
		public ArrayList GetServerList()
		{
			return new ArrayList { Environment.MachineName };
		}
	}

	public class ShareCollection : IEnumerable
	{
		private const string SambaConfiguration = "/etc/samba/smb.conf";

		private readonly ArrayList _shares = new ArrayList();

		/// <summary>The shares of this machine ([section] with a path in smb.conf); none for another server.</summary>
		public static ShareCollection GetShares(string server)
		{
			ShareCollection shares = new ShareCollection();
			if (!String.Equals(server, Environment.MachineName, StringComparison.OrdinalIgnoreCase) || !File.Exists(SambaConfiguration))
				return shares;
			string section = null;
			bool printable = false;
			string path = null;
			foreach (string raw in File.ReadAllLines(SambaConfiguration))
			{
				string line = raw.Trim();
				Match header = Regex.Match(line, @"^\[(.+)\]$");
				if (header.Success)
				{
					shares.AddSection(section, path, printable);
					section = header.Groups[1].Value;
					path = null;
					printable = false;
					continue;
				}
				Match setting = Regex.Match(line, @"^([^#;=]+?)\s*=\s*(.*)$");
				if (!setting.Success)
					continue;
				string key = setting.Groups[1].Value.ToLowerInvariant();
				if (key == "path")
					path = setting.Groups[2].Value;
				else if (key == "printable" || key == "print ok")
					printable = Regex.IsMatch(setting.Groups[2].Value, "^(yes|true|1)$", RegexOptions.IgnoreCase);
			}
			shares.AddSection(section, path, printable);
			return shares;
		}

		private void AddSection(string section, string path, bool printable)
		{
			if (section == null || path == null || section.Equals("global", StringComparison.OrdinalIgnoreCase))
				return;
			_shares.Add(new Share(section, path, printable ? ShareType.PrintQueue : ShareType.DiskDrive));
		}

		/// <summary>"\\SERVER\share" for a path a disk share of this machine holds (the share with the
		/// longest matching path), else the path itself.</summary>
		public static string PathToUnc(string path)
		{
			string unc = path;
			int longest = -1;
			foreach (Share share in GetShares(Environment.MachineName))
			{
				string root = share.Path.TrimEnd('/');
				if (share.ShareType != ShareType.DiskDrive || root.Length <= longest)
					continue;
				if (path == share.Path || path.TrimEnd('/') == root)
					unc = @"\\" + Environment.MachineName + @"\" + share.Name;
				else if (path.StartsWith(root + "/"))
					unc = @"\\" + Environment.MachineName + @"\" + share.Name + @"\" + path.Substring(root.Length + 1).Replace('/', '\\');
				else
					continue;
				longest = root.Length;
			}
			return unc;
		}

		public IEnumerator GetEnumerator()
		{
			return _shares.GetEnumerator();
		}
	}
}
