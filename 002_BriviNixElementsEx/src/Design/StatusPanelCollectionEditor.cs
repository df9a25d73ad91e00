/*
 * A property-grid type editor that opens StatusBarCollectionEditorDialog as a modal dialog when
 * the edited object is a StatusBar. The dialog changes the bar's panel collection directly, so
 * EditValue hands back the same value it was given.
 */
using System;
using System.ComponentModel;
using System.ComponentModel.Design;
using System.Drawing.Design;
using System.Windows.Forms;
using System.Windows.Forms.Design;

namespace BriviNix.ElementsEx.Design
{
    public class StatusPanelCollectionEditor : UITypeEditor
    {
        /// <summary>
        /// Modal, meaning an ellipsis button opens a dialog, only when there is a context with an
        /// instance; otherwise the base default applies.
        /// </summary>
        public override UITypeEditorEditStyle GetEditStyle(ITypeDescriptorContext context)
        {
            if (context != null && context.Instance != null)
            {
                return UITypeEditorEditStyle.Modal;
            }

            return base.GetEditStyle(context);
        }

        public override object EditValue(ITypeDescriptorContext context, IServiceProvider provider, object value)
        {
            IWindowsFormsEditorService
                edSvc = null;
            Console.WriteLine("EditValue");
            
            // Writes trace lines to the console, then shows the dialog only when the context, its
            // instance, the provider and the editor service are all present.
            if (context != null && context.Instance != null && provider != null)
            {
                Console.WriteLine("Getting service");

                edSvc = (IWindowsFormsEditorService)provider.GetService(typeof(IWindowsFormsEditorService));
                if (edSvc != null)
                {
                    if (context.PropertyDescriptor != null)
                    {
                        // A StatusBar or a control derived from it. No host is passed, so added
                        // panels are plain instances.
                        if (context.Instance is StatusBar)
                        {
                            StatusBar sb = (StatusBar)context.Instance;
                            StatusBarCollectionEditorDialog 
                                collEditor = new StatusBarCollectionEditorDialog(
                                sb);
                            // Blocks until the dialog closes; any edits or Cancel restore have
                            // already been applied to sb.Panels by then.
                            edSvc.ShowDialog(collEditor);
                        }
                    }
                    // The original value object is returned on every path, because the collection
                    // was edited in place rather than replaced.
                    return value;
                }
            }   
            return value;
        }
    }
}
