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

}
