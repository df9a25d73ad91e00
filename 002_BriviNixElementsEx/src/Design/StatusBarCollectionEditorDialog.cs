/*
 * Provides a modal editor for a status bar's panel collection, and edits that collection in place.
 * Each constructor copies the bar's current panels into a snapshot and keeps a reference to the
 * live collection. Every add, remove or reorder rewrites the list box and the live collection
 * together, so OK only has to close the form, while Cancel puts the snapshot back. Selecting a
 * list entry shows that panel in the property grid, and a property edit refreshes the list and
 * makes the panel raise its changed event. New panels come from the designer host when one was
 * supplied, and are constructed directly otherwise.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Collections;
using System.ComponentModel.Design;
using System.Windows.Forms;

namespace BriviNix.ElementsEx.Design
{
    public class StatusBarCollectionEditorDialog : Form
    {
        private Label label1;
        private Label lblProperties;
        private Button btnAdd;
        private Button btnRemove;
        private GroupBox gbBevel;
        private Button btnOK;
        private Button btnCancel;
        private PropertyGrid propGrid;
        private Button btnUp;
        private Button btnDown;
        private ComboBox comboPanelType;
        private ListBox lbPanels;

        /// <summary>
        /// Null when the one-argument constructor is used; CreateNewPanel and btnCancel_Click check
        /// it to choose between designer components and plain instances.
        /// </summary>
        private IDesignerHost _host;
        /// <summary>
        /// Required designer variable.
        /// </summary>
        private System.ComponentModel.Container components = null;
        /// <summary>
        /// The bar's own panel collection, not a copy, so every change made here shows on the bar
        /// at once.
        /// </summary>
        private StatusPanelCollection _collection;
        /// <summary>
        /// The panels in their order at construction time; Cancel uses it to restore the collection
        /// and to tell which panels were added during the session.
        /// </summary>
        private ArrayList _oldCollection;

        public StatusBarCollectionEditorDialog()
        {
            InitializeComponent();
        }

        /// <summary>
        /// Takes the snapshot before the live collection is referenced, so the snapshot holds the
        /// state from before editing.
        /// </summary>
        public StatusBarCollectionEditorDialog(StatusBar bar)
            : this()
        {
            _oldCollection = new ArrayList();
            for (int i = 0; i < bar.Panels.Count; i++)
                _oldCollection.Add(bar.Panels[i]);
            _collection = bar.Panels;
            DisplayCollection();
        }

        /// <summary>
        /// Sets _host after DisplayCollection, which is fine because DisplayCollection does not
        /// read it.
        /// </summary>
        public StatusBarCollectionEditorDialog(StatusBar bar, IDesignerHost host)
            : this()
        {
            _oldCollection = new ArrayList();
            for (int i = 0; i < bar.Panels.Count; i++)
                _oldCollection.Add(bar.Panels[i]);
            _collection = bar.Panels;
            DisplayCollection();
            _host = host;
        }

        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing)
                if (components != null)
                    components.Dispose();
            base.Dispose(disposing);
        }

        #region Windows Form Designer generated code

        /// <summary>
        /// Supplies the up and down button images and the form icon from the form's embedded
        /// resources.
        /// </summary>
        System.Resources.ResourceManager manager;

        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            manager=new System.Resources.ResourceManager(typeof(StatusBarCollectionEditorDialog));
            this.lbPanels = new System.Windows.Forms.ListBox();
            this.label1 = new System.Windows.Forms.Label();
            this.lblProperties = new System.Windows.Forms.Label();
            this.btnAdd = new System.Windows.Forms.Button();
            this.btnRemove = new System.Windows.Forms.Button();
            this.gbBevel = new System.Windows.Forms.GroupBox();
            this.btnOK = new System.Windows.Forms.Button();
            this.btnCancel = new System.Windows.Forms.Button();
            this.propGrid = new System.Windows.Forms.PropertyGrid();
            this.btnUp = new System.Windows.Forms.Button();
            this.btnDown = new System.Windows.Forms.Button();
            this.comboPanelType = new System.Windows.Forms.ComboBox();
            this.SuspendLayout();
            // 
            // lbPanels
            // 
            this.lbPanels.Location = new System.Drawing.Point(8, 24);
            this.lbPanels.Name = "lbPanels";
            this.lbPanels.Size = new System.Drawing.Size(200, 238);
            this.lbPanels.TabIndex = 0;
            this.lbPanels.SelectedIndexChanged += new System.EventHandler(this.lbMembers_SelectedIndexChanged);
            // 
            // label1
            // 
            this.label1.AutoSize = true;
            this.label1.Location = new System.Drawing.Point(8, 8);
            this.label1.Name = "label1";
            this.label1.Size = new System.Drawing.Size(42, 16);
            this.label1.TabIndex = 1;
            this.label1.Text = "Panels:";
            // 
            // lblProperties
            // 
            this.lblProperties.AutoSize = true;
            this.lblProperties.Location = new System.Drawing.Point(264, 8);
            this.lblProperties.Name = "lblProperties";
            this.lblProperties.Size = new System.Drawing.Size(59, 16);
            this.lblProperties.TabIndex = 2;
            this.lblProperties.Text = "Properties:";
            // 
            // btnAdd
            // 
            this.btnAdd.Location = new System.Drawing.Point(144, 272);
            this.btnAdd.Name = "btnAdd";
            this.btnAdd.Size = new System.Drawing.Size(64, 23);
            this.btnAdd.TabIndex = 2;
            this.btnAdd.Text = "Add";
            this.btnAdd.Click += new System.EventHandler(this.btnAdd_Click);
            // 
            // btnRemove
            // 
            this.btnRemove.Location = new System.Drawing.Point(144, 304);
            this.btnRemove.Name = "btnRemove";
            this.btnRemove.Size = new System.Drawing.Size(64, 23);
            this.btnRemove.TabIndex = 3;
            this.btnRemove.Text = "Remove";
            this.btnRemove.Click += new System.EventHandler(this.btnRemove_Click);
            // 
            // gbBevel
            // 
            this.gbBevel.Location = new System.Drawing.Point(8, 336);
            this.gbBevel.Name = "gbBevel";
            this.gbBevel.Size = new System.Drawing.Size(456, 3);
            this.gbBevel.TabIndex = 5;
            this.gbBevel.TabStop = false;
            this.gbBevel.Text = "groupBox1";
            // 
            // btnOK
            // 
            this.btnOK.Location = new System.Drawing.Point(312, 352);
            this.btnOK.Name = "btnOK";
            this.btnOK.TabIndex = 7;
            this.btnOK.Text = "OK";
            this.btnOK.Click += new System.EventHandler(this.btnOK_Click);
            // 
            // btnCancel
            // 
            this.btnCancel.Location = new System.Drawing.Point(392, 352);
            this.btnCancel.Name = "btnCancel";
            this.btnCancel.TabIndex = 8;
            this.btnCancel.Text = "Cancel";
            this.btnCancel.Click += new System.EventHandler(this.btnCancel_Click);
            // 
            // propGrid
            // 
            this.propGrid.CommandsVisibleIfAvailable = true;
            this.propGrid.HelpVisible = false;
            this.propGrid.LargeButtons = false;
            this.propGrid.LineColor = System.Drawing.SystemColors.ScrollBar;
            this.propGrid.Location = new System.Drawing.Point(264, 24);
            this.propGrid.Name = "propGrid";
            this.propGrid.Size = new System.Drawing.Size(200, 304);
            this.propGrid.TabIndex = 6;
            this.propGrid.Text = "propertyGrid1";
            this.propGrid.ViewBackColor = System.Drawing.SystemColors.Window;
            this.propGrid.ViewForeColor = System.Drawing.SystemColors.WindowText;
            this.propGrid.PropertyValueChanged += new System.Windows.Forms.PropertyValueChangedEventHandler(this.propGrid_PropertyValueChanged);
            // 
            // btnUp
            // 
            this.btnUp.Image = (Image)manager.GetObject("btnUp.Image");
            this.btnUp.Location = new System.Drawing.Point(222, 24);
            this.btnUp.Name = "btnUp";
            this.btnUp.Size = new System.Drawing.Size(28, 24);
            this.btnUp.TabIndex = 4;
            this.btnUp.Click += new System.EventHandler(this.btnUp_Click);
            // 
            // btnDown
            // 
            this.btnDown.Image = (Image)manager.GetObject("btnDown.Image");
            this.btnDown.Location = new System.Drawing.Point(222, 56);
            this.btnDown.Name = "btnDown";
            this.btnDown.Size = new System.Drawing.Size(28, 24);
            this.btnDown.TabIndex = 5;
            this.btnDown.Click += new System.EventHandler(this.btnDown_Click);
            // 
            // comboPanelType
            // 
            this.comboPanelType.Items.AddRange(new object[] {
                                                                "Button",
                                                                "Computer Name",
                                                                "Date Time",
                                                                "Done O Meter",
                                                                "Image",
                                                                "Owner Draw",
                                                                "Progress Bar",
                                                                "Text",
                                                                "User Name"});
            this.comboPanelType.Location = new System.Drawing.Point(8, 272);
            this.comboPanelType.Name = "comboPanelType";
            this.comboPanelType.Size = new System.Drawing.Size(128, 21);
            this.comboPanelType.TabIndex = 1;
            this.comboPanelType.Text = "Text";
            // 
            // CollectionEditorDialog
            // 
            this.AutoScaleBaseSize = new System.Drawing.Size(5, 13);
            this.ClientSize = new System.Drawing.Size(474, 383);
            this.Controls.Add(this.comboPanelType);
            this.Controls.Add(this.btnDown);
            this.Controls.Add(this.btnUp);
            this.Controls.Add(this.propGrid);
            this.Controls.Add(this.btnCancel);
            this.Controls.Add(this.btnOK);
            this.Controls.Add(this.gbBevel);
            this.Controls.Add(this.btnRemove);
            this.Controls.Add(this.btnAdd);
            this.Controls.Add(this.lblProperties);
            this.Controls.Add(this.label1);
            this.Controls.Add(this.lbPanels);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.Icon = (Icon)manager.GetObject("$this.Icon");
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "StatusBarCollectionEditorDialog";
            this.ShowInTaskbar = false;
            this.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide;
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
            this.Text = "Status Bar Panels Editor";
            this.Load += new System.EventHandler(this.CollectionEditorDialog_Load);
            this.ResumeLayout(false);

        }
        #endregion

        /// <summary>
        /// Remove, Up and Down are enabled only while a list entry is selected; it is called on
        /// Load and on every selection change.
        /// </summary>
        protected void SetCtrlStates()
        {
            btnRemove.Enabled = (lbPanels.SelectedItem != null);
            btnUp.Enabled = btnRemove.Enabled;
            btnDown.Enabled = btnRemove.Enabled;
        }

        /// <summary>
        /// Selecting the new entry raises SelectedIndexChanged, which puts the new panel into the
        /// property grid and enables the buttons.
        /// </summary>
        private void btnAdd_Click(object sender, System.EventArgs e)
        {
            //Get Panel To Add
            BaseStatusPanel panel = CreateNewPanel(comboPanelType.Text);
            _collection.Add(panel);
            lbPanels.Items.Add(panel);
            lbPanels.SelectedIndex = lbPanels.Items.IndexOf(panel);
        }

        /// <summary>
        /// Maps the combo box's display text to a panel type by exact string comparison, and falls
        /// back to a text panel for any other string, including text the user types in. With a
        /// host, CreateComponent creates the panel as a component on the design surface; without
        /// one it is a plain object.
        /// </summary>
        private BaseStatusPanel CreateNewPanel(string panelType)
        {
            BaseStatusPanel panel;
            if (panelType == "Text")
            {
                if (_host != null)
                    panel = (TextStatusPanel)_host.CreateComponent(typeof(TextStatusPanel));
                else
                    panel = new TextStatusPanel();
            }
            else if (panelType == "Owner Draw")
            {
                if (_host != null)
                    panel = (OwnerDrawStatusPanel)_host.CreateComponent(typeof(OwnerDrawStatusPanel));
                else
                    panel = new OwnerDrawStatusPanel();
                // Only the owner-draw panel gets an explicit AutoSize, set to fit its contents.
                panel.AutoSize = StatusBarPanelAutoSize.Contents;
            }
            else if (panelType == "Button")
            {
                if (_host != null)
                    panel = (ButtonStatusPanel)_host.CreateComponent(typeof(ButtonStatusPanel));
                else
                    panel = new ButtonStatusPanel();
            }
            else if (panelType == "Progress Bar")
            {
                if (_host != null)
                    panel = (ProgressBarStatusPanel)_host.CreateComponent(typeof(ProgressBarStatusPanel));
                else
                    panel = new ProgressBarStatusPanel();
            }
            else if (panelType == "Date Time")
            {
                if (_host != null)
                    panel = (DateTimeStatusPanel)_host.CreateComponent(typeof(DateTimeStatusPanel));
                else
                    panel = new DateTimeStatusPanel();
            }
            else if (panelType == "Image")
            {
                if (_host != null)
                    panel = (ImageStatusPanel)_host.CreateComponent(typeof(ImageStatusPanel));
                else
                    panel = new ImageStatusPanel();
            }
            else if (panelType == "User Name")
            {
                if (_host != null)
                    panel = (UserNameStatusPanel)_host.CreateComponent(typeof(UserNameStatusPanel));
                else
                    panel = new UserNameStatusPanel();
            }
            else if (panelType == "Computer Name")
            {
                if (_host != null)
                    panel = (ComputerNameStatusPanel)_host.CreateComponent(typeof(ComputerNameStatusPanel));
                else
                    panel = new ComputerNameStatusPanel();
            }
            else if (panelType == "Done O Meter")
            {
                if (_host != null)
                    panel = (DoneOMeterStatusPanel)_host.CreateComponent(typeof(DoneOMeterStatusPanel));
                else
                    panel = new DoneOMeterStatusPanel();
            }
            else
            {
                if (_host != null)
                    panel = (TextStatusPanel)_host.CreateComponent(typeof(TextStatusPanel));
                else
                    panel = new TextStatusPanel();
            }
            return panel;
        }

        /// <summary>
        /// Index 7 in the combo list is "Text", so a text panel is the default type for Add.
        /// </summary>
        private void CollectionEditorDialog_Load(object sender, System.EventArgs e)
        {
            comboPanelType.SelectedIndex = 7;
            SetCtrlStates();
        }

        /// <summary>
        /// The list items are the panel objects themselves, so the selected item can go straight
        /// into the property grid.
        /// </summary>
        private void lbMembers_SelectedIndexChanged(object sender, System.EventArgs e)
        {
            propGrid.SelectedObject = lbPanels.SelectedItem;
            SetCtrlStates();
        }

        /// <summary>
        /// Rebuilds both the list and the live collection from a copy of the list items, minus the
        /// removed entry, which keeps the two in the same order.
        /// </summary>
        private void btnRemove_Click(object sender, System.EventArgs e)
        {
            if (lbPanels.SelectedIndex > -1)
            {
                ArrayList items = new ArrayList();
                int i;
                for (i = 0; i < lbPanels.Items.Count; i++)
                    items.Add(lbPanels.Items[i]);
                int index = lbPanels.SelectedIndex;
                // The index is kept so that a neighbour of the removed entry can be selected
                // afterwards.
                items.RemoveAt(index);
                lbPanels.Items.Clear();

                // The live collection is cleared and refilled rather than removed from, so it ends
                // up matching the list exactly.
                _collection.Clear();
                for (i = 0; i < items.Count; i++)
                {
                    lbPanels.Items.Add(items[i]);
                    _collection.Add(items[i]);
                }

                if (lbPanels.Items.Count == 0)
                {
                    propGrid.SelectedObject = null;
                }
                else
                {
                    // The same index is reselected if it still exists, otherwise the new last
                    // entry; for example, removing index 2 of three panels leaves two and selects
                    // index 1.
                    if (index < lbPanels.Items.Count)
                        lbPanels.SelectedIndex = index;
                    else
                        lbPanels.SelectedIndex = lbPanels.Items.Count - 1;
                }
            }
        }

        /// <summary>
        /// Reloads the list from the live collection and restores the previous selection index, or
        /// selects the first entry when nothing was selected and the list is not empty.
        /// </summary>
        private void DisplayCollection()
        {
            int idx = lbPanels.SelectedIndex;
            lbPanels.Items.Clear();
            foreach (BaseStatusPanel grp in _collection)
            {
                lbPanels.Items.Add(grp);
            }
            if (idx > -1)
            {
                lbPanels.SelectedIndex = idx;
            }
            else
            {
                if (lbPanels.Items.Count > 0)
                {
                    lbPanels.SelectedIndex = 0;
                }
            }
        }

        /// <summary>
        /// Reloading the list lets an entry's display text follow the edited property; the panel
        /// then raises its changed event.
        /// </summary>
        private void propGrid_PropertyValueChanged(object s, System.Windows.Forms.PropertyValueChangedEventArgs e)
        {
            DisplayCollection();
            (propGrid.SelectedObject as BaseStatusPanel).FirePanelChangedEvent();
        }

        /// <summary>
        /// Changes have already been applied to the bar's collection, so OK only closes the form.
        /// </summary>
        private void btnOK_Click(object sender, System.EventArgs e)
        {
            Close();
        }

        private void btnCancel_Click(object sender, System.EventArgs e)
        {
            // panels made as designer components while editing leave the design surface again
            if (_host != null)
                foreach (object panel in _collection)
                    if (!_oldCollection.Contains(panel))
                        _host.DestroyComponent((IComponent)panel);
            // The restore runs after the destroy loop, because that loop needs the edited
            // collection to find which panels were new.
            _collection.Clear();
            for (int i = 0; i < _oldCollection.Count; i++)
                _collection.Add(_oldCollection[i]);
            Close();
        }

        /// <summary>
        /// The first entry cannot move up, so index 0 and -1 are ignored; the list and the live
        /// collection are rebuilt in the new order.
        /// </summary>
        private void btnUp_Click(object sender, System.EventArgs e)
        {
            if (lbPanels.SelectedIndex > 0)
            {
                ArrayList items = new ArrayList();
                int i;
                for (i = 0; i < lbPanels.Items.Count; i++)
                    items.Add(lbPanels.Items[i]);
                int index = lbPanels.SelectedIndex;
                object obja = items[index];
                items.RemoveAt(index);
                // Removing and then inserting at index - 1 swaps the entry with the one above; for
                // example, the entry at 2 moves to 1 and the one at 1 moves to 2.
                items.Insert(index - 1, obja);
                lbPanels.Items.Clear();

                _collection.Clear();
                for (i = 0; i < items.Count; i++)
                {
                    lbPanels.Items.Add(items[i]);
                    _collection.Add(items[i]);
                }

                // Keeps the moved panel selected, so repeated clicks keep moving it.
                lbPanels.SelectedIndex = index - 1;
            }
        }

        /// <summary>
        /// The mirror of btnUp_Click: it moves the selected entry one place down and rebuilds the
        /// list and the collection.
        /// </summary>
        private void btnDown_Click(object sender, System.EventArgs e)
        {
            // The last entry cannot move down; this check alone does not exclude index -1, so
            // callers rely on the button being disabled when nothing is selected.
            if (lbPanels.SelectedIndex < lbPanels.Items.Count - 1)
            {
                ArrayList items = new ArrayList();
                int i;
                for (i = 0; i < lbPanels.Items.Count; i++)
                    items.Add(lbPanels.Items[i]);
                int index = lbPanels.SelectedIndex;
                object obja = items[index];
                items.RemoveAt(index);
                items.Insert(index + 1, obja);
                lbPanels.Items.Clear();

                _collection.Clear();
                for (i = 0; i < items.Count; i++)
                {
                    lbPanels.Items.Add(items[i]);
                    _collection.Add(items[i]);
                 }

                lbPanels.SelectedIndex = index + 1;
            }
        }
    }
}
