/*
 * Typed wrappers over BaseCollection hold the panels and the items of an OutlookBar. Each Add
 * accepts only its own element type. It points the element's Collection back at this list, stores
 * it through the base list and then invalidates the owning bar so it repaints; any other object is
 * ignored and gets -1. Insert also sets Collection and invalidates. Both AddRange overloads go
 * through Add, so every element gets the same wiring. Remove, Contains, IndexOf and the indexer
 * forward to the base class.
 */
using System;
using System.ComponentModel;
using System.Resources;
using System.Windows.Forms;
using System.Drawing.Drawing2D;
using System.Drawing.Imaging;

namespace BriviNix.ElementsEx
{
	[Serializable]
    [System.ComponentModel.ToolboxItem(false)]
	public class OutlookBarPanelCollection : BaseCollection
	{

		#region Ctor
		public OutlookBarPanelCollection()
		{			
		}

		public OutlookBarPanelCollection(OutlookBar owner) : base(owner)
		{			
		}

		#endregion
   
		#region Add methods
		public override int Add (object value)
		{
			// Stays -1 when value is not an OutlookBarPanel, so a caller can tell the object was
			// skipped.
			int index = -1;
			if(value is OutlookBarPanel)
			{
				(value as OutlookBarPanel).Collection = this;
				// Collection is set before the base add; Insert below does the same two steps in
				// the other order.
				index = base.Add(value);
				if(Owner != null)
					(Owner as OutlookBar).Invalidate();
			}
			return index;
		}
		public void Insert(int index, OutlookBarPanel value)
		{
			base.Insert(index, value);
			value.Collection = this;
			if(Owner != null)
				(Owner as OutlookBar).Invalidate();
		}

		public void AddRange(OutlookBarPanel[] values)
		{
			foreach(OutlookBarPanel p in values)
				Add(p);
		}
		public override void AddRange(object[] values)
		{
			// Objects of other types are passed over with no error.
			foreach(object s in values)
				if(s is OutlookBarPanel)
					Add(s as OutlookBarPanel);
		}

		#endregion
		#region Remove methods
		public void Remove(OutlookBarPanel value)
		{
			base.Remove(value);
		}
		public override void Remove(object value)
		{
			if(value is OutlookBarPanel)
				base.Remove(value);
		}
		#endregion

		public bool Contains(OutlookBarPanel value)
		{
			return base.Contains(value);
		}
		public OutlookBarPanel this[int index]
		{
			// Out-of-range indexes give null through the base indexer, and an element that is not
			// an OutlookBarPanel also reads as null.
			get {return base[index] as OutlookBarPanel;}
		}

		public int IndexOf(OutlookBarPanel value)
		{
			return base.IndexOf(value);
		}
	}


	[Serializable]
    [System.ComponentModel.ToolboxItem(false)]
	public class OutlookBarItemCollection : BaseCollection
	{

		#region Ctor
		public OutlookBarItemCollection()
		{			
		}

		public OutlookBarItemCollection(OutlookBar owner) : base(owner)
		{			
		}

		#endregion
   
		#region Add methods
		public override int  Add (object value)
		{
			int index =  -1;
			if(value is OutlookBarItem)
			{
				(value as OutlookBarItem).Collection = this;
				index = base.Add(value);
			
				if(Owner != null)
				{
					// The cast result is checked here, so an owner that is not an OutlookBar is
					// left alone instead of invalidated.
					OutlookBar bar = Owner as OutlookBar;
					if(bar != null)
						bar.Invalidate();
				}
			}
			return index;
		}
		public void Insert(int index, OutlookBarItem value)
		{
			base.Insert(index, value);
			value.Collection = this;
			if(Owner != null)
				(Owner as OutlookBar).Invalidate();
		}

		public void AddRange(OutlookBarItem[] values)
		{
			foreach(OutlookBarItem p in values)
				Add(p);
		}
		public override void AddRange(object[] values)
		{
			foreach(object s in values)
				if(s is OutlookBarItem)
					Add(s as OutlookBarItem);
		}

		#endregion
		#region Remove methods
		public void Remove(OutlookBarItem value)
		{
			base.Remove(value);
		}
		public override void Remove(object value)
		{
			if(value is OutlookBarItem)
				base.Remove(value);
		}
		#endregion

		public bool Contains(OutlookBarItem value)
		{
			return base.Contains(value);
		}
		public OutlookBarItem this[int index]
		{
			get {return base[index] as OutlookBarItem;}
		}
		public int IndexOf(OutlookBarItem value)
		{
			return base.IndexOf(value);
		}
	}
}
