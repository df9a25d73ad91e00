/*
 * An About dialog fills its title and caption at load time from the product name and the assembly
 * version, and its link labels pass fixed web and news addresses to the shell. Hovering over the
 * support panel shows a hidden panel that sits on top of it, and a 3000 ms timer hides that panel
 * again on its first tick. A property-grid type editor opens this dialog through the designer's
 * editor service and then returns the product's version text as the property value, whatever
 * happens in the dialog.
 */
using System;

namespace BriviNix.ElementsEx.Design
{
    internal class frmAbout : System.Windows.Forms.Form
    {
        public frmAbout()
        {
            InitializeComponent();
        }
        /// <summary>
        /// Only the explicit dispose path releases the components container, which owns the timer
        /// created with it. The finalizer path skips those managed objects.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing)
            {
                if (components != null)
                {
                    components.Dispose();
                }
            }
            base.Dispose(disposing);
        }
        private void InitializeComponent()
        {
            components = new System.ComponentModel.Container();
            System.Resources.ResourceManager resources = new System.Resources.ResourceManager(typeof(frmAbout));
            pictureBox = new System.Windows.Forms.PictureBox();
            labelTitle = new System.Windows.Forms.Label();
            lnkHomepage = new System.Windows.Forms.LinkLabel();
            lnkFreeUpdate = new System.Windows.Forms.LinkLabel();
            buttonOk = new System.Windows.Forms.Button();
            panel2 = new System.Windows.Forms.Panel();
            labelCopyright = new System.Windows.Forms.Label();
            panel1 = new System.Windows.Forms.Panel();
            linkElementsEX = new System.Windows.Forms.LinkLabel();
            labelSupport = new System.Windows.Forms.Label();
            labelSupport2 = new System.Windows.Forms.Label();
            lnkNewsgroups = new System.Windows.Forms.LinkLabel();
            pnlAbout = new System.Windows.Forms.Panel();
            label8 = new System.Windows.Forms.Label();
            label7 = new System.Windows.Forms.Label();
            label6 = new System.Windows.Forms.Label();
            label5 = new System.Windows.Forms.Label();
            label4 = new System.Windows.Forms.Label();
            label3 = new System.Windows.Forms.Label();
            label2 = new System.Windows.Forms.Label();
            label1 = new System.Windows.Forms.Label();
            tmrAbout = new System.Windows.Forms.Timer(components);
            panel1.SuspendLayout();
            pnlAbout.SuspendLayout();
            this.SuspendLayout();
            pictureBox.Image = ((System.Drawing.Image)(resources.GetObject("pictureBox.Image")));
            pictureBox.Location = new System.Drawing.Point(8, 16);
            pictureBox.Name = "pictureBox";
            pictureBox.Size = new System.Drawing.Size(160, 232);
            pictureBox.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage;
            pictureBox.TabIndex = 0;
            pictureBox.TabStop = false;
            pictureBox.Click += new System.EventHandler(pictureBox1_Click);
            labelTitle.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((System.Byte)(0)));
            labelTitle.Location = new System.Drawing.Point(180, 16);
            labelTitle.Name = "labelTitle";
            labelTitle.Size = new System.Drawing.Size(292, 16);
            labelTitle.TabIndex = 1;
            labelTitle.Text = "BriviNix Examples Library";
            lnkHomepage.LinkArea = new System.Windows.Forms.LinkArea(40, 31);
            lnkHomepage.Location = new System.Drawing.Point(184, 40);
            lnkHomepage.Name = "lnkHomepage";
            lnkHomepage.Size = new System.Drawing.Size(280, 32);
            lnkHomepage.TabIndex = 4;
            lnkHomepage.TabStop = true;
            lnkHomepage.Text = "Visit BriviNix on the Internet: http://www.widgetvendor.example";
            lnkHomepage.LinkClicked += new System.Windows.Forms.LinkLabelLinkClickedEventHandler(lnkHomepage_LinkClicked);
            lnkFreeUpdate.LinkArea = new System.Windows.Forms.LinkArea(70, 13);
            lnkFreeUpdate.Location = new System.Drawing.Point(184, 88);
            lnkFreeUpdate.Name = "lnkFreeUpdate";
            lnkFreeUpdate.Size = new System.Drawing.Size(280, 32);
            lnkFreeUpdate.TabIndex = 6;
            lnkFreeUpdate.TabStop = true;
            lnkFreeUpdate.Text = "Registered Users, stay up to date with patches to this product in the Update Cente" +
                "r";
            lnkFreeUpdate.LinkClicked += new System.Windows.Forms.LinkLabelLinkClickedEventHandler(lnkFreeUpdate_LinkClicked);
            buttonOk.DialogResult = System.Windows.Forms.DialogResult.OK;
            buttonOk.Location = new System.Drawing.Point(384, 288);
            buttonOk.Name = "buttonOk";
            buttonOk.TabIndex = 9;
            buttonOk.Text = "OK";
            panel2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            panel2.Location = new System.Drawing.Point(14, 272);
            panel2.Name = "panel2";
            panel2.Size = new System.Drawing.Size(450, 3);
            panel2.TabIndex = 11;
            labelCopyright.Location = new System.Drawing.Point(16, 293);
            labelCopyright.Name = "labelCopyright";
            labelCopyright.Size = new System.Drawing.Size(360, 19);
            labelCopyright.TabIndex = 12;
            labelCopyright.Text = "Copyright ©2003, BriviNix Inc. All Rights Reserved.";
            panel1.Controls.Add(linkElementsEX);
            panel1.Controls.Add(labelSupport);
            panel1.Controls.Add(labelSupport2);
            panel1.Controls.Add(lnkNewsgroups);
            panel1.Location = new System.Drawing.Point(176, 144);
            panel1.Name = "panel1";
            panel1.Size = new System.Drawing.Size(304, 96);
            panel1.TabIndex = 13;
            panel1.MouseHover += new System.EventHandler(panel1_MouseHover);
            linkElementsEX.AutoSize = true;
            linkElementsEX.LinkArea = new System.Windows.Forms.LinkArea(0, 54);
            linkElementsEX.Location = new System.Drawing.Point(8, 64);
            linkElementsEX.Name = "linkElementsEX";
            linkElementsEX.Size = new System.Drawing.Size(297, 16);
            linkElementsEX.TabIndex = 3;
            linkElementsEX.TabStop = true;
            linkElementsEX.Text = "news://news.widgetvendor.example/cs.public.elements-ex";
            linkElementsEX.LinkClicked += new System.Windows.Forms.LinkLabelLinkClickedEventHandler(linkElementsEX_LinkClicked);
            labelSupport.Location = new System.Drawing.Point(8, 8);
            labelSupport.Name = "labelSupport";
            labelSupport.Size = new System.Drawing.Size(216, 16);
            labelSupport.TabIndex = 2;
            labelSupport.Text = "BriviNix Online Support: ";
            labelSupport2.Location = new System.Drawing.Point(8, 48);
            labelSupport2.Name = "labelSupport2";
            labelSupport2.Size = new System.Drawing.Size(280, 16);
            labelSupport2.TabIndex = 1;
            labelSupport2.Text = "Support for this product is in the newsgroup: ";
            lnkNewsgroups.AutoSize = true;
            lnkNewsgroups.LinkArea = new System.Windows.Forms.LinkArea(0, 32);
            lnkNewsgroups.Location = new System.Drawing.Point(9, 24);
            lnkNewsgroups.Name = "lnkNewsgroups";
            lnkNewsgroups.Size = new System.Drawing.Size(187, 16);
            lnkNewsgroups.TabIndex = 0;
            lnkNewsgroups.TabStop = true;
            lnkNewsgroups.Text = "news://news.widgetvendor.example";
            lnkNewsgroups.LinkClicked += new System.Windows.Forms.LinkLabelLinkClickedEventHandler(lnkNewsgroups_LinkClicked);
            pnlAbout.Controls.Add(label8);
            pnlAbout.Controls.Add(label7);
            pnlAbout.Controls.Add(label6);
            pnlAbout.Controls.Add(label5);
            pnlAbout.Controls.Add(label4);
            pnlAbout.Controls.Add(label3);
            pnlAbout.Controls.Add(label2);
            pnlAbout.Controls.Add(label1);
            pnlAbout.Location = new System.Drawing.Point(168, 144);
            pnlAbout.Name = "pnlAbout";
            pnlAbout.Size = new System.Drawing.Size(312, 100);
            pnlAbout.TabIndex = 14;
            pnlAbout.Visible = false;
            label8.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((System.Byte)(0)));
            label8.ForeColor = System.Drawing.Color.Red;
            label8.Location = new System.Drawing.Point(80, 80);
            label8.Name = "label8";
            label8.Size = new System.Drawing.Size(112, 16);
            label8.TabIndex = 7;
            label8.Text = "\"Quality is our goal!\"";
            label7.ForeColor = System.Drawing.Color.Blue;
            label7.Location = new System.Drawing.Point(192, 56);
            label7.Name = "label7";
            label7.Size = new System.Drawing.Size(82, 17);
            label7.TabIndex = 6;
            label7.Text = "Avery Stone";
            label6.ForeColor = System.Drawing.Color.Blue;
            label6.Location = new System.Drawing.Point(192, 32);
            label6.Name = "label6";
            label6.TabIndex = 5;
            label6.Text = "Morgan Lane";
            label5.ForeColor = System.Drawing.Color.Blue;
            label5.Location = new System.Drawing.Point(96, 56);
            label5.Name = "label5";
            label5.Size = new System.Drawing.Size(82, 17);
            label5.TabIndex = 4;
            label5.Text = "Taylor Quinn";
            label4.ForeColor = System.Drawing.Color.Blue;
            label4.Location = new System.Drawing.Point(0, 56);
            label4.Name = "label4";
            label4.Size = new System.Drawing.Size(80, 23);
            label4.TabIndex = 3;
            label4.Text = "Riley Hart";
            label3.ForeColor = System.Drawing.Color.Blue;
            label3.Location = new System.Drawing.Point(96, 32);
            label3.Name = "label3";
            label3.TabIndex = 2;
            label3.Text = "Casey Brooks";
            label2.ForeColor = System.Drawing.Color.Blue;
            label2.Location = new System.Drawing.Point(0, 32);
            label2.Name = "label2";
            label2.TabIndex = 1;
            label2.Text = "Jordan Ellis";
            label1.ForeColor = System.Drawing.Color.Blue;
            label1.Location = new System.Drawing.Point(0, 8);
            label1.Name = "label1";
            label1.Size = new System.Drawing.Size(168, 16);
            label1.TabIndex = 0;
            label1.Text = "The BriviNix Team:";
            tmrAbout.Interval = 3000;
            tmrAbout.Tick += new System.EventHandler(timer1_Tick);
            this.AcceptButton = buttonOk;
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None;
            this.AutoScaleBaseSize = new System.Drawing.Size(5, 13);
            this.BackColor = System.Drawing.Color.White;
            this.CancelButton = buttonOk;
            this.CausesValidation = false;
            this.ClientSize = new System.Drawing.Size(490, 328);
            this.ControlBox = false;
            this.Controls.Add(pnlAbout);
            this.Controls.Add(panel1);
            this.Controls.Add(labelCopyright);
            this.Controls.Add(panel2);
            this.Controls.Add(buttonOk);
            this.Controls.Add(lnkFreeUpdate);
            this.Controls.Add(lnkHomepage);
            this.Controls.Add(labelTitle);
            this.Controls.Add(pictureBox);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "frmAbout";
            this.Opacity = 0.9;
            this.ShowInTaskbar = false;
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
            this.Text = "About";
            this.Load += new System.EventHandler(frmAbout_Load);
            panel1.ResumeLayout(false);
            pnlAbout.ResumeLayout(false);
            this.ResumeLayout(false);
        }
        private void pictureBox1_Click(object sender, System.EventArgs e)
        {
        }
        private void frmAbout_Load(object sender, System.EventArgs e)
        {
            labelTitle.Text = System.String.Format("{0} Version {1}", ElementsEx.ProductName, typeof(frmAbout).Assembly.GetName().Version);
            this.Text = "About " + ElementsEx.ProductName;
        }
        private void lnkFreeUpdate_LinkClicked(object sender, System.Windows.Forms.LinkLabelLinkClickedEventArgs e)
        {
            // Process.Start hands the address to the handler registered for its scheme rather than
            // launching a named program.
            System.Diagnostics.Process.Start("http://www.widgetvendor.example/updates.aspx");
        }
        private void lnkHomepage_LinkClicked(object sender, System.Windows.Forms.LinkLabelLinkClickedEventArgs e)
        {
            System.Diagnostics.Process.Start("http://www.widgetvendor.example/");
        }
        private void lnkNewsgroups_LinkClicked(object sender, System.Windows.Forms.LinkLabelLinkClickedEventArgs e)
        {
            System.Diagnostics.Process.Start("news://news.widgetvendor.example");
        }
        private void linkElementsEX_LinkClicked(object sender, System.Windows.Forms.LinkLabelLinkClickedEventArgs e)
        {
            System.Diagnostics.Process.Start("news://news.widgetvendor.example/cs.public.elements-ex");
        }
        /// <summary>
        /// pnlAbout covers most of panel1 and was added to the form's controls first, so it is on
        /// top in z-order and hides the support links while it is visible.
        /// </summary>
        private void panel1_MouseHover(object sender, System.EventArgs e)
        {
            pnlAbout.Visible = true;
            tmrAbout.Enabled = true;
        }
        /// <summary>
        /// Disabling the timer in its own handler makes it fire once, so the panel stays up for
        /// about three seconds after each hover.
        /// </summary>
        private void timer1_Tick(object sender, System.EventArgs e)
        {
            pnlAbout.Visible = false;
            tmrAbout.Enabled = false;
        }
        private System.Windows.Forms.LinkLabel lnkFreeUpdate;
        private System.Windows.Forms.Panel panel2;
        private System.Windows.Forms.Panel panel1;
        private System.Windows.Forms.LinkLabel lnkHomepage;
        private System.Windows.Forms.LinkLabel lnkNewsgroups;
        private System.Windows.Forms.PictureBox pictureBox;
        private System.Windows.Forms.Label labelTitle;
        private System.Windows.Forms.Button buttonOk;
        private System.Windows.Forms.Label labelCopyright;
        private System.Windows.Forms.Label labelSupport;
        private System.Windows.Forms.Label labelSupport2;
        private System.Windows.Forms.LinkLabel linkElementsEX;
        private System.Windows.Forms.Label label1;
        private System.Windows.Forms.Label label2;
        private System.Windows.Forms.Label label3;
        private System.Windows.Forms.Label label4;
        private System.Windows.Forms.Label label5;
        private System.Windows.Forms.Label label6;
        private System.Windows.Forms.Label label7;
        private System.Windows.Forms.Label label8;
        private System.Windows.Forms.Panel pnlAbout;
        private System.Windows.Forms.Timer tmrAbout;
        private System.ComponentModel.IContainer components;
    }
}

