/*
 * Leaves drawing and sizing to the application. PaintSelf asks the owning StatusBar to raise its
 * owner-draw event with the graphics, rectangle and panel, and uses the base painting when the
 * owner is not a StatusBar. SizeSelfToContents raises the owner-size event and takes whatever
 * width the handler writes back into the event's Rectangle.
 */
using System.Drawing;
using System.Windows.Forms;
using System.Drawing.Imaging;

namespace BriviNix.ElementsEx
{
	/// <summary>
	/// Summary description for OwnerDrawStatusPanel.
	/// </summary>
	public class OwnerDrawStatusPanel : BaseStatusPanel
	{
		public override void HideObjects(bool hide)
		{
		}

		internal override void PaintSelf(Rectangle r, Graphics g)
		{
			StatusBar sb ;
			if(Collection.Owner is StatusBar)
			{
				sb = Collection.Owner as StatusBar;
				sb.FireOwnerDrawPanel(new StatusPanelOwnerEventArgs(g,r,this));
			}
			else
			{
				base.PaintSelf(r,g);
			}
		}

		internal override void SizeSelfToContents()
		{
			Rectangle rect = new Rectangle(Left,Top,Width,Height);
			StatusBar sb =  Collection.Owner as StatusBar;
			if(sb != null)
			{
				using (Graphics g = sb.CreateGraphics())
				{
					StatusPanelOwnerEventArgs sarg = new StatusPanelOwnerEventArgs(g,rect,this);
					sb.FireOwnerSizePanel(sarg);
					Width = sarg.Rectangle.Width;
				}
			}

		}

		internal override void SetPanelObject()
		{
		}
	}
}
