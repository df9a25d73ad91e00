/*
 * Hosts a Windows Forms ProgressBar inside a status panel. The constructor creates the bar and
 * clears the panel border, SetPanelObject parents the bar to the owning StatusBar, and each
 * PaintSelf places it over the panel rectangle. Minimum, Maximum and Value pass through to the bar
 * and raise the panel-changed event.
 */
using System.Drawing;
using System.Windows.Forms;
using System.ComponentModel;

namespace BriviNix.ElementsEx
{
	/// <summary>
	/// Summary description for ProgressBarStatusPanel.
	/// </summary>
	public class ProgressBarStatusPanel : BaseStatusPanel
	{
		private ProgressBar _progressBar;

		public ProgressBarStatusPanel()
		{
			_progressBar = new ProgressBar();
			BorderStyle = BorderStyle.None;
		}

		internal override void PaintSelf(Rectangle r, Graphics g)
		{
			base.PaintSelf(r, g);

			// The bar is one pixel wider and taller than r: r of 100x20 at (10,2) gives a 101x21
			// bar at (10,2).
			_progressBar.Height = r.Height + 1;
			_progressBar.Width  = r.Width  + 1;
			_progressBar.Top    = r.Top;
			_progressBar.Left   = r.Left;
		}

		internal override void SizeSelfToContents()
		{
		}

		public override void HideObjects(bool hide)
		{
			if(_progressBar != null)
			{
				_progressBar.Visible = !hide;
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
				if(value == StatusBarPanelAutoSize.Contents)
				{
					// Contents is stored as Spring, so reading AutoSize back after setting
					// Contents returns Spring.
					base.AutoSize = StatusBarPanelAutoSize.Spring;
				}
				else
				{
					base.AutoSize = value;
				}
			}
		}

		[Description("The maximum value of the ProgressBar.")]
		[Category("ProgressBar")]
		[DefaultValue(100)]
		public int Maximum
		{
			get
			{
				if(_progressBar != null)
				{
					return _progressBar.Maximum;
				}
				else
				{
					return -1;
				}
			} 
			set
			{
				if(_progressBar != null)
				{
					_progressBar.Maximum = value;
					FirePanelChangedEvent();
				}
			}	
		}

		[Description("The minimum value of the ProgressBar.")]
		[Category("ProgressBar")]
		[DefaultValue(0)]
		public int Minimum
		{
			get
			{
				if(_progressBar != null)
				{
					return _progressBar.Minimum;
				}
				else
				{
					return -1;
				}
			} 
			set
			{
				if(_progressBar != null)
				{
					_progressBar.Minimum = value;
					FirePanelChangedEvent();
				}
			}	
		}

		[Description("The ProgressBar's position in relation to its Minimum and Maximum values.")]
		[Category("ProgressBar")]
		[DefaultValue(0)]
		public int Value
		{
			get
			{
				if(_progressBar != null)
				{
					return _progressBar.Value;
				}
				else
				{
					return -1;
				}
			} 
			set
			{
				if(_progressBar != null)
				{
					// ProgressBar throws ArgumentOutOfRangeException for a value outside Minimum
					// to Maximum, and in that case the change event is not raised.
					_progressBar.Value = value;
					FirePanelChangedEvent();
				}
			}	
		}

		internal override void SetPanelObject()
		{
			if(_progressBar == null)
			{
				_progressBar = new ProgressBar();
			}

			// This runs on every call and reparents the bar each time. An owner that is not a
			// StatusBar gives a null parent, which detaches the bar.
			_progressBar.Parent = Collection.Owner as StatusBar;	
		}
	}
}
