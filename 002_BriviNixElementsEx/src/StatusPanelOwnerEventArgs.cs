/*
 * Event data for owner drawing and owner sizing, carrying the graphics, the panel rectangle and
 * the panel. Rectangle can be set, so a size handler can return a new width, which
 * OwnerDrawStatusPanel reads back.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using System.Drawing.Imaging;

namespace BriviNix.ElementsEx
{
	/// <summary>
	/// Summary description for StatusPanelOwnerEventArgs.
	/// </summary>
	public class StatusPanelOwnerEventArgs : EventArgs
	{
		private BaseStatusPanel		_panel;
		private Graphics			_graphics;
		private Rectangle			_rectangle;

		public StatusPanelOwnerEventArgs
			(Graphics			graphics,
			Rectangle			rectangle,
			BaseStatusPanel	panel)
		{
			_panel		= panel;
			_graphics	= graphics;
			_rectangle	= rectangle;
		}

		public BaseStatusPanel Panel {get{return _panel;}set{_panel=value;}}

		public Graphics Graphics{get{return _graphics;}}

		public Rectangle Rectangle{get{return _rectangle;}set{_rectangle=value;}}

	}

	public delegate void StatusPanelOwnerEventHandler(StatusPanelOwnerEventArgs e);
}
