/*
 * Shows the current date or time in the format chosen by DateTimeFormat. A one-second WinForms
 * Timer, started in SetPanelObject, raises the panel-changed event on each tick. Each PaintSelf
 * call rebuilds Text from DateTime.Now through SetText and draws it, centred vertically and
 * aligned without wrapping. Changing the format also raises the panel-changed event.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using System.ComponentModel;

namespace BriviNix.ElementsEx
{
	/// <summary>
	/// Summary description for DateTimeStatusPanel.
	/// </summary>
	public class DateTimeStatusPanel : BaseStatusPanel
	{
		private DateTimeFormat	_dateTimeFormat;
		/// <summary>
		/// Created disabled in the constructor, so it does not tick until SetPanelObject enables
		/// it.
		/// </summary>
		private Timer			_timer;

		public override void HideObjects(bool hide)
		{
		} 

		public DateTimeStatusPanel() : base()
		{
			_timer			= new Timer();
			_timer.Enabled	= false;
			_timer.Interval = 1000;
			_timer.Tick		+= new EventHandler(_timer_Tick);
			base.AutoSize	= StatusBarPanelAutoSize.Contents;
		}

		private void _timer_Tick(object sender, EventArgs e)
		{
			// This only raises the change event once a second; the shown text is recomputed only
			// when PaintSelf runs.
			FirePanelChangedEvent();
		}  

		[Category("DateTime")]
		[Description("Determines the formatting used on the DateTime panel.")]
		public DateTimeFormat DateTimeFormat
		{
			get
			{
				return _dateTimeFormat;
			}
			set
			{
				// Assigning the format already in use raises no event.
				if(_dateTimeFormat != value)
				{
					_dateTimeFormat = value;
					FirePanelChangedEvent();
				}
			}
		} 

		internal override void PaintSelf(Rectangle r, Graphics g)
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
				// Example: r.Height 20 and textHeight 15 give (20-15)/2+1 = 3, with integer
				// division dropping the half.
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


			// SetText runs on every paint, so the drawn text reflects the clock at draw time
			// rather than at the last tick.
			SetText();

			g.DrawString(Text,Font,new SolidBrush(ForeColor),textRect,stringFormat);
		}


		internal override void SizeSelfToContents()
		{
			Width = CanvasUtilities.TextWidth(Text,Font,this.CreateGraphics());
		}  

		private void SetText()
		{
			// A format that matches no case leaves Text as it was. DateTime joins the short date
			// and short time with a space. FileTime and FileTimeUtc give the Windows file-time
			// tick count as a decimal string, and OADate gives the OLE Automation date as a
			// double.
			switch(_dateTimeFormat)
			{
				case DateTimeFormat.DateTime:
				{
					Text = DateTime.Now.ToShortDateString() + " " + DateTime.Now.ToShortTimeString();
					return;
				}
				case DateTimeFormat.FileTime:
				{
					Text = DateTime.Now.ToFileTime().ToString();
					return;
				}
				case DateTimeFormat.FileTimeUtc:
				{
					Text = DateTime.Now.ToFileTimeUtc().ToString();
					return;
				}
				case DateTimeFormat.LongDateString:
				{
					Text = DateTime.Now.ToLongDateString();
					return;
				}	
				case DateTimeFormat.LongTimeString:
				{
					Text = DateTime.Now.ToLongTimeString();
					return;
				}
				case DateTimeFormat.OADate:
				{
					Text = DateTime.Now.ToOADate().ToString();
					return;
				}
				case DateTimeFormat.ShortDateString:
				{
					Text = DateTime.Now.ToShortDateString();
					return;
				}
				case DateTimeFormat.ShortTimeString:
				{
					Text = DateTime.Now.ToShortTimeString();
					return;
				}
				case DateTimeFormat.UniversalTime:
				{
					Text = DateTime.Now.ToUniversalTime().ToString();
					return;
				}
			} // switch( _dateTimeFormat)
		} 
		 
		internal override void SetPanelObject()
		{
			_timer.Enabled = true;
		}
	}
}
