namespace BP2X.ServerPlugins
{
    partial class NowPlayingWebExportPluginConfigDialog
    {
        /// <summary>
        /// Required designer variable.
        /// </summary>
        private System.ComponentModel.IContainer components = null;

        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        /// <param name="disposing">true if managed resources should be disposed; otherwise, false.</param>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region Windows Form Designer generated code

        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            this.labelFTPServer = new System.Windows.Forms.Label();
            this.textBoxFTPServer = new System.Windows.Forms.TextBox();
            this.labelFTPUsername = new System.Windows.Forms.Label();
            this.textBoxFTPUsername = new System.Windows.Forms.TextBox();
            this.labelFTPPassword = new System.Windows.Forms.Label();
            this.textBoxFTPPassword = new System.Windows.Forms.TextBox();
            this.labelFTPDirectory = new System.Windows.Forms.Label();
            this.textBoxFTPDirectory = new System.Windows.Forms.TextBox();
            this.labelTemplateFile = new System.Windows.Forms.Label();
            this.textBoxTemplateFile = new System.Windows.Forms.TextBox();
            this.labelOutputFilename = new System.Windows.Forms.Label();
            this.textBoxOutputFilename = new System.Windows.Forms.TextBox();
            this.labelDelayMS = new System.Windows.Forms.Label();
            this.comboBoxDelayMS = new System.Windows.Forms.ComboBox();
            this.buttonTemplateFile = new System.Windows.Forms.Button();
            this.checkBoxAutoStart = new System.Windows.Forms.CheckBox();
            this.labelReplacement = new System.Windows.Forms.Label();
            this.richTextBoxReplacement = new System.Windows.Forms.RichTextBox();
            this.buttonOK = new System.Windows.Forms.Button();
            this.buttonCancel = new System.Windows.Forms.Button();
            this.folderBrowserDialog1 = new System.Windows.Forms.FolderBrowserDialog();
            this.SuspendLayout();
            // 
            // labelFTPServer
            // 
            this.labelFTPServer.AutoSize = true;
            this.labelFTPServer.Location = new System.Drawing.Point(12, 15);
            this.labelFTPServer.Name = "labelFTPServer";
            this.labelFTPServer.Text = "FTP Server:";
            // 
            // textBoxFTPServer
            // 
            this.textBoxFTPServer.Location = new System.Drawing.Point(120, 12);
            this.textBoxFTPServer.Name = "textBoxFTPServer";
            this.textBoxFTPServer.Size = new System.Drawing.Size(260, 20);
            // 
            // labelFTPUsername
            // 
            this.labelFTPUsername.AutoSize = true;
            this.labelFTPUsername.Location = new System.Drawing.Point(12, 43);
            this.labelFTPUsername.Name = "labelFTPUsername";
            this.labelFTPUsername.Text = "FTP Username:";
            // 
            // textBoxFTPUsername
            // 
            this.textBoxFTPUsername.Location = new System.Drawing.Point(120, 40);
            this.textBoxFTPUsername.Name = "textBoxFTPUsername";
            this.textBoxFTPUsername.Size = new System.Drawing.Size(260, 20);
            // 
            // labelFTPPassword
            // 
            this.labelFTPPassword.AutoSize = true;
            this.labelFTPPassword.Location = new System.Drawing.Point(12, 71);
            this.labelFTPPassword.Name = "labelFTPPassword";
            this.labelFTPPassword.Text = "FTP Password:";
            // 
            // textBoxFTPPassword
            // 
            this.textBoxFTPPassword.Location = new System.Drawing.Point(120, 68);
            this.textBoxFTPPassword.Name = "textBoxFTPPassword";
            this.textBoxFTPPassword.Size = new System.Drawing.Size(260, 20);
            this.textBoxFTPPassword.UseSystemPasswordChar = true;
            // 
            // labelFTPDirectory
            // 
            this.labelFTPDirectory.AutoSize = true;
            this.labelFTPDirectory.Location = new System.Drawing.Point(12, 99);
            this.labelFTPDirectory.Name = "labelFTPDirectory";
            this.labelFTPDirectory.Text = "FTP Directory:";
            // 
            // textBoxFTPDirectory
            // 
            this.textBoxFTPDirectory.Location = new System.Drawing.Point(120, 96);
            this.textBoxFTPDirectory.Name = "textBoxFTPDirectory";
            this.textBoxFTPDirectory.Size = new System.Drawing.Size(260, 20);
            // 
            // labelTemplateFile
            // 
            this.labelTemplateFile.AutoSize = true;
            this.labelTemplateFile.Location = new System.Drawing.Point(12, 127);
            this.labelTemplateFile.Name = "labelTemplateFile";
            this.labelTemplateFile.Text = "Template File:";
            // 
            // textBoxTemplateFile
            // 
            this.textBoxTemplateFile.Location = new System.Drawing.Point(120, 124);
            this.textBoxTemplateFile.Name = "textBoxTemplateFile";
            this.textBoxTemplateFile.Size = new System.Drawing.Size(230, 20);
            // 
            // buttonTemplateFile
            // 
            this.buttonTemplateFile.Location = new System.Drawing.Point(352, 124);
            this.buttonTemplateFile.Name = "buttonTemplateFile";
            this.buttonTemplateFile.Size = new System.Drawing.Size(28, 20);
            this.buttonTemplateFile.Text = "...";
            this.buttonTemplateFile.Click += new System.EventHandler(this.buttonTemplateFile_Click);
            // 
            // labelOutputFilename
            // 
            this.labelOutputFilename.AutoSize = true;
            this.labelOutputFilename.Location = new System.Drawing.Point(12, 155);
            this.labelOutputFilename.Name = "labelOutputFilename";
            this.labelOutputFilename.Text = "Output Filename:";
            // 
            // textBoxOutputFilename
            // 
            this.textBoxOutputFilename.Location = new System.Drawing.Point(120, 152);
            this.textBoxOutputFilename.Name = "textBoxOutputFilename";
            this.textBoxOutputFilename.Size = new System.Drawing.Size(260, 20);
            // 
            // labelDelayMS
            // 
            this.labelDelayMS.AutoSize = true;
            this.labelDelayMS.Location = new System.Drawing.Point(12, 183);
            this.labelDelayMS.Name = "labelDelayMS";
            this.labelDelayMS.Text = "Delay (ms):";
            // 
            // comboBoxDelayMS
            // 
            this.comboBoxDelayMS.Location = new System.Drawing.Point(120, 180);
            this.comboBoxDelayMS.Name = "comboBoxDelayMS";
            this.comboBoxDelayMS.Size = new System.Drawing.Size(260, 20);
            this.comboBoxDelayMS.Items.AddRange(new object[] { "0", "5000", "10000", "30000" });
            this.comboBoxDelayMS.Text = "0";
            // 
            // checkBoxAutoStart
            // 
            this.checkBoxAutoStart.AutoSize = true;
            this.checkBoxAutoStart.Location = new System.Drawing.Point(120, 208);
            this.checkBoxAutoStart.Name = "checkBoxAutoStart";
            this.checkBoxAutoStart.Text = "Start automatically with the server";
            // 
            // labelReplacement
            // 
            this.labelReplacement.AutoSize = true;
            this.labelReplacement.Location = new System.Drawing.Point(12, 236);
            this.labelReplacement.Name = "labelReplacement";
            this.labelReplacement.Text = "Template tags:";
            // 
            // richTextBoxReplacement
            // 
            this.richTextBoxReplacement.Location = new System.Drawing.Point(120, 236);
            this.richTextBoxReplacement.Name = "richTextBoxReplacement";
            this.richTextBoxReplacement.ReadOnly = true;
            this.richTextBoxReplacement.Size = new System.Drawing.Size(260, 80);
            // 
            // buttonOK
            // 
            this.buttonOK.DialogResult = System.Windows.Forms.DialogResult.OK;
            this.buttonOK.Location = new System.Drawing.Point(224, 326);
            this.buttonOK.Name = "buttonOK";
            this.buttonOK.Size = new System.Drawing.Size(75, 23);
            this.buttonOK.Text = "OK";
            // 
            // buttonCancel
            // 
            this.buttonCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.buttonCancel.Location = new System.Drawing.Point(305, 326);
            this.buttonCancel.Name = "buttonCancel";
            this.buttonCancel.Size = new System.Drawing.Size(75, 23);
            this.buttonCancel.Text = "Cancel";
            // 
            // NowPlayingWebExportPluginConfigDialog
            // 
            this.AcceptButton = this.buttonOK;
            this.CancelButton = this.buttonCancel;
            this.ClientSize = new System.Drawing.Size(394, 358);
            this.Controls.Add(this.labelFTPServer);
            this.Controls.Add(this.textBoxFTPServer);
            this.Controls.Add(this.labelFTPUsername);
            this.Controls.Add(this.textBoxFTPUsername);
            this.Controls.Add(this.labelFTPPassword);
            this.Controls.Add(this.textBoxFTPPassword);
            this.Controls.Add(this.labelFTPDirectory);
            this.Controls.Add(this.textBoxFTPDirectory);
            this.Controls.Add(this.labelTemplateFile);
            this.Controls.Add(this.textBoxTemplateFile);
            this.Controls.Add(this.labelOutputFilename);
            this.Controls.Add(this.textBoxOutputFilename);
            this.Controls.Add(this.labelDelayMS);
            this.Controls.Add(this.comboBoxDelayMS);
            this.Controls.Add(this.buttonTemplateFile);
            this.Controls.Add(this.checkBoxAutoStart);
            this.Controls.Add(this.labelReplacement);
            this.Controls.Add(this.richTextBoxReplacement);
            this.Controls.Add(this.buttonOK);
            this.Controls.Add(this.buttonCancel);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "NowPlayingWebExportPluginConfigDialog";
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
            this.Text = "Now Playing Web Export Plugin";
            this.Load += new System.EventHandler(this.NowPlayingWebExportPluginConfigDialog_Load);
            this.ResumeLayout(false);
            this.PerformLayout();
        }

