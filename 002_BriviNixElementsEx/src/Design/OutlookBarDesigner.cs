/*
 * Adds design-time support to OutlookBar. Two verbs, Add Panel and Add Item, create components
 * through the designer host, add them to the bar's collections and raise a component change so the
 * designer records them. The change service is subscribed in Initialize and released in Dispose.
 * ComponentChanged enables Add Item only while the bar has panels. ComponentRemoving destroys the
 * bar's items, then its panels, when the bar itself is deleted. WndProc lets a click on a panel
 * button select that panel on the design surface.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using System.Windows.Forms.Design;
using System.ComponentModel.Design;
using System.Design;

namespace BriviNix.ElementsEx.Design
{
	public class OutlookBarDesigner : ControlDesigner
	{
		private DesignerVerb _addPanel;
		private DesignerVerb _addItem;
		private DesignerVerbCollection _verbCollection;

        #region constructors, initializers, destructor
        public OutlookBarDesigner() : base()
		{
			// Both verbs are kept in fields so ComponentChanged can toggle Add Item later.
			_addPanel = new DesignerVerb("Add Panel", new EventHandler(onNewPanel));
			_addItem = new DesignerVerb("Add Item", new EventHandler(onNewItem));
			DesignerVerb[] verbs = new DesignerVerb[] {_addPanel, _addItem};
			_verbCollection = new DesignerVerbCollection(verbs);			
		}

		public override void Initialize(System.ComponentModel.IComponent component)
		{
			base.Initialize (component);
			IComponentChangeService ccs = (IComponentChangeService)GetService(typeof(IComponentChangeService));
			ccs.ComponentRemoving += new ComponentEventHandler(ComponentRemoving);
			ccs.ComponentChanged += new ComponentChangedEventHandler(ComponentChanged);
			
		}

		protected override void Dispose(bool disposing)
		{
			IComponentChangeService ccs = GetService(typeof(IComponentChangeService)) as IComponentChangeService;
			if (ccs != null)
			{ 
				// Fresh delegates still unsubscribe the handlers added in Initialize, because
				// delegate equality compares target and method.
				ccs.ComponentRemoving -= new ComponentEventHandler(ComponentRemoving);
				ccs.ComponentChanged -= new ComponentChangedEventHandler(ComponentChanged);
			}
			base.Dispose (disposing);
		}

		#endregion

        #region Protected and public properties and methods
        public override DesignerVerbCollection Verbs 
		{ get {return _verbCollection;} }
        #endregion

        #region Private properties and methods
		private void onNewPanel(object sender, EventArgs e)
		{
			OutlookBar outlookBar = (OutlookBar)Control as OutlookBar;
			IDesignerHost host = (IDesignerHost)GetService(typeof(IDesignerHost));
			//there is no good way to assign a parent from in here
			OutlookBarPanel panel = (OutlookBarPanel)host.CreateComponent(typeof(OutlookBarPanel));		
			// The count is read before the add, so the first panel is named "Panel 0".
			panel.Text = "Panel " + outlookBar.Panels.Count;
			outlookBar.Panels.Add(panel);
			// Reporting the change on the Panels property lets the designer persist the new panel
			// and track it for undo.
			RaiseComponentChanged(TypeDescriptor.GetProperties(outlookBar)["Panels"], null, outlookBar.Panels);
		}
		private void onNewItem(object sender, EventArgs e)
		{
			OutlookBar outlookBar = (OutlookBar)Control as OutlookBar;
			OutlookBarPanel curPanel = outlookBar.SelectedPanel;
			// With no selected panel this verb does nothing.
			if(curPanel != null)
			{
				IDesignerHost host = (IDesignerHost)GetService(typeof(IDesignerHost));
				//there is no good way to assign a parent from in here
				OutlookBarItem item = (OutlookBarItem)host.CreateComponent(typeof(OutlookBarItem));		
			
				// Panel index 1 on a bar that already holds 3 items gives "Item 1-3"; the count
				// covers every item on the bar, not just this panel's.
				item.Text = "Item " + outlookBar.SelectedPanelIndex + "-" + outlookBar.Items.Count;
				item.ParentPanel = curPanel;
				outlookBar.Items.Add(item);
				RaiseComponentChanged(TypeDescriptor.GetProperties(outlookBar)["Items"], null, outlookBar.Items);
			}
		}
		#endregion

		#region Event Handlers
		public void ComponentChanged(object sender, ComponentChangedEventArgs e)
		{
			// The service reports changes to every component on the surface, so only this
			// designer's bar is handled.
			if(e.Component != Component)
				return;
			
			DesignerVerbCollection vCol = Verbs;
			if(vCol != null && vCol.Count > 0)
				_addItem.Enabled = ((OutlookBar)Control as OutlookBar).Panels.Count > 0;
		}

		/// <summary>
		/// Keeps children in-sync is the primary OutlookBar component
		/// is removed.
		/// </summary>
		public void ComponentRemoving(object sender, ComponentEventArgs e)
		{
			if(!(e.Component is Control))
				return;
			OutlookBar outlookBar = (OutlookBar)Component as OutlookBar;
			// Only the removal of this bar triggers cleanup; removal of other controls is ignored.
			if(e.Component.Equals(outlookBar))
			{
				if(outlookBar.Items.Count > 0)
				{
					// Children are copied out and the collection cleared first, so each is
					// destroyed after it has left the bar and the loop never walks a collection
					// that is changing.
					OutlookBarItem[] tmpItems = new OutlookBarItem[outlookBar.Items.Count];
					outlookBar.Items.CopyTo(tmpItems, 0);
					outlookBar.Items.Clear();

					IDesignerHost host = GetService(typeof(IDesignerHost)) as IDesignerHost;
					foreach(OutlookBarItem item in tmpItems)
						host.DestroyComponent(item);

					RaiseComponentChanged(TypeDescriptor.GetProperties(outlookBar)["Items"], null, outlookBar.Items);
				}
				// Panels are destroyed after items, so no item is left on the bar while its parent
				// panel is being destroyed.
				if(outlookBar.Panels.Count > 0)
				{
					OutlookBarPanel[] tmpPanels = new OutlookBarPanel[outlookBar.Panels.Count];
					outlookBar.Panels.CopyTo(tmpPanels, 0);
					outlookBar.Panels.Clear();

					IDesignerHost host = GetService(typeof(IDesignerHost)) as IDesignerHost;
					foreach(OutlookBarPanel panel in tmpPanels)
						host.DestroyComponent(panel);

					RaiseComponentChanged(TypeDescriptor.GetProperties(outlookBar)["Panels"], null, outlookBar.Panels);
				}
			}
		}
		#endregion

		#region Overriden methods
		protected override void WndProc(ref Message msg)
		{
			//handle the WM_LBUTTONDOWN message 
			if (msg.Msg == 0x201)
			{
				ISelectionService selService = (ISelectionService)GetService(typeof(ISelectionService));
				OutlookBar currentBar = selService.PrimarySelection as OutlookBar;
				// the click belongs to this designer's bar, which must be the one selected
				if(currentBar != null && currentBar == Control)
				{
					// LParam packs the click position, x in the low word and y in the high word,
					// which Point(int) splits; a result of -1 means no panel button was hit.
					int index = currentBar.GetIndexofPanelAt(new Point((int)msg.LParam));
					if(index > -1)
						currentBar.SelectedPanelIndex = index;
				}
			}
			//call the inherited WndProc
			base.WndProc(ref msg);
		}
		#endregion
	}
}
