/*
 * Holds the panels of one StatusBar. Adding or inserting a panel sets its Collection
 * back-reference, hooks its PanelChanged event to the owner's OnPanelChanged and invalidates the
 * owner. Remove unhooks, hides and disposes the panel, while Clear only hides the panels. AddRange
 * keeps BatchUpdate set for the whole loop and resets it in a finally block even if an Add throws.
 */
using System;
using System.ComponentModel;

namespace BriviNix.ElementsEx
{
	/// <summary>
	/// Summary description for StatusPanelCollection.
	/// </summary>
	[Serializable]
	[ToolboxItem(false)]
	public class StatusPanelCollection : BaseCollection
	{
		public StatusPanelCollection(StatusBar owner)
		{
			Owner = owner;
		}

		public override int Add(object value)
		{
			int ret = -1;

			// An object that is not a panel is ignored, and -1 is returned.
			if(value is BaseStatusPanel)
			{
				ret = base.Add(value);
				(value as BaseStatusPanel).Collection = this;
				(value as BaseStatusPanel).PanelChanged	+= new EventHandler((Owner as StatusBar).OnPanelChanged);
				if(Owner != null)
				{
					(Owner as StatusBar).Invalidate();
				}
			}
			return ret;
		}

		public void AddRange(BaseStatusPanel[] values)
		{
            BatchUpdate = true;
            try 
            {
                foreach(BaseStatusPanel panel in values)
                {
                    Add(panel);
                }
            } 
            finally 
            {
                BatchUpdate = false;
            }
        }  

		public override void AddRange(object[] values) 
		{
			BatchUpdate = true;
			try 
			{
				foreach(object panel in values)
				{
					if(panel is BaseStatusPanel)
						Add(panel as BaseStatusPanel);
				}
			} 
			finally 
			{
				BatchUpdate = false;
			}

		}

		public void Remove(BaseStatusPanel value)
		{
			Remove((object)value);
		} 

		public override void Remove(object value)
		{
			// A new delegate for the same target and method compares equal to the one added, so
			// this removes the earlier subscription.
			base.Remove(value);
			(value as BaseStatusPanel).HideObjects(true);
			(value as BaseStatusPanel).PanelChanged -= new EventHandler((Owner as StatusBar).OnPanelChanged);
			(value as BaseStatusPanel).Dispose();
		}  

		public override void Clear()
		{
			// The panels are copied out before base.Clear so they can still be hidden afterwards.
			// They are not unhooked or disposed here.
			BaseStatusPanel[] panels = new BaseStatusPanel[Count];
			CopyTo(panels, 0);
			base.Clear();
			foreach(BaseStatusPanel panel in panels)
			{
				panel.HideObjects(true);
			}
		} 

		public void Insert(int index, BaseStatusPanel value)
		{
			base.Insert(index,value);
			value.Collection = this;
			value.PanelChanged += new EventHandler((Owner as StatusBar).OnPanelChanged);
			if(Owner != null)
			{
				(Owner as StatusBar).Invalidate();
			}
		} 

		public bool Contains(BaseStatusPanel value)
		{
			return base.Contains(value);
		}

		/// <summary>
		/// A read-only typed indexer that hides the base indexer.
		/// </summary>
		public new BaseStatusPanel this[int index] 
		{
			get
			{
				return base[index] as BaseStatusPanel;
			}
		}

		public int IndexOf(BaseStatusPanel value)
		{
			return base.IndexOf(value);
		}
	}
}
