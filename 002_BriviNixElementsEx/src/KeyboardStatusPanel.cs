/*
 * Shows the Caps Lock, Num Lock and Scroll Lock states as three icons cut from one bitmap strip.
 * On every Application.Idle event it reads the toggle bits through user32 GetKeyState. It raises
 * the panel-changed event only when one of the three cached flags changes, and PaintSelf then
 * draws the on or off cell for each key. SetPanelObject loads the strip, fixes AutoSize to
 * Contents and subscribes to Idle; Dispose unsubscribes.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using System.Runtime.InteropServices;
using System.Drawing.Imaging;
using BriviNix.ElementsEx.Bitmaps;

namespace BriviNix.ElementsEx
{
	/// <summary>
	/// Summary description for KeyboardStatusPanel.
	/// </summary>
	public class KeyboardStatusPanel : ImageStatusPanel
	{
		/// <summary>
		/// States cached by the last idle poll; painting reads these, not the keyboard.
		/// </summary>
		private bool CapLock;
		private bool NumLock;
		private bool ScrollLock;

		/// <summary>
		/// Windows virtual-key codes for the three lock keys.
		/// </summary>
		private const int VK_NUMLOCK = 144;
		private const int VK_SCROLL  = 145;
		private const int VK_CAPITAL = 20;

		[DllImport("user32.dll", CharSet=CharSet.Auto, ExactSpelling=true)]
		public static extern short GetKeyState(int keyCode); 

		public void OnIdle(object sender, EventArgs e)
		{
			// the low bit is the lock's toggle; the high bit only says the key is held down
			bool cl = ((GetKeyState(VK_CAPITAL) & 1) != 0);
			bool nl = ((GetKeyState(VK_NUMLOCK) & 1) != 0);
			bool sl = ((GetKeyState(VK_SCROLL) & 1) != 0);
			// Changes are gathered so that several keys toggling between polls raise one event,
			// not up to three.
			bool firePanelChanged = false;

			if(sl != ScrollLock)
			{
				ScrollLock = sl;
				firePanelChanged = true;
			}
			if(nl != NumLock)
			{
				NumLock = nl;
				firePanelChanged = true;
			}
			if(cl != CapLock)
			{
				CapLock = cl;
				firePanelChanged = true;
			}

			if(firePanelChanged)
			{
				FirePanelChangedEvent();
			}

		}

		internal override void PaintSelf(Rectangle r, Graphics g)
		{
			// the key segments are cut from the image strip below, so the whole strip is not drawn
			PaintPanelBackground(r, g);

			int textHeight = CanvasUtilities.TextHeight(Text,Font,g);
			int textWidth  = CanvasUtilities.TextWidth(Text,Font,g);

			int top	= r.Top;

			if(BorderStyle == BorderStyle.Groove || BorderStyle == BorderStyle.Ridge)
			{
				top++;
			}

			if(textHeight < r.Height) 
			{
				top += ((r.Height - textHeight) / 2) + 1;
			}


			Rectangle textRect = r;
			textRect.Y = top;

			if(Alignment == HorizontalAlignment.Center)
			{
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
					textRect.X += r.Width - textWidth;
				}
			}

			StringFormat	stringFormat	= new StringFormat();
			stringFormat.FormatFlags		|= StringFormatFlags.NoWrap;

			Bitmap numbitmap, scrollbitmap, capbitmap;

			Rectangle numrect;
			// The strip holds six square cells, each Image.Height wide: caps on and off at cells 0
			// and 1, num at 2 and 3, scroll at 4 and 5. With a 16-pixel strip, Num Lock on takes x
			// 32 to 47.
			if(NumLock)
			{
				numrect   = new Rectangle(2 * this.Image.Height,0,Image.Height,Image.Height);
			}
			else
			{
				numrect   = new Rectangle(3 * this.Image.Height,0,Image.Height,Image.Height);
			}

			Rectangle caprect, scrollrect;
			if(CapLock)
			{
				caprect = new Rectangle(0,0,Image.Height,Image.Height);
			}
			else
			{
				caprect = new Rectangle(1 * this.Image.Height,0,Image.Height,Image.Height);
			}
			if(ScrollLock)
			{
				scrollrect   = new Rectangle(4 * this.Image.Height,0,Image.Height,Image.Height);
			}
			else
			{
				scrollrect   = new Rectangle(5 * this.Image.Height,0,Image.Height,Image.Height);
			}

			numbitmap = (this.Image as Bitmap).Clone(numrect,PixelFormat.Undefined);
			scrollbitmap = (this.Image as Bitmap).Clone(scrollrect,PixelFormat.Undefined);
			capbitmap = (this.Image as Bitmap).Clone(caprect,PixelFormat.Undefined);

			Rectangle checkRect = r;
			// When the icon fits, it is centred vertically: r.Height 22 and Image.Height 16 give Y
			// += (22+1-16)/2 = 3.
			if(Image.Height <= checkRect.Height)
			{
				checkRect.Y = checkRect.Y + ((checkRect.Height + 1 - Image.Height) / 2);
			}
	
			ImageAttributes ia = new ImageAttributes();
			// The bottom-left pixel of the num cell is used as the transparent colour for all
			// three icons.
			Color color = numbitmap.GetPixel(0,numbitmap.Height - 1);
			ia.SetColorKey( color, color );

			// The icons are drawn left to right as caps, num and scroll, each shifted one cell
			// width to the right.
			g.DrawImage(capbitmap,checkRect,0,0,checkRect.Width,checkRect.Height,GraphicsUnit.Pixel,ia);
			checkRect.X += Image.Height;
			g.DrawImage(numbitmap,checkRect,0,0,checkRect.Width,checkRect.Height,GraphicsUnit.Pixel,ia);
			checkRect.X += Image.Height;
			g.DrawImage(scrollbitmap,checkRect,0,0,checkRect.Width,checkRect.Height,GraphicsUnit.Pixel,ia);
		}

		internal override void SizeSelfToContents()
		{
			if(Image != null)
			{
				// Three cells plus five pixels, so a 16-pixel strip gives 53. Without an image the
				// width is 50. A groove or ridge border then adds 2, and MinWidth acts as a floor.
				Width = (Image.Height * 3 + 5);
			}
			else
			{
				Width = 50;
			}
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
			this.Image = Utilities.LoadBitmap("KbStatus.bmp");
			base.AutoSize = StatusBarPanelAutoSize.Contents;
			// Application.Idle is static, so this handler keeps the panel reachable until Dispose
			// removes it.
			Application.Idle			+= new EventHandler(OnIdle);
		}

		protected override void Dispose(bool disposing)
		{
			if (disposing)
				Application.Idle -= new EventHandler(OnIdle);
			base.Dispose(disposing);
		}
	}
}
