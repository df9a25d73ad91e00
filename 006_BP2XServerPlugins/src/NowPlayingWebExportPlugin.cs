/*
 * Publishes the details of a track that starts playing to a website. A start event from either of
 * two remote players causes it to look up the media record, fill tags in a text template, write
 * the result next to the template and upload it by FTP. SetPluginDirectory must run first, because
 * it sets the folder the config file is read from and creates the logger that every other method
 * uses. Start loads settings, attaches to both players and runs a timer that keeps the attachments
 * alive. Each player message gets its own thread, and a lock makes those threads publish one at a
 * time through shared event fields.
 */
using System;
using System.Collections.Generic;
using System.Text;
using System.Windows.Forms;
using System.IO;
using System.Threading;
using System.Configuration;

using BP2X.PluginInterfaces;

using RemotePlayer;
using RemotingLibrary;

namespace BP2X.ServerPlugins
{
    /// <summary>
    /// This plugin publishes the currently playing track's details to a URL
    /// </summary>
    public class NowPlayingWebExportPlugin : MarshalByRefObject, IServerPlugin, IPlayerEventClient
    {
        #region Member Variables
        /// <summary>
        /// Remote player singletons taken in Start; the timer callback and DetachEvents use both
        /// without null checks, so they run only after Start connected.
        /// </summary>
        private FirstPlayer _FirstPlayer;
        private SecondPlayer _SecondPlayer;
        /// <summary>
        /// Filled template for the latest event, rebuilt from _input on each start event so tag
        /// values from an earlier track never carry over.
        /// </summary>
        private String _output;
        /// <summary>
        /// Raw template text; Start treats null or empty as unconfigured and opens the settings
        /// dialog.
        /// </summary>
        private String _input;
        /// <summary>
        /// These copies are refreshed only when the template file exists, so otherwise they keep
        /// their earlier values, or stay null.
        /// </summary>
        private String _outputfilename;
        private String _templatefilename;
        private String _ftpserver;
        private String _ftpusername;
        private String _ftppassword;
        private String _ftpdirectory;
        private String _pluginsDirectory;
        private log4net.ILog _logger;
        private NowPlayingWebExportPluginSettings _settings;
        /// <summary>
        /// Created only after both players are connected, so Dispose reads null here as nothing to
        /// stop or detach.
        /// </summary>
        private System.Threading.Timer _timer;
        #endregion

        /// <summary>
        /// Constructor
        /// </summary>
        public NowPlayingWebExportPlugin()
        {
            
        }

        /// <summary>
        /// Get plugin name
        /// </summary>
        /// <returns>plugin name</returns>
        public String GetName()
        {
            return "Now Playing Web Export Plugin";
        }

        /// <summary>
        /// Get plugin description
        /// </summary>
        /// <returns>plugin description</returns>
        public String GetDescription()
        {
            StringBuilder s = new StringBuilder();
            s.AppendLine("Now Playing Web Export Plugin.");
            s.AppendLine("------------------------------");
            s.AppendLine("This plugin is used to publish the currently playing media file's details to a website. ");
            s.AppendLine("It works by parsing a template file and replacing predefined tags with the values of the currently playing media file from the database.");
            s.AppendLine("Then, it takes the resulting file and FTP's it to a predefined FTP server.");
            s.AppendLine("You will have to define certain parameters for the plugin to function. This plugin will log any errors in the standard plugins log file of BP2X.");
            return s.ToString();
        }

        /// <summary>
        /// Set plugin directory
        /// </summary>
        /// <param name="dir">directory where plugins reside</param>
        public void SetPluginDirectory(String dir)
        {
            _pluginsDirectory = dir;
            // Every other method logs through _logger, so this must be called before Start or
            // ConfigurePlugin.
            log4net.Config.DOMConfigurator.Configure(new FileInfo(dir + Path.DirectorySeparatorChar + "NowPlayingWebExportPlugin.log4net"));
            _logger = log4net.LogManager.GetLogger("Plugins.NowPlayingWebExportPlugin");
        }

