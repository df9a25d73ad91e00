/*
 * Runs the plug-in as the host would, in a fresh copy of the test output folder, and checks what
 * it uploads to a local FTP server. Each test gets its own instance, and so its own server and
 * folder. Publish starts the plug-in, plays one item and reads back the stored page, while
 * Configure drives the configuration dialog from a timer and returns the tag listing it shows.
 */
using System;
using System.Configuration;
using System.IO;
using System.Text;
using System.Threading;
using System.Windows.Forms;
using RemotePlayer;
using Syralix.FTPClient.Tests;
using Xunit;

namespace BP2X.ServerPlugins.Tests
{
    /// <summary>
    /// The plug-in as the host runs it, in a copy of its folder, against an FTP server on 127.0.0.1:21
    /// </summary>
    public class NowPlayingWebExportPluginTests : IDisposable
    {
        private readonly FtpServer _server = new FtpServer(21);
        private readonly String _folder = Path.Combine(Path.GetTempPath(), "plugin-" + Guid.NewGuid().ToString("N"));

        public NowPlayingWebExportPluginTests()
        {
            // Every file beside the test assembly is copied and the copy is made current, so
            // whatever the plug-in writes lands in the copy.
            Directory.CreateDirectory(_folder);
            foreach (String f in Directory.GetFiles(AppDomain.CurrentDomain.BaseDirectory))
                File.Copy(f, Path.Combine(_folder, Path.GetFileName(f)));
            Directory.SetCurrentDirectory(_folder);
        }

        public void Dispose()
        {
            _server.Dispose();
            // The folder stops being the current directory before it is deleted.
            Directory.SetCurrentDirectory(Path.GetTempPath());
            Directory.Delete(_folder, true);
        }

        private NowPlayingWebExportPlugin Load()
        {
            NowPlayingWebExportPlugin plugin = new NowPlayingWebExportPlugin();
            plugin.SetPluginDirectory(_folder);
            return plugin;
        }

        private String Publish(Player.PlayerData data, String directory = "pub")
        {
            NowPlayingWebExportPlugin plugin = Load();
            plugin.Start();
            FirstPlayer.Player.Play(data);
            String uploaded = Path.Combine(_server.Root, directory, "nowplaying.html");
            // Waits up to about ten seconds for the page, then 200 ms more, because the file can
            // exist before its upload has finished.
            for (int i = 0; i < 100 && !File.Exists(uploaded); i++)
                Thread.Sleep(100);
            Thread.Sleep(200);
            plugin.Dispose();
            return File.ReadAllText(uploaded, Encoding.UTF32);
        }

        [Fact]
        public void MusicTrackIsPublishedWithSongAlbumAndPerformer()
        {
            String page = Publish(new Player.PlayerData { MediaId = 1 });
            Assert.Contains("Now playing: Morning Tide", page);
            Assert.Contains("Album: Coastlines", page);
            Assert.Contains("Performer: The Harbour Lights", page);
        }

        [Fact]
        public void TrackKnownOnlyByFilenameIsFoundByName()
        {
            // With MediaId 0, the track can only be found through its file name.
            String page = Publish(new Player.PlayerData { MediaId = 0, Filename = "/media/music/paper-lanterns.mp3" });
            Assert.Contains("Now playing: Paper Lanterns", page);
            Assert.Contains("Performer: Mira Okafor", page);
        }

        [Fact]
        public void OtherMediaTypeFillsOnlyTheSongName()
        {
            String page = Publish(new Player.PlayerData { MediaId = 3 });
            Assert.Contains("Now playing: Station Ident", page);
            // Tags that this item's type does not fill stay in the page as written.
            Assert.Contains("Album: {%Album%}", page);
            Assert.Contains("Performer: {%Performer%}", page);
        }

        [Fact]
        public void TracksStartedTogetherOnBothPlayersAreEachPublished()
        {
            NowPlayingWebExportPlugin plugin = Load();
            plugin.Start();
            FirstPlayer.Player.Play(new Player.PlayerData { MediaId = 1 });
            SecondPlayer.Player.Play(new Player.PlayerData { MediaId = 3 });
            String[] stored = new String[0];
            // Counts completed uploads in the server's log, locking it because the server thread
            // adds to it. Each line is kept from "bytes=" on, so its first word, such as
            // "bytes=512", is the stored size.
            for (int i = 0; i < 100 && stored.Length < 2; i++)
            {
                Thread.Sleep(100);
                lock (_server.Log)
                    stored = _server.Log.FindAll(l => l.Contains("STOR") && l.Contains("completed=1")).ConvertAll(l => l.Substring(l.IndexOf("bytes="))).ToArray();
            }
            plugin.Dispose();
            // the two pages differ in length, so each track's own page was stored
            Assert.Equal(2, stored.Length);
            Assert.NotEqual(stored[0].Split(' ')[0], stored[1].Split(' ')[0]);
        }

        private String Configure(String directory)
        {
            String tags = null;
            // A Windows Forms timer ticks on this thread only while a message loop runs, as it
            // does while the dialog is open. The tick stops the timer first so it acts once, then
            // records the tag listing, sets the directory and presses OK.
            System.Windows.Forms.Timer timer = new System.Windows.Forms.Timer { Interval = 200 };
            timer.Tick += delegate
            {
                foreach (Form f in Application.OpenForms)
                {
                    NowPlayingWebExportPluginConfigDialog dialog = f as NowPlayingWebExportPluginConfigDialog;
                    if (dialog == null) continue;
                    timer.Stop();
                    tags = dialog.Controls["richTextBoxReplacement"].Text;
                    dialog.FTPDirectory = directory;
                    ((Button)dialog.AcceptButton).PerformClick();
                    return;
                }
            };
            timer.Start();
            Load().ConfigurePlugin();
            // Stays null if no dialog was ever found.
            return tags;
        }

        [Fact]
        public void DialogSavesTheSettingsThePluginReadsEachTimeItIsClosedWithOK()
        {
            // the dialog lists the tags from the host program's folder, here the test host's
            String tagsListing = Path.Combine(Application.StartupPath, "tagslisting.txt");
            // The listing is placed only if absent, and removed afterwards only if it was placed
            // here.
            bool placed = !File.Exists(tagsListing);
            if (placed)
                File.Copy(Path.Combine(_folder, "tagslisting.txt"), tagsListing);
            // Both directories must exist on the server, since changing into a missing one fails
            // with 550.
            Directory.CreateDirectory(Path.Combine(_server.Root, "first"));
            Directory.CreateDirectory(Path.Combine(_server.Root, "second"));
            try
            {
                Assert.Contains("{%Performer%}", Configure("first"));
                Configure("second");
            }
            finally
            {
                if (placed)
                    File.Delete(tagsListing);
            }

            // Reads the saved settings from the copied folder. The second OK must win and the
            // server name must be kept, and publishing into second shows that the plug-in reads
            // them.
            ExeConfigurationFileMap m = new ExeConfigurationFileMap { ExeConfigFilename = Path.Combine(_folder, "NowPlayingWebExportPlugin.config") };
            NowPlayingWebExportPluginSettings saved = (NowPlayingWebExportPluginSettings)ConfigurationManager.OpenMappedExeConfiguration(m, ConfigurationUserLevel.None).GetSection("NowPlayingWebExportPluginSettings");
            Assert.Equal("second", saved.FTPDirectory);
            Assert.Equal("127.0.0.1", saved.FTPServer);
            Assert.Contains("Now playing: Morning Tide", Publish(new Player.PlayerData { MediaId = 1 }, "second"));
        }
    }
}
