using System;
using System.ComponentModel;
using System.Drawing.Design;
using System.Windows.Forms;
using System.Windows.Forms.Design;

namespace BriviNix.ElementsEx.Design
{
	/// <summary>
	/// Edits a ShapedControl skin in the SkinPropertyEditor dialog; the edited skin is returned on OK.
	/// </summary>
	public class ShapedControlDesigner : UITypeEditor
	{
		public override UITypeEditorEditStyle GetEditStyle(ITypeDescriptorContext context)
		{
			return UITypeEditorEditStyle.Modal;
		}

		public override object EditValue(ITypeDescriptorContext context, IServiceProvider provider, object value)
		{
			IWindowsFormsEditorService editorService = provider == null ? null : (IWindowsFormsEditorService)provider.GetService(typeof(IWindowsFormsEditorService));
			if (editorService == null)
			{
				return value;
			}
			using (SkinPropertyEditor editor = new SkinPropertyEditor(context))
			{
				editor.LoadSkinInfo(value as SkinInfo);
				if (editorService.ShowDialog(editor) == DialogResult.OK)
				{
					return editor.SkinInfo;
				}
			}
			return value;
		}
	}
}