        /// <summary>
        /// Starts the plugin
        /// </summary>
        public void Start()
        {
            _logger.Debug("Start called for NowPlayingWebExportPlugin");
            // Fills _input and the FTP fields when the config section and the template file are
            // both found.
            ReadConfigurationFile();

            // if not configured, do it
            if (_input == null || _input.Length < 1)
            {
                // ConfigurePlugin reads the config file again itself, so any saved values replace
                // what was just read.
                ConfigurePlugin();
            }

            // connect to player brokers
            try
            {
                // Remoting types must be registered before the Player properties below are read.
                ClientTools t = new ClientTools();
                t.RegisterRemotePlayers();
                t.RegisterBusinessObjects();

                // Connect to Players
                _FirstPlayer = FirstPlayer.Player;
                _SecondPlayer = SecondPlayer.Player;

                // connect to events
                AttachEvents();
            }
            catch (Exception ex)
            {
                // Returning here leaves _timer null, which tells Dispose not to detach from
                // players that were never reached.
                _logger.Error(ex.Message, ex);
                MessageBox.Show(null, ex.Message, "Exception", MessageBoxButtons.OK, MessageBoxIcon.Error);
                return;
            }

            TimerCallback t1 = new TimerCallback(_timer_ontick);
            // First tick after 500 ms, then every 30000 ms, re-attaching this client to any player
            // that no longer lists it.
            _timer = new System.Threading.Timer(t1, null, 500, 30000);
        }

        /// <summary>
        /// disposes the plugin
        /// </summary>
        public void Dispose()
        {
            if (_timer == null) return; // Start did not connect to the players
            _timer.Dispose();
            // disconnect to events
            DetachEvents();
        }

        /// <summary>
        /// Event driven from the _timer timer
        /// </summary>
        /// <param name="state"></param>
        private void _timer_ontick(object state)
        {
            // Each player is checked on its own, so a player that is still attached does not stop
            // the other from being re-attached.
            if (!_FirstPlayer.IsClientAttached(this))
            { _FirstPlayer.AttachClient(this); }
            if (!_SecondPlayer.IsClientAttached(this))
            { _SecondPlayer.AttachClient(this); }
        }

        /// <summary>
        /// Read the configuration file for the plugin
        /// </summary>
        private void ReadConfigurationFile()
        {
            _logger.Debug("Reading Configuration File for NowPlayingWebExportPlugin");

            ExeConfigurationFileMap m = new ExeConfigurationFileMap();
            // Settings come from a separate file in the plugins folder rather than from the host
            // program's own config file.
            m.ExeConfigFilename = _pluginsDirectory + Path.DirectorySeparatorChar + "NowPlayingWebExportPlugin.config";
            Configuration config = ConfigurationManager.OpenMappedExeConfiguration(m, ConfigurationUserLevel.None);

            // The "as" cast gives null when the section is missing or of another type, which leads
            // to the error message below.
            _settings = config.GetSection("NowPlayingWebExportPluginSettings") as NowPlayingWebExportPluginSettings;

            if (_settings != null)
            {
                // When the template file is missing, _input keeps whatever an earlier read stored,
                // and Start opens the dialog only if that is empty.
                if (File.Exists(_settings.TemplateFilename))
                {
                    StreamReader sr = new StreamReader(_settings.TemplateFilename);
                    _input = sr.ReadToEnd();
                    sr.Close();

                    // save other information so we are not reading through _settings always
                    _outputfilename = _settings.OutputFilename;
                    _templatefilename = _settings.TemplateFilename;
                    _ftpdirectory = _settings.FTPDirectory;
                    _ftppassword = _settings.FTPPassword;
                    _ftpserver = _settings.FTPServer;
                    _ftpusername = _settings.FTPUsername;

                }
                else
                {
                    // Non-existant or user tampered file, warn the user
                    MessageBox.Show(null, "The template file '" + _settings.TemplateFilename + "' does not exist. This plugin will not function correctly or will fail to run.", 
                        "Now Playing Web Export Plugin - File not found!", MessageBoxButtons.OK, MessageBoxIcon.Error);
                }
            }
            else
            {
                // what can we possibly do here?
                MessageBox.Show(null, "The configuration file '" + m.ExeConfigFilename + "' does not exist. This plugin will not function without it. Check the plugin documentation " +
                    "and re-create this configuration file.", "Now Playing Web Export Plugin - Config file not found!", MessageBoxButtons.OK, MessageBoxIcon.Error);
            }
        }
        
