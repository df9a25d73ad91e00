using System;
using System.Windows.Forms;
using System.IO;

namespace BP2X.ServerPlugins
{
    /// <summary>
    /// This class is the Configuration Dialog for the Now Playing Web Export plugin. 
    /// </summary>
    public partial class NowPlayingWebExportPluginConfigDialog : Form
    {
        /// <summary>
        /// The FTP directory on the server
        /// </summary>
        public String FTPDirectory
        {
            get
            {
                return textBoxFTPDirectory.Text;
            }
            set
            {
                textBoxFTPDirectory.Text = value;
            }
        }

        /// <summary>
        /// The FTP password
        /// </summary>
        public String FTPPassword
        {
            get
            {
                return textBoxFTPPassword.Text;
            }
            set
            {
                textBoxFTPPassword.Text = value;
            }
        }

        /// <summary>
        /// The FTP server
        /// </summary>
        public String FTPServer
        {
            get
            {
                return textBoxFTPServer.Text;
            }
            set
            {
                textBoxFTPServer.Text = value;
            }
        }

        /// <summary>
        /// The FTP user name
        /// </summary>
        public String FTPUsername
        {
            get
            {
                return textBoxFTPUsername.Text;
            }
            set
            {
                textBoxFTPUsername.Text = value;
            }
        }

        /// <summary>
        /// The name of the local template file. This file contains all tags that will be replaced by information
        /// from the database and written to a local file for FTP upload.
        /// </summary>
        public String TemplateFilename
        {
            get
            {
                return textBoxTemplateFile.Text;
            }
            set
            {
                textBoxTemplateFile.Text = value;
            }
        }

        /// <summary>
        /// Whether the plugin should delay publishing (i.e. perform the actual file write),
        /// until the currently playing file has reached a certain number of milliseconds.
        /// This way any enumerations of the currently playing file does not catch files that
        /// are stopped after a few seconds, or for a jingle to come on etc. 
        /// </summary>
        public Int32 DelayUntilMS
        {
            get
            {
                return Int32.Parse(comboBoxDelayMS.Text);
            }
            set
            {
                comboBoxDelayMS.Text = value.ToString();
            }
        }

        /// <summary>
        /// Whether the plugin should automatically start up with the server.
        /// Restart the server for this value to take effect.
        /// </summary>
        public Boolean AutoStart
        {
            get
            {
                return checkBoxAutoStart.Checked;
            }
            set
            {
                checkBoxAutoStart.Checked = value;
            }
        }

        /// <summary>
        /// The name of the output file when the templates '{%NowPlaying%}'instances are replaced with
        /// data from the database. This file is located in the same directory as the template file specified.
        /// This file is uploaded via FTP to the specified location, usually with the full permissions, see
        /// below on FTP Directory.
        /// </summary>
        public String OutputFilename
        {
            get
            {
                return textBoxOutputFilename.Text;
            }
            set
            {
                textBoxOutputFilename.Text = value;
            }
        }

        /// <summary>
        /// Constructor
        /// </summary>
        public NowPlayingWebExportPluginConfigDialog()
        {
            InitializeComponent();
        }

        /// <summary>
        /// On File Dialog Clicked
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void buttonTemplateFile_Click(object sender, EventArgs e)
        {
            OpenFileDialog d = new OpenFileDialog();
            d.Filter = "All Files|*.*";
            if (d.ShowDialog() == DialogResult.OK)
            {
                textBoxTemplateFile.Text = d.FileName;
                textBoxOutputFilename.Text = "nowplaying.txt";
                
                // the output file is saved in the same directory as the template file
                DirectoryInfo dd = new DirectoryInfo(d.FileName.Substring(0,d.FileName.LastIndexOf(Path.DirectorySeparatorChar)));
                folderBrowserDialog1.SelectedPath = dd.FullName;
            }
        }

        /// <summary>
        /// On form loaded
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void NowPlayingWebExportPluginConfigDialog_Load(object sender, EventArgs e)
        {
            StreamReader sr = new StreamReader(Application.StartupPath + Path.DirectorySeparatorChar + "tagslisting.txt");
            richTextBoxReplacement.Text = sr.ReadToEnd();
            sr.Close();
        }
    }
}
