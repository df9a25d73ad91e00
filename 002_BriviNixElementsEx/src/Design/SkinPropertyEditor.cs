/*
 * Edits a copy of a SkinInfo in a dialog. For each of four control states, the user picks an image
 * and, for every state except Active, a draw style. LoadSkinInfo stores the clone and selects the
 * first state, and it must run before the user works the form, because every handler reads
 * _skinData. Each handler changes _skinData and then calls UpdateScreen, which syncs the Enabled
 * box and hands off to one Set* method; that method shows the state's image and draw style,
 * falling back to another state's image when the state has none. SkinTypeConverter shows any value
 * as fixed text when converting to string.
 */
using System;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;

namespace BriviNix.ElementsEx.Design
{
	public class SkinPropertyEditor : System.Windows.Forms.Form
	{
		/// <summary>
		/// The member order differs from the comboState items: index 2 is ActiveMouseLeave and
		/// index 3 is InactiveMouseOver, so map an index only through ComboBoxToControlState and
		/// never by casting it.
		/// </summary>
		public enum ControlState
		{
			Active,
			Inactive,
			InactiveMouseOver,
			ActiveMouseLeave
		}

		/// <summary>
		/// Each member's position matches its item in comboDrawState, so casting a member to int
		/// gives a valid SelectedIndex.
		/// </summary>
		public enum DrawStyleState
		{
			None,
			DarkDark,
			Dark,
			Light,
			LightLight,
			DarkDarkGray,
			DarkGray,
			Gray,
			LightGray,
			LightLightGray
		}
		#region Designer generated code
	
		private System.Windows.Forms.Button btnClear;
		private System.Windows.Forms.Button btnOK;
		private System.Windows.Forms.Button btnCancel;
		private System.Windows.Forms.Button btnLoad;
		private System.Windows.Forms.Label lblDrawStyle;
		private System.Windows.Forms.PictureBox imgSkin;
		private System.Windows.Forms.ComboBox comboDrawState;
		private System.Windows.Forms.Label lblState;
		private System.Windows.Forms.CheckBox checkEnabled;
		private System.Windows.Forms.ComboBox comboState;
		private System.Windows.Forms.OpenFileDialog openFileDialog1;
		private System.Windows.Forms.Label labelImageSource;
		/// <summary>
		/// Required designer variable.
		/// </summary>
		private System.ComponentModel.Container components = null;

		private System.ComponentModel.ITypeDescriptorContext _context;
		/// <summary>
		/// Holds the object returned by skin.Clone() in LoadSkinInfo; it stays null until that
		/// method gets a non-null skin.
		/// </summary>
		private SkinInfo			_skinData;

