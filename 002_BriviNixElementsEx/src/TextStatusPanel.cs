/*
 * Draws the panel's Text, centred vertically and aligned left, centre or right within the panel
 * without wrapping. It sizes the panel to the measured text width.
 */
using System.Drawing;
using System.Windows.Forms;
using BriviNix.ElementsEx.Bitmaps;

namespace BriviNix.ElementsEx
{
	/// <summary>
	/// Summary description for TextStatusPanel.
	/// </summary>
	public class TextStatusPanel : BaseStatusPanel
    {
        public override void HideObjects(bool hide)
		{
		}  	

		internal override void PaintSelf(System.Drawing.Rectangle r, System.Drawing.Graphics g)
		{
			base.PaintSelf(r, g);

			int textHeight = CanvasUtilities.TextHeight(Text,Font,g);
			int textWidth  = CanvasUtilities.TextWidth(Text,Font,g);

			int top	= r.Top;

			if(BorderStyle == BorderStyle.Groove || BorderStyle == BorderStyle.Ridge)
			{
				top++;
			}

			if(textHeight < r.Height) 
			{
				// Example: r.Height 20 and textHeight 13 give (20-13)/2+1 = 4, with integer
				// division dropping the half.
				top += ((r.Height - textHeight) / 2 )+ 1;
			}


			Rectangle textRect = r;
			textRect.Y = top;

			if(Alignment == HorizontalAlignment.Center)
			{
				// When the text is at least as wide as r, the full rectangle is kept and NoWrap
				// keeps the text on one line.
				if(textWidth < textRect.Width)
				{
					textRect.Width = textWidth;
					textRect.X += (r.Width - textWidth) / 2;
				}
			}
			else if(Alignment == HorizontalAlignment.Right)
			{
				if(textWidth < textRect.Width)
				{
					textRect.Width = textWidth;
					// Right alignment shifts X by all the spare width: r.Width 120 and textWidth
					// 70 start the text 50 pixels in.
					textRect.X += r.Width - textWidth;
				}
			}

			StringFormat	stringFormat	= new StringFormat();
			stringFormat.FormatFlags		|= StringFormatFlags.NoWrap;	

			using (SolidBrush brush = new SolidBrush(ForeColor))
				g.DrawString(Text,Font,brush,textRect,stringFormat);
			stringFormat.Dispose();
		}

		internal override void SizeSelfToContents()
		{
			Width = CanvasUtilities.TextWidth(Text,Font,this.CreateGraphics());
			// A groove or ridge border adds two pixels to the measured width, and MinWidth then
			// acts as a floor.
			if(BorderStyle == BorderStyle.Groove || BorderStyle == BorderStyle.Ridge)
			{
				Width += 2;
			}

			if(Width < MinWidth)
			{
				Width = MinWidth;
			}
		} 

		internal override void SetPanelObject()
		{	
		}
	}
}
