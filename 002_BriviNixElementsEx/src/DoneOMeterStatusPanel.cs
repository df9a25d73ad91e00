/*
 * Wraps a DoneOMeter control as a status panel. SetPanelObject creates it once, parented to the
 * owning StatusBar with no border and horizontal orientation, and each PaintSelf lays it over the
 * panel rectangle. The properties pass through to the meter. Until the meter exists, getters
 * return fixed fallbacks: -1 for numbers and base or fixed colours. The Value, Minimum and Maximum
 * setters then do nothing, while the colour, image and text-style setters still raise the
 * panel-changed event. AutoSize maps Contents to Spring, and SizeSelfToContents leaves the width
 * alone.
 */
using System.Drawing;
using System.Windows.Forms;
using System.ComponentModel;

namespace BriviNix.ElementsEx
{
	/// <summary>
	/// Summary description for DoneOMeterStatusPanel.
	/// </summary>
	public class DoneOMeterStatusPanel : BaseStatusPanel
	{
		/// <summary>
		/// Null until SetPanelObject runs with a StatusBar owner. PaintSelf uses it without a null
		/// check, so it must be created before the first paint.
		/// </summary>
		private DoneOMeter _doneOMeter;

		internal override void PaintSelf(Rectangle r, Graphics g)
		{
			base.PaintSelf(r, g);

			// With no border the meter fills r. With a border it is inset one pixel on each side,
			// so r of 100x20 at (10,2) gives a 98x18 meter at (11,3).
			if(BorderStyle == BorderStyle.None)
			{
				_doneOMeter.Height	= r.Height;
				_doneOMeter.Width	= r.Width;
				_doneOMeter.Top		= r.Top;
				_doneOMeter.Left	= r.Left;
			}
			else
			{
				_doneOMeter.Height	= r.Height - 2;
				_doneOMeter.Width	= r.Width  - 2;
				_doneOMeter.Top		= r.Top + 1;
				_doneOMeter.Left	= r.Left + 1;
			}
		}

		internal override void SizeSelfToContents()
		{
		}

		public override void HideObjects(bool hide)
		{
			if(_doneOMeter != null)
			{
				_doneOMeter.Visible = !hide;
			}
		}

		[Description("Determines whether the width of the panel is fixed, or adjustable based on the contents or the overall width of the Status Bar. Note: A setting of 'Contents' is invalid for ProgressBar and DoneOMeter panels.")]
		[Category("Appearance")]
		public override StatusBarPanelAutoSize AutoSize
		{
			get
			{
				return base.AutoSize;
			}
			set
			{
				// A value of Contents is stored as Spring, so reading AutoSize back after setting
				// Contents returns Spring.
				if(value == StatusBarPanelAutoSize.Contents)
				{
					base.AutoSize = StatusBarPanelAutoSize.Spring;
				}
				else
				{
					base.AutoSize = value;
				}
			}
		}

		[Description("The value of the DoneOMeter's Position in relation to its Minimum and Maximum values.")]
		[Category("DoneOMeter")]
		[DefaultValue(0)]
		public int Value
		{
			get
			{
				if(_doneOMeter != null)
				{
					return _doneOMeter.Value;
				}
				else
				{
					// -1 stands for "no meter yet"; Maximum and Minimum use the same value.
					return -1;
				}
			} 
			set
			{
				if(_doneOMeter != null)
				{
					// If the meter's setter throws, the change event is not raised.
					_doneOMeter.Value = value;
					FirePanelChangedEvent();
				}
			}	
		}

		[Description("The Maximum value of the DoneOMeter.")]
		[Category("DoneOMeter")]
		[DefaultValue(100)]
		public int Maximum
		{
			get
			{
				if(_doneOMeter != null)
				{
					return _doneOMeter.Maximum;
				}
				else
				{
					return -1;
				}
			} 
			set
			{
				if(_doneOMeter != null)
				{
					_doneOMeter.Maximum = value;
					FirePanelChangedEvent();
				}
			}	
		}

		[Description("The Minimum value of the DoneOMeter.")]
		[Category("DoneOMeter")]
		[DefaultValue(0)]
		public int Minimum
		{
			get
			{
				if(_doneOMeter != null)
				{
					return _doneOMeter.Minimum;
				}
				else
				{
					return -1;
				}
			} 
			set
			{
				if(_doneOMeter != null)
				{
					_doneOMeter.Minimum = value;
					FirePanelChangedEvent();
				}
			}	
		}

