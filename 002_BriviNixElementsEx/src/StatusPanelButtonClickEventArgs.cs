/*
 * Event data that carries a panel index, with the matching handler delegate, for button-click
 * notifications from a status panel.
 */
using System;

namespace BriviNix.ElementsEx
{
	/// <summary>
	/// Summary description for StatusPanelButtonClickEventArgs.
	/// </summary>
	public class StatusPanelButtonClickEventArgs : EventArgs
	{
		private int _panelIndex;

		public StatusPanelButtonClickEventArgs(int panelIndex)
		{
			_panelIndex = panelIndex;
		}

		public int PanelIndex{get{return _panelIndex;}}
	}

	public delegate void StatusPanelButtonClickEventHandler(object sender, StatusPanelButtonClickEventArgs e);
}
