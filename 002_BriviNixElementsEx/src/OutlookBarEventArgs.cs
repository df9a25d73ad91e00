/*
 * Defines the event data and delegates that OutlookBar uses for panel and item changes and clicks.
 * The change arguments hold the previous and the new panel or item, fixed at construction and
 * exposed as read-only properties. The click delegates take mouse event data.
 */
using System;

namespace BriviNix.ElementsEx
{
	public class OutlookBarPanelChangedEventArgs : EventArgs
	{
		OutlookBarPanel _oldPanel;
		OutlookBarPanel _newPanel;
		public OutlookBarPanelChangedEventArgs(OutlookBarPanel oldPanel, OutlookBarPanel newPanel)
		{
			_oldPanel = oldPanel;
			_newPanel = newPanel;
		}
		public OutlookBarPanel OldPanel
		{
			get { return _oldPanel; }
		}
		
		public OutlookBarPanel NewPanel
		{
			get { return _newPanel; }
		}
	}

    public class OutlookBarItemChangedEventArgs : EventArgs
    {
        OutlookBarItem _oldItem;
        OutlookBarItem _newItem;
        public OutlookBarItemChangedEventArgs(OutlookBarItem oldItem, OutlookBarItem newItem)
        {
            _oldItem = oldItem;
            _newItem = newItem;
        }

        public OutlookBarItem OldItem
        {
            get { return _oldItem; }
        }

        public OutlookBarItem NewItem
        {
            get { return _newItem ; }
        }
    }

    /// <summary>
    /// The change handlers take the old/new argument types above, while the click handlers receive
    /// the mouse position and buttons instead.
    /// </summary>
    public delegate void OutlookBarPanelChangedEventHandler(object sender, OutlookBarPanelChangedEventArgs e);
    public delegate void OutlookBarItemChangedEventHandler(object sender, OutlookBarItemChangedEventArgs e);
    public delegate void OutlookBarItemClickEventHandler(object sender, System.Windows.Forms.MouseEventArgs e);
    public delegate void OutlookBarPanelClickEventHandler(object sender, System.Windows.Forms.MouseEventArgs e);
}