		[Description("The background color (Incomplete Area) of the DoneOMeter.")]
		[Category("DoneOMeter")]
		public Color BackgroundColor
		{
			get
			{
				if(_doneOMeter != null)
				{
					return _doneOMeter.BackColor;
				}
				else
				{
					// With no meter, the getter falls back to the panel's own BackColor.
					return base.BackColor;
				}
			} 
			set
			{
				if(_doneOMeter != null)
				{
					_doneOMeter.BackColor = value;
				}
				// Unlike Value, the event fires even when there is no meter to take the colour.
				FirePanelChangedEvent();
			}	
		}

		[Description("The completed color of the DoneOMeter.")]
		[Category("DoneOMeter")]
		public Color DoneColor
		{
			get
			{
				if(_doneOMeter != null)
				{
					return _doneOMeter.DoneColor;
				}
				else
				{
					// DoneColor also falls back to the panel's BackColor when there is no meter.
					return base.BackColor;
				}
			} 
			set
			{
				if(_doneOMeter != null)
				{
					_doneOMeter.DoneColor = value;
				}
				FirePanelChangedEvent();
			}	
		}

		[Description("The color of the completed area of the DoneOMeter.")]
		[Category("DoneOMeter")]
		public Color CompletedColor
		{
			get
			{
				if(_doneOMeter != null)
				{
					// CompletedColor reads and writes the meter's ForeColor and reports black when
					// there is no meter.
					return _doneOMeter.ForeColor;
				}
				else
				{
					return Color.Black;
				}
			} 
			set
			{
				if(_doneOMeter != null)
				{
					_doneOMeter.ForeColor = value;
				}	
				FirePanelChangedEvent();
			} 
		}

		[Description("The color of the text in the completed section of the DoneOMeter.")]
		[Category("DoneOMeter")]
		public Color ForeContrastingColor
		{
			get
			{
				if(_doneOMeter != null)
				{
					return _doneOMeter.ForeContrastingColor;
				}
				else
				{
					return base.ForeColor;
				}
			} 
			set
			{
				if(_doneOMeter != null)
				{
					_doneOMeter.ForeContrastingColor = value;
				}
				FirePanelChangedEvent();
			}	
		}

		[Description("The BackgroundImage displayed in the completed section of the DoneOMeter.")]
		[Category("DoneOMeter")]
		public override Image BackgroundImage
		{
			get
			{
				if(_doneOMeter != null)
				{
					return _doneOMeter.BackgroundImage;
				}
				else
				{
					return null;
				}
			} 
			set
			{
				if(_doneOMeter != null)
				{
					_doneOMeter.BackgroundImage = value;
				}
				FirePanelChangedEvent();
			}	
		}

		[Description("Determines how to display the BackgroundImage in the DoneOMeter.")]
		[Category("DoneOMeter")]
		public MeterImageStyle BackroundImageStyle
		{
			get
			{
				if(_doneOMeter != null)
				{
					return _doneOMeter.BackgroundImageStyle;
				}
				else
				{
					return MeterImageStyle.Stretch;
				}
			} 
			set
			{
				if(_doneOMeter != null)
				{
					_doneOMeter.BackgroundImageStyle = value;
				}	
				FirePanelChangedEvent();
			}	
		}

		[Description("Determines how to display the text in the DoneOMeter.")]
		[Category("DoneOMeter")]
		public MeterTextStyle TextStyle
		{
			get
			{
				if(_doneOMeter != null)
				{
					return _doneOMeter.TextStyle;
				}
				else
				{
					return MeterTextStyle.None;
				}
			} 
			set
			{
				if(_doneOMeter != null)
				{
					_doneOMeter.TextStyle = value;
				}	
				FirePanelChangedEvent();
			}	
		}

		internal override void SetPanelObject()
		{
			if(_doneOMeter == null)
			{
				// Only a StatusBar owner gets a meter. Once the meter exists, later calls change
				// nothing.
				if(Collection.Owner is StatusBar)
				{
					_doneOMeter	= new DoneOMeter();
					_doneOMeter.Parent = Collection.Owner as StatusBar;
					_doneOMeter.BorderStyle = BorderStyle.None;
					_doneOMeter.Orientation = MeterOrientation.Horizontal;
				}
			}
		}
	}
}
