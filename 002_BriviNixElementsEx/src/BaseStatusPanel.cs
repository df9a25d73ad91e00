/*
 * Abstract base for status-bar panels that are painted by their owning collection instead of by
 * the control's own paint handling. PaintSelf fills the rectangle it is given with the back colour
 * or background image and then draws the border, and derived panels draw their content on top.
 * Every appearance setter ends in FirePanelChangedEvent, which raises PanelChanged only while the
 * panel belongs to a collection that is not in a batch update. That lets a collection change many
 * properties and refresh once. Assigning Collection calls the derived SetPanelObject, and derived
 * classes also supply sizing to contents and hiding of hosted objects.
 */
using System;
using System.ComponentModel;
using System.Windows.Forms;
using System.Drawing;
using System.Drawing.Imaging;

namespace BriviNix.ElementsEx
{
	[Serializable()]
	[DefaultProperty("Text"),
	DefaultEvent("PropertyChanged"),
	ToolboxItem(false)]
	public abstract class BaseStatusPanel : Control
	{
		private StatusBarPanelAutoSize _PanelAutoSize = StatusBarPanelAutoSize.None;
		private HorizontalAlignment _HAlignment;
		private BorderStyle _borderStyle = BorderStyle.Sunken;
		/// <summary>
		/// Stored and reported through PanelChanged only; this class does not enforce it as a limit
		/// on Width.
		/// </summary>
		private int _MinWidth = 10;
		/// <summary>
		/// Owning collection; while it is null, PaintSelf draws nothing and FirePanelChangedEvent
		/// raises nothing.
		/// </summary>
		private BaseCollection _Collection;
		private BackgroundImageDrawStyle _bgImageDrawStyle;

		public event EventHandler PanelChanged;

		abstract internal void SizeSelfToContents();
		abstract internal void SetPanelObject();
		abstract public void HideObjects(bool hide);

		public BaseStatusPanel()
			: base()
		{
			Width = 100;
			FirePanelChangedEvent();
		}

		/// <summary>
		/// Paints into the caller's rectangle r, not the control's own bounds. Tile repeats the
		/// image with a texture brush, Normal draws it at natural size and centres it where r is
		/// larger, and any other style stretches the whole image to r. The border is drawn last so
		/// it sits over the background.
		/// </summary>
		internal virtual void PaintSelf(Rectangle r, Graphics g)
		{
			if (_Collection == null)
			{
				return;
			}

			// Don't bother drawing on the panel if it's too small to fit anything.
			if (r.Width < 5)
			{
				return;
			}

			// Paint the background
			if (BackgroundImage == null){
				using (SolidBrush brush = new SolidBrush(BackColor))
					g.FillRectangle(brush, r);
			} else if (_bgImageDrawStyle == BackgroundImageDrawStyle.Tile) {
				TextureBrush brush = new TextureBrush(BackgroundImage);
				g.FillRectangle(brush, r);
			} else if (_bgImageDrawStyle == BackgroundImageDrawStyle.Normal) {
				// Example for Normal: a 16x16 image in r = (0,0,100,20) gives x = (100-16)/2 = 42
				// and y = (20-16)/2 = 2, so the image is drawn at natural size at (42,2).
				Rectangle orgSize = new Rectangle(0, 0, BackgroundImage.Size.Width, BackgroundImage.Size.Height);
				if (orgSize.Width < r.Width || orgSize.Height < r.Height) {
					// center the image horiz and/or vert if the padded area is larger than the image
					int x = r.X;
					if (orgSize.Width < r.Width) {
						x += (r.Width - orgSize.Width) / 2;
					}
					int y = r.Y;
					if (orgSize.Height < r.Height) {
						y += (r.Height - orgSize.Height) / 2;
					} 
					g.DrawImage(BackgroundImage, new Rectangle(x,y,orgSize.Width, orgSize.Height), orgSize, GraphicsUnit.Pixel); 
				} else {
					// Reached only when the image is at least as wide and as tall as r, so the
					// whole image is scaled down into r.
					g.DrawImage(BackgroundImage, r, orgSize, GraphicsUnit.Pixel);
				}
			} else {
				g.DrawImage(BackgroundImage, r, new Rectangle(0, 0, BackgroundImage.Width, BackgroundImage.Height), GraphicsUnit.Pixel);
			}
			// Redraw the border
			CanvasUtilities.DrawBorder(g, ref r, _borderStyle);
		}

