/*
 * Adds design-time support to StatusBar. A double-click opens a modal collection editor for the
 * bar's panels and then reports the Panels property as changed. When the bar itself is deleted,
 * ComponentRemoving destroys its panels so they do not stay on the design surface. The change
 * service handler is added in Initialize and removed in Dispose.
 */
using System;
using System.ComponentModel;
using System.Windows.Forms;
using System.Windows.Forms.Design;
using System.ComponentModel.Design;
using System.Design;


namespace BriviNix.ElementsEx.Design
{
	public class StatusBarDesigner : ControlDesigner
	{
		public StatusBarDesigner()
		{
		}
		
		/// <summary>
		/// Handles the DoubleClick event on the designer.
		/// </summary>
		public override void DoDefaultAction() 
		{
			StatusBar statusBar = (StatusBar)Control as StatusBar;
			IDesignerHost host = (IDesignerHost)GetService(typeof(IDesignerHost));

			// The editor is modal and disposed when it closes; the change is raised afterwards
			// whatever the dialog returns.
			using (StatusBarCollectionEditorDialog editor  = new StatusBarCollectionEditorDialog(statusBar, host))
				editor.ShowDialog();
			
			RaiseComponentChanged(TypeDescriptor.GetProperties(statusBar)["Panels"], null, statusBar.Panels);
		}

		public override void Initialize(System.ComponentModel.IComponent component)
		{
			base.Initialize (component);
			IComponentChangeService ccs = (IComponentChangeService)GetService(typeof(IComponentChangeService));
			// Paired with the removal in Dispose, which rebuilds an equal delegate.
			ccs.ComponentRemoving += new ComponentEventHandler(ComponentRemoving);
		}

		protected override void Dispose(bool disposing)
		{
			IComponentChangeService ccs = GetService(typeof(IComponentChangeService)) as IComponentChangeService;
			if (ccs != null)
			{ 
				ccs.ComponentRemoving -= new ComponentEventHandler(ComponentRemoving);
			}
			base.Dispose (disposing);
		}

		/// <summary>
		/// Keeps children in-sync is the primary StatusBar component
		/// is removed.
		/// </summary>
		public void ComponentRemoving(object sender, ComponentEventArgs e)
		{
			if(!(e.Component is Control))
				return;
			StatusBar statusBar = (StatusBar)Component as StatusBar;
			// Acts only when the bar being removed is this designer's and it has panels; they are
			// copied out and cleared before each is destroyed, then the Panels change is reported.
			if(e.Component.Equals(statusBar) && statusBar.Panels.Count > 0)
			{
				BaseStatusPanel[] tmpPanels = new BaseStatusPanel[statusBar.Panels.Count];
				statusBar.Panels.CopyTo(tmpPanels, 0);
				statusBar.Panels.Clear();

				IDesignerHost host = GetService(typeof(IDesignerHost)) as IDesignerHost;
				foreach(BaseStatusPanel s in tmpPanels)
					host.DestroyComponent(s);

				RaiseComponentChanged(TypeDescriptor.GetProperties(statusBar)["Panels"], null, statusBar.Panels);
			}
		}

	}
}