        /// <summary>
        /// Configure the plugin via the GUI
        /// </summary>
        public void ConfigurePlugin()
        {
            _logger.Debug("Configuring plugin for NowPlayingWebExportPlugin");
            // configure via GUI screen
            NowPlayingWebExportPluginConfigDialog c = new NowPlayingWebExportPluginConfigDialog();
            // Loads the current settings so the dialog opens showing them.
            ReadConfigurationFile();
            if (_settings != null)
            {
                c.FTPDirectory = _settings.FTPDirectory;
                c.FTPPassword = _settings.FTPPassword;
                c.FTPServer = _settings.FTPServer;
                c.FTPUsername = _settings.FTPUsername;
                c.TemplateFilename = _settings.TemplateFilename;
                c.OutputFilename = _settings.OutputFilename;
            }
            // ShowDialog blocks until the user closes the form; only OK writes anything to disk.
            if (c.ShowDialog() == DialogResult.OK)
            {
                _settings = new NowPlayingWebExportPluginSettings();
                _settings.FTPDirectory = c.FTPDirectory;
                _settings.FTPPassword = c.FTPPassword;
                _settings.FTPServer = c.FTPServer;
                _settings.FTPUsername = c.FTPUsername;
                _settings.TemplateFilename = c.TemplateFilename;
                _settings.OutputFilename = c.OutputFilename;

                // save configuration
                ExeConfigurationFileMap m = new ExeConfigurationFileMap();
                m.ExeConfigFilename = _pluginsDirectory + Path.DirectorySeparatorChar + "NowPlayingWebExportPlugin.config";
                Configuration config = ConfigurationManager.OpenMappedExeConfiguration(m, ConfigurationUserLevel.None);
                ConfigurationSection saved = config.GetSection("NowPlayingWebExportPluginSettings");
                // Both branches leave the file's section holding the dialog's values once Save
                // runs.
                if (saved == null)
                    config.Sections.Add("NowPlayingWebExportPluginSettings", _settings);
                else // update the section the file holds: it cannot be removed and added again
                    foreach (PropertyInformation p in _settings.ElementInformation.Properties)
                        saved.ElementInformation.Properties[p.Name].Value = p.Value;
                // Writes to the mapped plugin config file, not the host program's config.
                config.Save();

                // re-read config
                ReadConfigurationFile();
            }
            else
            {
                // User did not configure this plugin. try to read the configuration file.
                ReadConfigurationFile();
                // Null here means the file still holds no settings section after the dialog was
                // cancelled.
                if (_settings == null)
                {
                    MessageBox.Show(null, "You did not configure the plugin. This plugin might fail to run until properly configured.", "Now Playing Web Export Plugin - Configuration Error!",
                   MessageBoxButtons.OK, MessageBoxIcon.Error);
                }
            }
        }

        /// <summary>
        /// whether plugin is configurable or not
        /// </summary>
        /// <returns></returns>
        public Boolean IsConfigurable()
        { return true; }

        /// <summary>
        /// Overriden method
        /// </summary>
        public void AttachEvents()
        {
            // Uses the timer's check-then-attach logic, so calling this while already attached
            // does not attach twice.
            _timer_ontick(null);
        }