		private void InitializeComponent()
		{ 
            System.Resources.ResourceManager resources = new System.Resources.ResourceManager(typeof(SkinPropertyEditor));
            this.imgSkin = new System.Windows.Forms.PictureBox();
            this.comboState = new System.Windows.Forms.ComboBox();
            this.btnLoad = new System.Windows.Forms.Button();
            this.btnClear = new System.Windows.Forms.Button();
            this.btnOK = new System.Windows.Forms.Button();
            this.btnCancel = new System.Windows.Forms.Button();
            this.comboDrawState = new System.Windows.Forms.ComboBox();
            this.lblDrawStyle = new System.Windows.Forms.Label();
            this.lblState = new System.Windows.Forms.Label();
            this.checkEnabled = new System.Windows.Forms.CheckBox();
            this.openFileDialog1 = new System.Windows.Forms.OpenFileDialog();
            this.labelImageSource = new System.Windows.Forms.Label();
            this.SuspendLayout();
            // 
            // imgSkin
            // 
            this.imgSkin.Anchor = (System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom)
                        | (System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right);
            this.imgSkin.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.imgSkin.Location = new System.Drawing.Point(8, 40);
            this.imgSkin.Name = "imgSkin";
            this.imgSkin.Size = new System.Drawing.Size(424, 176);
            this.imgSkin.TabIndex = 0;
            this.imgSkin.TabStop = false;
            // 
            // comboState
            // 
            this.comboState.Anchor = ((System.Windows.Forms.AnchorStyles) ((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
				| System.Windows.Forms.AnchorStyles.Right));
			this.comboState.DropDownStyle = ((System.Windows.Forms.ComboBoxStyle) (System.Windows.Forms.ComboBoxStyle.DropDownList));
			this.comboState.Items.AddRange(new object[] {
															 "Active",
															 "Inactive",
															 "Active - Mouse not over control",
															 "Inactive - Mouse over control"});
			this.comboState.Location = new System.Drawing.Point(104, 8);
			this.comboState.Name = "comboState";
			this.comboState.Size = new System.Drawing.Size(328, 21);
			this.comboState.TabIndex = 0;
			this.comboState.SelectedIndexChanged += new System.EventHandler(this.comboState_SelectedIndexChanged);
			// 
			// btnLoad
			// 
			this.btnLoad.Anchor = ((System.Windows.Forms.AnchorStyles) ((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
			this.btnLoad.Location = new System.Drawing.Point(440, 104);
			this.btnLoad.Name = "btnLoad";
			this.btnLoad.TabIndex = 3;
			this.btnLoad.Text = "Load image";
			this.btnLoad.Click += new System.EventHandler(this.btnLoad_Click);
			// 
			// btnClear
			// 
			this.btnClear.Anchor = ((System.Windows.Forms.AnchorStyles) ((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
			this.btnClear.Location = new System.Drawing.Point(440, 136);
			this.btnClear.Name = "btnClear";
			this.btnClear.TabIndex = 4;
			this.btnClear.Text = "Clear image";
			this.btnClear.Click += new System.EventHandler(this.btnClear_Click);
			// 
			// btnOK
			// 
			this.btnOK.Anchor = ((System.Windows.Forms.AnchorStyles) ((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
			this.btnOK.DialogResult = System.Windows.Forms.DialogResult.OK;
			this.btnOK.Location = new System.Drawing.Point(440, 40);
			this.btnOK.Name = "btnOK";
			this.btnOK.TabIndex = 1;
			this.btnOK.Text = "OK";
			// 
			// btnCancel
			// 
			this.btnCancel.Anchor = ((System.Windows.Forms.AnchorStyles) ((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
			this.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
			this.btnCancel.Location = new System.Drawing.Point(440, 72);
			this.btnCancel.Name = "btnCancel";
			this.btnCancel.TabIndex = 2;
			this.btnCancel.Text = "Cancel";
			// 
			// comboDrawState
			// 
			this.comboDrawState.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
			this.comboDrawState.DropDownStyle = ((System.Windows.Forms.ComboBoxStyle)(System.Windows.Forms.ComboBoxStyle.DropDownList));
			this.comboDrawState.Items.AddRange(new object[] {
															 "None",
															 "DarkDark",
															 "Dark",
															 "Light",
															 "LightLight",
															 "DarkDarkGray",
															 "DarkGray",
															 "Gray",
															 "LightGray",
															 "LightLightGray"});
			this.comboDrawState.Location = new System.Drawing.Point(208, 224);
			this.comboDrawState.Name = "comboDrawState";
			this.comboDrawState.Size = new System.Drawing.Size(176, 21);
			this.comboDrawState.TabIndex = 7;
			this.comboDrawState.SelectedIndexChanged += new System.EventHandler(this.comboDrawState_SelectedIndexChanged);
			// 
			// lblDrawStyle
			// 
			this.lblDrawStyle.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
			this.lblDrawStyle.Location = new System.Drawing.Point(128, 223);
			this.lblDrawStyle.Name = "lblDrawStyle";
			this.lblDrawStyle.Size = new System.Drawing.Size(72, 23);
			this.lblDrawStyle.TabIndex = 8;
			this.lblDrawStyle.Text = "Draw Style:";
			this.lblDrawStyle.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
			// 
			// lblState
			// 
			this.lblState.Location = new System.Drawing.Point(16, 7);
			this.lblState.Name = "lblState";
			this.lblState.Size = new System.Drawing.Size(80, 23);
			this.lblState.TabIndex = 9;
			this.lblState.Text = "Control state:";
			this.lblState.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
			// 
			// checkEnabled
			// 
			this.checkEnabled.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
			this.checkEnabled.Location = new System.Drawing.Point(8, 222);
			this.checkEnabled.Name = "checkEnabled";
			this.checkEnabled.TabIndex = 6;
			this.checkEnabled.Text = "Enabled";
			this.checkEnabled.CheckedChanged += new System.EventHandler(this.checkEnabled_CheckedChanged);
			// 
			// openFileDialog1
			// 
			this.openFileDialog1.Filter = "Image Files (*.bmp;*.jpg;*.gif;*.png)|*.bmp;*.jpg;*.gif;*.png|All files (*.*)|*.*";
			this.openFileDialog1.Title = "Select Image for Shaped Control";
			// 
			// labelImageSource
			// 
			this.labelImageSource.AutoSize = true;
			this.labelImageSource.BackColor = System.Drawing.Color.PaleGoldenrod;
			this.labelImageSource.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
			this.labelImageSource.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, ((System.Byte)(0)));
			this.labelImageSource.Location = new System.Drawing.Point(16, 48);
			this.labelImageSource.Name = "labelImageSource";
			this.labelImageSource.Size = new System.Drawing.Size(37, 19);
			this.labelImageSource.TabIndex = 10;
			this.labelImageSource.Text = "label1";
			this.labelImageSource.Visible = false;
			// 
			// SkinPropertyEditor
			// 
            this.AcceptButton = this.btnOK;
            this.AutoScaleBaseSize = new System.Drawing.Size(5, 13);
            this.CancelButton = this.btnCancel;
            this.ClientSize = new System.Drawing.Size(528, 261);
            this.Controls.Add(this.labelImageSource);
            this.Controls.Add(this.checkEnabled);
            this.Controls.Add(this.lblState);
            this.Controls.Add(this.lblDrawStyle);
            this.Controls.Add(this.comboDrawState);
            this.Controls.Add(this.btnCancel);
            this.Controls.Add(this.btnOK);
            this.Controls.Add(this.btnClear);
            this.Controls.Add(this.btnLoad);
            this.Controls.Add(this.comboState);
            this.Controls.Add(this.imgSkin);
            this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
            this.MinimumSize = new System.Drawing.Size(536, 288);
            this.Name = "SkinPropertyEditor";
            this.Text = "Select an image";
            this.ResumeLayout(false);
        }
		#endregion


		public SkinInfo SkinInfo
		{
			get
			{
				return _skinData;
			}
		}

		/// <summary>
		/// Raised while a Set* method writes comboDrawState.SelectedIndex, so the change handler
		/// doesn't write the shown value back into _skinData.
		/// </summary>
		private bool UpdatingDrawStyle;

		public SkinPropertyEditor()
		{
			//
			// Required for Windows Form Designer support
			//
			InitializeComponent();
		}

		public SkinPropertyEditor(System.ComponentModel.ITypeDescriptorContext context) : this()
		{
			_context = context;
		}
    
		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			if( disposing && components != null )
			{
				components.Dispose();
			}
			base.Dispose( disposing );
		}


		#region Control Events
	
		private void comboState_SelectedIndexChanged(object sender, System.EventArgs e)
		{
			UpdateScreen();
		}

		/// <summary>
		/// Active has no case here because its combo is disabled. Choosing a style for Inactive
		/// also fills InactiveMouseOver when that is None: picking Dark leaves both at Dark, but a
		/// mouse-over style that was already set is kept.
		/// </summary>
		private void comboDrawState_SelectedIndexChanged(object sender, System.EventArgs e)
		{
			if( UpdatingDrawStyle )
				return;

			switch( ComboBoxToControlState( comboState.SelectedIndex ) )
			{
				case ControlState.Inactive:
					_skinData.InactiveDrawStyle =  DrawStyleStateToDrawStyle( comboDrawState.SelectedIndex );
					if( _skinData.InactiveMouseOverDrawStyle == DrawStyle.None )
						_skinData.InactiveMouseOverDrawStyle = _skinData.InactiveDrawStyle;
					break;
				case ControlState.InactiveMouseOver:
					_skinData.InactiveMouseOverDrawStyle =  DrawStyleStateToDrawStyle( comboDrawState.SelectedIndex );
					break;
				case ControlState.ActiveMouseLeave:
					_skinData.ActiveMouseLeaveDrawStyle =  DrawStyleStateToDrawStyle( comboDrawState.SelectedIndex );
					break;
			}
			UpdateScreen();
		}

		private void checkEnabled_CheckedChanged(object sender, System.EventArgs e)
		{
			_skinData.Enabled = checkEnabled.Checked;
			UpdateScreen();
		}

		/// <summary>
		/// Only the selected state's image is replaced, and only when the file dialog returns OK;
		/// Cancel leaves it as it was.
		/// </summary>
		private void btnLoad_Click(object sender, System.EventArgs e)
		{
			try
			{
				switch( ComboBoxToControlState( comboState.SelectedIndex ) )
				{
					case ControlState.Active:
						if( openFileDialog1.ShowDialog() == DialogResult.OK )
						{
							_skinData.ActiveImage = Image.FromFile( openFileDialog1.FileName );
							// A loaded Active image switches the skin on.
							_skinData.Enabled = true;
						}
						break;
					case ControlState.Inactive:
						if( openFileDialog1.ShowDialog() == DialogResult.OK )
							_skinData.InactiveImage = Image.FromFile( openFileDialog1.FileName );
						break;
					case ControlState.InactiveMouseOver:
						if( openFileDialog1.ShowDialog() == DialogResult.OK )
							_skinData.InactiveMouseOverImage = Image.FromFile( openFileDialog1.FileName );
						break;
					case ControlState.ActiveMouseLeave:
						if( openFileDialog1.ShowDialog() == DialogResult.OK )
							_skinData.ActiveMouseLeaveImage = Image.FromFile( openFileDialog1.FileName );
						break;
				}
			}
			catch( Exception )
			{
				// The "All files" filter lets any file be picked; one that is no image changes nothing.
				MessageBox.Show( this, "'" + openFileDialog1.FileName + "' is not an image that can be loaded.", Text, MessageBoxButtons.OK, MessageBoxIcon.Error );
			}
			UpdateScreen();
		}

		/// <summary>
		/// Clearing the Active image makes the next UpdateScreen turn the skin off and disable the
		/// Enabled box.
		/// </summary>
		private void btnClear_Click(object sender, System.EventArgs e)
		{
			switch( ComboBoxToControlState( comboState.SelectedIndex ) )
			{
				case ControlState.Active:
					_skinData.ActiveImage = null;
					break;
				case ControlState.Inactive:
					_skinData.InactiveImage = null;
					break;
				case ControlState.InactiveMouseOver:
					_skinData.InactiveMouseOverImage = null;
					break;
				case ControlState.ActiveMouseLeave:
					_skinData.ActiveMouseLeaveImage = null;
					break;
			}	
			UpdateScreen();
		}
		#endregion

		/// <summary>
		/// Maps a comboState index to a state: 0 to Active, 1 to Inactive, 2 to ActiveMouseLeave, 3
		/// to InactiveMouseOver; -1 (nothing selected) and any other value give Active.
		/// </summary>
		protected ControlState ComboBoxToControlState( int comboBoxValue )
		{
			switch( comboBoxValue )
			{
				case 0:
					return ControlState.Active;
				case 1:
					return ControlState.Inactive;
				case 2:
					return ControlState.ActiveMouseLeave;
				case 3:
					return ControlState.InactiveMouseOver;
				default:
					return ControlState.Active;
			}
		}

		/// <summary>
		/// Hides the source label first so that only the Set* method just called can show it again.
		/// </summary>
		protected void UpdateScreen()
		{
			labelImageSource.Visible = false;
			// A skin with no Active image is forced off. Setting checkEnabled.Checked raises
			// CheckedChanged, which calls back into UpdateScreen once; on the second pass the
			// value already matches, so no further event fires.
			if( _skinData.ActiveImage == null)
			{
				checkEnabled.Checked = false;
				checkEnabled.Enabled = false;
				_skinData.Enabled = false;
			}
			else
			{
				checkEnabled.Enabled = true;
				checkEnabled.Checked = _skinData.Enabled;
			}
			switch( ComboBoxToControlState( comboState.SelectedIndex ) )
			{
				case ControlState.Active:
					SetActive();
					break;
				case ControlState.Inactive:
					SetInactive();
					break;
				case ControlState.InactiveMouseOver:
					SetInactiveMouseOver();
					break;
				case ControlState.ActiveMouseLeave:
					SetActiveMouseLeave();
					break;
			}
			// Follows the picture being shown, so a derived fallback image also enables the Clear
			// button.
			btnClear.Enabled = (imgSkin.Image != null);
		}

		/// <summary>
		/// A null skin is ignored and earlier data stays. Setting SelectedIndex raises the
		/// comboState handler only when the index changes, so the explicit UpdateScreen covers the
		/// case where it was already 0.
		/// </summary>
		public void LoadSkinInfo( SkinInfo skin )
		{
			if( skin == null )
				return;

			_skinData = (SkinInfo) skin.Clone();
			comboState.SelectedIndex = 0;
			UpdateScreen();
		}

		/// <summary>
		/// Unlisted values give the None position, 0.
		/// </summary>
		protected int DrawStyleToDrawStyleState( DrawStyle drawStyle )
		{
			switch( drawStyle )
			{
				case DrawStyle.None :
					return (int) DrawStyleState.None;
				case DrawStyle.DarkDark :
					return (int) DrawStyleState.DarkDark;
				case DrawStyle.Dark :
					return (int) DrawStyleState.Dark;
				case DrawStyle.Light :
					return (int) DrawStyleState.Light;
				case DrawStyle.LightLight :
					return (int) DrawStyleState.LightLight;
				case DrawStyle.DarkDarkGray :
					return (int) DrawStyleState.DarkDarkGray;
				case DrawStyle.DarkGray :
					return (int) DrawStyleState.DarkGray;
				case DrawStyle.Gray :
					return (int) DrawStyleState.Gray;
				case DrawStyle.LightGray :
					return (int) DrawStyleState.LightGray;
				case DrawStyle.LightLightGray :
					return (int) DrawStyleState.LightLightGray;
				default:
					return (int) DrawStyleState.None;
			}
		}

		/// <summary>
		/// Any index outside 0–9, including -1 for no selection, gives DrawStyle.None.
		/// </summary>
		protected DrawStyle DrawStyleStateToDrawStyle( int drawStyleState )
		{
			switch( drawStyleState )
			{
				case (int) DrawStyleState.None :
					return DrawStyle.None;
				case (int) DrawStyleState.DarkDark :
					return DrawStyle.DarkDark;
				case (int) DrawStyleState.Dark :
					return DrawStyle.Dark;
				case (int) DrawStyleState.Light :
					return DrawStyle.Light;
				case (int) DrawStyleState.LightLight :
					return DrawStyle.LightLight;
				case (int) DrawStyleState.DarkDarkGray :
					return DrawStyle.DarkDarkGray;
				case (int) DrawStyleState.DarkGray :
					return DrawStyle.DarkGray;
				case (int) DrawStyleState.Gray :
					return DrawStyle.Gray;
				case (int) DrawStyleState.LightGray :
					return DrawStyle.LightGray;
				case (int) DrawStyleState.LightLightGray :
					return DrawStyle.LightLightGray;
				default:
					return DrawStyle.None;
			}
		}

		/// <summary>
		/// Active has no draw style, so the combo is disabled and shows None. This write isn't
		/// guarded: if the index changes, the handler runs one extra UpdateScreen, which finds
		/// index 0 already set and stops.
		/// </summary>
		protected void SetActive()
		{
			comboDrawState.Enabled = false;
			imgSkin.Image = _skinData.ActiveImage;
			comboDrawState.SelectedIndex = 0;
		}

		protected void SetInactive()
		{
			comboDrawState.Enabled = true;
			imgSkin.Image = _skinData.InactiveImage;
			UpdatingDrawStyle = true;
			try
			{
				comboDrawState.SelectedIndex = DrawStyleToDrawStyleState( _skinData.InactiveDrawStyle );
			}
			finally
			{
				UpdatingDrawStyle = false;
			}

			// Without its own image, Inactive shows the Active image and labels it as derived.
			if( imgSkin.Image == null )
			{
				imgSkin.Image = _skinData.ActiveImage;
				labelImageSource.Text = "Derived from Active Image";
				labelImageSource.Visible = true;
			}
		}

		protected void SetInactiveMouseOver()
		{
			comboDrawState.Enabled = true;
			imgSkin.Image = _skinData.InactiveMouseOverImage;
			UpdatingDrawStyle = true;
			try
			{
				comboDrawState.SelectedIndex = DrawStyleToDrawStyleState( _skinData.InactiveMouseOverDrawStyle );
			}
			finally
			{
				UpdatingDrawStyle = false;
			}
			// Fallback order: the state's own image, then the Inactive image, then the Active
			// image. For example, with only an Active image set, the Inactive step leaves the
			// picture null, so the next block shows the Active image and its label.
			if( imgSkin.Image == null && _skinData.InactiveMouseOverImage == null)
			{
				imgSkin.Image = _skinData.InactiveImage;
				labelImageSource.Text = "Derived from Inactive Image";
				labelImageSource.Visible = true;
			}
			if( imgSkin.Image == null )
			{
				imgSkin.Image = _skinData.ActiveImage;
				labelImageSource.Text = "Derived from Active Image";
				labelImageSource.Visible = true;
			}
		}

		/// <summary>
		/// Works like SetInactive, but on the ActiveMouseLeave fields, and falls back directly to
		/// the Active image.
		/// </summary>
		protected void SetActiveMouseLeave()
		{
			comboDrawState.Enabled = true;
			imgSkin.Image = _skinData.ActiveMouseLeaveImage;
			UpdatingDrawStyle = true;
			try
			{
				comboDrawState.SelectedIndex = DrawStyleToDrawStyleState( _skinData.ActiveMouseLeaveDrawStyle );
			}
			finally
			{
				UpdatingDrawStyle = false;
			}
						
			if( imgSkin.Image == null )
			{
				imgSkin.Image = _skinData.ActiveImage;
				labelImageSource.Text = "Derived from Active Image";
				labelImageSource.Visible = true;
			}
		}
	}

	/// <summary>
	/// This type converter converts a SkinInfo to and from a string format.
	/// </summary>
	internal class SkinTypeConverter : TypeConverter 
	{
		public override bool CanConvertTo(ITypeDescriptorContext context, Type destinationType) 
		{
			if (destinationType == typeof(string)) 
			{
				return true;
			}

			return base.CanConvertTo(context, destinationType);
		}

		/// <summary>
		/// Every value, including null, becomes the same fixed text; other target types go to the
		/// base converter.
		/// </summary>
		public override object ConvertTo(ITypeDescriptorContext context, System.Globalization.CultureInfo culture, object value, Type destinationType) 
		{
			if (destinationType == typeof(string)) 
			{
				return "Skin information";
			}

			return base.ConvertTo(context, culture, value, destinationType);
		}
	}
}