		/// <summary>
		/// Notifications are dropped, not queued, when there is no collection or a batch update is
		/// in progress. After a batch ends, the collection has to refresh on its own.
		/// </summary>
		public void FirePanelChangedEvent()
		{
			// Don't fire the PanelChanged event if this panel is not
			// attached to a collection
			if (_Collection == null) {return;}

			if(_Collection.BatchUpdate) {return;}
			if ( PanelChanged != null)
			{
				PanelChanged(this, new EventArgs());
			}
		}

		public override string ToString()
		{
			// Returns the control's Name, so any string conversion of the panel shows its name.
			return base.Name;
		}

		#region Properties
			protected internal BaseCollection Collection
		{
			get { return _Collection;}
			// The field is set before SetPanelObject runs, so the override already sees the new
			// collection.
			set {_Collection = value; SetPanelObject(); }
		}

		[Category("Appearance")] 
		[Description("Determines the minimum allowable width of the panel.")]
		public int MinWidth
		{
			get { return _MinWidth;  }
			set 
			{ 
				if(_MinWidth != value)
				{
					_MinWidth = value;
					FirePanelChangedEvent();
				}
			}
		}	

		[Category("Appearance")]
			public override string Text
		{
			get { return base.Text;  }
			set 
			{ 
				if(base.Text != value)
				{
					base.Text = value;
					FirePanelChangedEvent();
				}
			}
		}	

		/// <summary>
		/// Unlike Text, MinWidth and the other checked setters, BackColor, ForeColor,
		/// BackgroundImage and AutoSize notify even when the value is unchanged.
		/// </summary>
		public override Color BackColor
		{
			get { return base.BackColor;  }
			set 
			{ 
				base.BackColor = value;
				FirePanelChangedEvent();
			}
		}	

		public override Color ForeColor
		{
			get {return base.ForeColor;  }
			set 
			{ 
				base.ForeColor = value;
				FirePanelChangedEvent();
			}
		}	

		public override Image BackgroundImage
		{
			get { return base.BackgroundImage;  }
			set 
			{ 
				base.BackgroundImage = value;
				FirePanelChangedEvent();
			}
		}	

		[Category("Appearance")] 
		public BackgroundImageDrawStyle BackgroundImageStyle
		{
			get 
			{
				return _bgImageDrawStyle;
			}
			set 
			{
				if (_bgImageDrawStyle != value) {
					_bgImageDrawStyle = value;
					FirePanelChangedEvent();
				}
			}
		}


		[Category("Appearance")]
			public HorizontalAlignment Alignment
		{
			get { return _HAlignment;}
			set 
			{
				if(_HAlignment != value)
				{
					_HAlignment = value;
					FirePanelChangedEvent();
				}
			}
		}

		[Category("Appearance"),
		Description("Determines whether the width of the panel is fixed, or adjustable based on the contents " +
			 "or the overall width of the Status Bar. Note: A setting of 'Contents' is invalid for ProgressBar and DoneOMeter panels.")]
		public virtual StatusBarPanelAutoSize AutoSize
		{
			get { return _PanelAutoSize; }
			set 
			{ 
				_PanelAutoSize = value; 
				FirePanelChangedEvent();
			}
		}

		public string Name
		{
			get { return base.Name; }
			set { base.Name = value; }
		}

		[Category("Appearance"), Description("Determines the appearance of this panel's border. Available options are Raised, Sunken, and None."), DefaultValue(typeof(BorderStyle), "Sunken")]
		public BorderStyle BorderStyle
		{
			get { return _borderStyle; }
			set 
			{
				if (_borderStyle != value) {
					_borderStyle = value;
					FirePanelChangedEvent();
				}
			}
		}

		#endregion Properties
			
	}
}