namespace BriviNix.ElementsEx.Design
{
    /// <summary>
    /// Exposes the About dialog as a modal editor for a property, so the property grid shows an
    /// ellipsis button for it.
    /// </summary>
    internal class VersionEditor : System.Drawing.Design.UITypeEditor
    {
        public VersionEditor()
        {
        }
        /// <summary>
        /// A null context or instance falls back to the base style. That style is None, so no
        /// button appears where there is no component.
        /// </summary>
        public override System.Drawing.Design.UITypeEditorEditStyle GetEditStyle(System.ComponentModel.ITypeDescriptorContext context)
        {
            if ((context != null) && (context.Instance != null))
            {
                return System.Drawing.Design.UITypeEditorEditStyle.Modal;
            }
            return base.GetEditStyle(context);
        }
        public override System.Object EditValue(System.ComponentModel.ITypeDescriptorContext context, System.IServiceProvider provider, System.Object value)
        {
            // If the context, instance, provider or editor service is missing, no dialog is shown,
            // but VersionText is still returned below and becomes the property value.
            if ((context != null) && (context.Instance != null) && (provider != null))
            {
                System.Windows.Forms.Design.IWindowsFormsEditorService editorService = (System.Windows.Forms.Design.IWindowsFormsEditorService)provider.GetService(typeof(System.Windows.Forms.Design.IWindowsFormsEditorService));
                if (editorService != null)
                {
                    // The using block disposes the form once ShowDialog returns, whichever way the
                    // dialog is closed.
                    using (frmAbout dialog = new frmAbout())
                        editorService.ShowDialog(dialog);
                }
            }
            return ElementsEx.VersionText;
        }
    }
}