        /// <summary>
        /// Overriden method
        /// </summary>
        public void DetachEvents()
        {
            // Called from Dispose only when _timer is set, which guarantees both players were
            // obtained.
            _FirstPlayer.DetachClient(this);
            _SecondPlayer.DetachClient(this);
        }

        /// <summary>
        /// Delegate for creating a new thread to process the task
        /// </summary>
        public void ReceivePlayerMessage()
        {
            // Runs on a worker thread while holding _publishLock and reads the _EventType and
            // _Data values set just before the call.
            _logger.Debug("Processing ReceivePlayerMessage for NowPlayingWebExportPlugin");
            try
            {
                // Only start events publish; every other event type ends here without writing a
                // file.
                if (_EventType == Player.PlayerEventType.OnStart)
                {
                    // Play Event
                    RendaTor.Enterprise.Media m = null;

                    // If we have a filename, use that. There is no way that we can pass a media object throug remoting
                    // to players, so we need to find the media object here.
                    if (_Data.MediaId < 1)
                    {
                        // filename is not null, MediaId is invalid/negative
                        if (_Data.Filename != null && _Data.Filename.Length > 0)
                        {
                            // Reached when MediaId is below 1; for example, MediaId 0 with
                            // Filename "a.mp3" is looked up by filename, while MediaId 0 with no
                            // filename leaves m null.
                            m = RendaTor.Enterprise.Media.GetByFilename(_Data.Filename);
                        }
                    }
                    else
                    {
                        // MediaId is valid (>0)
                        m = RendaTor.Enterprise.Media.GetById(_Data.MediaId);
                    }

                    // A null m, from a failed lookup or from no usable id or filename, means no
                    // file is written and nothing is uploaded.
                    if (m != null)
                    {
                        // the "master" information
                        _output = _input.Replace("{%SongName%}", m.Name);

                        // Only Music adds Album and Performer; for the other types, and when the
                        // song or performer is not found, those tags stay in the output as written
                        // in the template.
                        switch (m.MediaTypeId)
                        {
                            case (int)RendaTor.Enterprise.Media.MediaTypes.Music:
                                // library tags
                                RendaTor.Enterprise.Song s = RendaTor.Enterprise.Song.GetByMedia(m.Id);
                                if (s != null)
                                {
                                    _output = _output.Replace("{%Album%}", s.AlbumName);
                                    // get performer info
                                    RendaTor.Enterprise.Performer p = RendaTor.Enterprise.Performer.GetById(s.PerformerId);
                                    if (p != null)
                                        _output = _output.Replace("{%Performer%}", p.Name);
                                }
                                break;
                            case (int)RendaTor.Enterprise.Media.MediaTypes.Liner:
                                break;
                            case (int)RendaTor.Enterprise.Media.MediaTypes.PSA:
                                break;
                            case (int)RendaTor.Enterprise.Media.MediaTypes.Video:
                                break;
                        }

                        // The output goes in the template's folder: "C:\web\np.tpl" has its last
                        // separator at index 6, giving "C:\web\" plus the output name; with no
                        // separator, index -1 + 1 = 0 leaves just the output name, relative to the
                        // current directory.
                        String toPath = _templatefilename.Substring(0, _templatefilename.LastIndexOf(Path.DirectorySeparatorChar) + 1) + _outputfilename;
                        // Overwrites any earlier output (append is false) and writes UTF-32 text.
                        StreamWriter sw = new StreamWriter(toPath, false, Encoding.UTF32);
                        sw.Write(_output);
                        sw.Close();

                        // publish to the website
                        try
                        {
                            Syralix.FTPClient.FTPClient f = new Syralix.FTPClient.FTPClient();
                            // Port 21 is the standard FTP control port.
                            f.FTPOpen(_ftpserver, 21);
                            f.FTPConnect(_ftpusername, _ftppassword);
                            f.FTPSetCurrentDirectory(_ftpdirectory);
                            // A binary transfer keeps the uploaded bytes identical to the UTF-32
                            // file written above.
                            f.FTPPutFile(toPath, _outputfilename, Syralix.FTPClient.FileTransferType.Binary);
                            f.FTPClose();
                        }
                        catch (Exception ex)
                        {
                            // An upload failure is only logged; the local output file stays
                            // written.
                            _logger.Error(ex.Message, ex);
                        }
                    }
                }
            }
            catch (Exception pe)
            {
                // Errors from the lookups or the file write are logged, and the worker thread ends
                // quietly.
                _logger.Error(pe.Message, pe);
            }
        }