        #endregion

        private System.Windows.Forms.Label labelFTPServer;
        private System.Windows.Forms.TextBox textBoxFTPServer;
        private System.Windows.Forms.Label labelFTPUsername;
        private System.Windows.Forms.TextBox textBoxFTPUsername;
        private System.Windows.Forms.Label labelFTPPassword;
        private System.Windows.Forms.TextBox textBoxFTPPassword;
        private System.Windows.Forms.Label labelFTPDirectory;
        private System.Windows.Forms.TextBox textBoxFTPDirectory;
        private System.Windows.Forms.Label labelTemplateFile;
        private System.Windows.Forms.TextBox textBoxTemplateFile;
        private System.Windows.Forms.Label labelOutputFilename;
        private System.Windows.Forms.TextBox textBoxOutputFilename;
        private System.Windows.Forms.Label labelDelayMS;
        private System.Windows.Forms.ComboBox comboBoxDelayMS;
        private System.Windows.Forms.Button buttonTemplateFile;
        private System.Windows.Forms.CheckBox checkBoxAutoStart;
        private System.Windows.Forms.Label labelReplacement;
        private System.Windows.Forms.RichTextBox richTextBoxReplacement;
        private System.Windows.Forms.Button buttonOK;
        private System.Windows.Forms.Button buttonCancel;
        private System.Windows.Forms.FolderBrowserDialog folderBrowserDialog1;
    }
}
