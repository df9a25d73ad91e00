/*
 * Hosts a Windows Forms Button inside a status panel: SetPanelObject creates it once, parented to
 * the owning StatusBar, and each PaintSelf moves and sizes it over the panel rectangle and copies
 * the panel text onto it. Clicks go to the owner's OnPanelButtonClicked, and HideObjects toggles
 * the button's visibility.
 */
using System;
using System.Drawing;
using System.Windows.Forms;

namespace BriviNix.ElementsEx
{
	/// <summary>
	/// Summary description for ButtonStatusPanel.
	/// </summary>
	public class ButtonStatusPanel : BaseStatusPanel
	{
		private System.Windows.Forms.Button _button;

		internal override void PaintSelf(Rectangle r, Graphics g)
		{
			base.PaintSelf(r, g);
			if(_button != null)
			{
				_button.Height = r.Height;
				_button.Width = r.Width ;
				_button.Top = r.Top+1;
				_button.Left = r.Left +1 ;	
				_button.Text = Text ;
			}	
		}

		internal override void SizeSelfToContents()
		{
			// Twelve pixels are added to the measured text, so text 60 pixels wide gives a
			// 72-pixel panel.
			Width = CanvasUtilities.TextWidth(Text,Font,this.CreateGraphics()) + 12;	
		}

		public override void HideObjects(bool hide)
		{
			if(_button != null)
			{
				_button.Visible = !hide;
			}
		}

		private void PanelButtonClick(object sender, EventArgs e)
		{
			if(Collection != null)
			{
				(Collection.Owner as StatusBar).OnPanelButtonClicked(this,e);
			}
		}

		internal override void SetPanelObject()
		{
			if(_button == null)
			{
				if(Collection.Owner != null)
				{
					_button = new Button();
					_button.Click +=new EventHandler(PanelButtonClick);
					_button.TabStop = false;
					_button.Parent = Collection.Owner as StatusBar;
				}
			}
		}
	}
}