        /// <summary>
        /// Shared by all worker threads; written only inside _publishLock, just before the publish
        /// that reads them.
        /// </summary>
        private Player.PlayerEventType _EventType;
        private Player.PlayerData _Data;
        /// <summary>
        /// Serialises the publishes so two events cannot interleave their writes to the shared
        /// fields or to the output file.
        /// </summary>
        private readonly object _publishLock = new object();

        /// <summary>
        /// Overriden method
        /// </summary>
        /// <param name="EventType"></param>
        /// <param name="Data"></param>
        /// <returns></returns>
        public object ReceivePlayerMessage(Player.PlayerEventType EventType, Player.PlayerData Data)
        {
            _logger.Debug("About to create a new thread in ReceivePlayerMessage for NowPlayingWebExportPlugin");
            // each thread publishes its own event, one at a time
            ThreadStart ts = delegate
            {
                // Threads queue here when events arrive close together; the lock does not fix the
                // order in which waiting threads enter.
                lock (_publishLock)
                {
                    _EventType = EventType;
                    // Each thread captures its own EventType and Data, and copies them into the
                    // shared fields only once it holds the lock.
                    _Data = Data;
                    ReceivePlayerMessage();
                }
            };
            Thread t = new Thread(ts);

            t.Start();
            // Returns at once, so the player never waits for a lookup or an upload to finish.
            return null;
        }
    }

    /// <summary>
    /// Plugin settings stored as a configuration section
    /// </summary>
    public class NowPlayingWebExportPluginSettings : ConfigurationSection
    {
        /// <summary>
        /// Each property is stored under the attribute name given in its ConfigurationProperty,
        /// which is the name the config file must use.
        /// </summary>
        [ConfigurationProperty("TemplateFilename")]
        public String TemplateFilename
        {
            get
            {
                return (String)this["TemplateFilename"];
            }
            set
            {
                this["TemplateFilename"] = value;
            }
        }

        [ConfigurationProperty("OutputFilename")]
        public String OutputFilename
        {
            get
            {
                return (String)this["OutputFilename"];
            }
            set
            {
                this["OutputFilename"] = value;
            }
        }

        [ConfigurationProperty("SaveAs")]
        public String SaveAs
        {
            get
            {
                return (String)this["SaveAs"];
            }
            set
            {
                this["SaveAs"] = value;
            }
        }

        [ConfigurationProperty("FTPServer")]
        public String FTPServer
        {
            get
            {
                return (String)this["FTPServer"];
            }
            set
            {
                this["FTPServer"] = value;
            }
        }

        [ConfigurationProperty("FTPUsername")]
        public String FTPUsername
        {
            get
            {
                return (String)this["FTPUsername"];
            }
            set
            {
                this["FTPUsername"] = value;
            }
        }

        [ConfigurationProperty("FTPPassword")]
        public String FTPPassword
        {
            get
            {
                return (String)this["FTPPassword"];
            }
            set
            {
                this["FTPPassword"] = value;
            }
        }

        [ConfigurationProperty("FTPDirectory")]
        public String FTPDirectory
        {
            get
            {
                return (String)this["FTPDirectory"];
            }
            set
            {
                this["FTPDirectory"] = value;
            }
        }
    }
}
