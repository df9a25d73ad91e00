using System;
using System.Collections;
using System.ComponentModel;
using System.Drawing.Design;
using System.Windows.Forms;

namespace BriviNix.ElementsEx
{
	public class ElementsEx
	{

		/// <summary>
		/// Const values are copied into calling assemblies when those assemblies are compiled.
		/// </summary>
		public const string ProductName	 = "Elements(Ex)";
		public const string CompanyName	 = "BriviNix";

		public ElementsEx()
		{
		}

		/// <summary>
		/// The product and the library's version, as the Version properties show them.
		/// </summary>
		internal static string VersionText
		{
			get { return String.Format("{0} {1}", ProductName, typeof(ElementsEx).Assembly.GetName().Version); }
		}
	}

	/// <summary>
	/// Border styles drawn by the library's controls.
	/// </summary>
	public enum BorderStyle
	{
		None,
		Raised,
		Sunken,
		Flat,
		Ridge,
		Groove
	}

	/// <summary>
	/// Base of the library's controls.
	/// </summary>
	public class ExBaseControl : Control
	{
		[Category("About"), Description("The product and version of the library.")]
		[Editor(typeof(Design.VersionEditor), typeof(UITypeEditor))]
		public string Version
		{
			get { return ElementsEx.VersionText; }
		}

		/// <summary>
		/// The nearest Form among the control's parents, or null.
		/// </summary>
		public Form FindImmediateForm()
		{
			return FindForm();
		}
	}

	/// <summary>
	/// Base of the library's components.
	/// </summary>
	public class ExBaseComponent : Component
	{
		[Category("About"), Description("The product and version of the library.")]
		[Editor(typeof(Design.VersionEditor), typeof(UITypeEditor))]
		public string Version
		{
			get { return ElementsEx.VersionText; }
		}
	}

	/// <summary>
	/// The list behind the library's collections: it knows its owner, can batch updates and
	/// tells of clearing and removing. An index outside the list gives null.
	/// </summary>
	[Serializable]
	public class BaseCollection : IList
	{
		private ArrayList _list = new ArrayList();
		private object _owner;
		private bool _batchUpdate;

		public event EventHandler OnClearing;
		public event EventHandler OnCleared;
		public event CollectionChangeEventHandler OnRemoving;
		public event CollectionChangeEventHandler OnRemoved;

		public BaseCollection()
		{
		}

		public BaseCollection(object owner)
		{
			_owner = owner;
		}

		[Browsable(false)]
		public object Owner
		{
			get { return _owner; }
			set { _owner = value; }
		}

		[Browsable(false)]
		public bool BatchUpdate
		{
			get { return _batchUpdate; }
			set { _batchUpdate = value; }
		}

		public int Count
		{
			get { return _list.Count; }
		}

		public object this[int index]
		{
			get { return (index < 0 || index >= _list.Count) ? null : _list[index]; }
		}

		object IList.this[int index]
		{
			get { return this[index]; }
			set { _list[index] = value; }
		}

		public virtual int Add(object value)
		{
			return _list.Add(value);
		}

		public virtual void AddRange(object[] values)
		{
			foreach (object value in values)
			{
				Add(value);
			}
		}

		public void Insert(int index, object value)
		{
			_list.Insert(index, value);
		}

		public virtual void Remove(object value)
		{
			CollectionChangeEventArgs e = new CollectionChangeEventArgs(CollectionChangeAction.Remove, value);
			if (OnRemoving != null)
			{
				OnRemoving(this, e);
			}
			_list.Remove(value);
			if (OnRemoved != null)
			{
				OnRemoved(this, e);
			}
		}

		public void RemoveAt(int index)
		{
			Remove(this[index]);
		}

		public virtual void Clear()
		{
			if (OnClearing != null)
			{
				OnClearing(this, EventArgs.Empty);
			}
			_list.Clear();
			if (OnCleared != null)
			{
				OnCleared(this, EventArgs.Empty);
			}
		}

		public int IndexOf(object value)
		{
			return _list.IndexOf(value);
		}

		public bool Contains(object value)
		{
			return _list.Contains(value);
		}

		public void CopyTo(Array array, int index)
		{
			_list.CopyTo(array, index);
		}

		public IEnumerator GetEnumerator()
		{
			return _list.GetEnumerator();
		}

		bool IList.IsReadOnly { get { return false; } }
		bool IList.IsFixedSize { get { return false; } }
		bool ICollection.IsSynchronized { get { return false; } }
		object ICollection.SyncRoot { get { return _list.SyncRoot; } }
	}
}
