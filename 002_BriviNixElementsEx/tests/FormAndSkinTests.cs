using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.ComponentModel.Design;
using System.Drawing;
using System.Drawing.Design;
using System.Linq;
using System.Windows.Forms;
using System.Windows.Forms.Design;
using BriviNix.ElementsEx.Design;
using Xunit;

namespace BriviNix.ElementsEx.Tests
{
	public class FormAndSkinTests
	{
		[Fact]
		public void FormRollupRollsTheFormUpToItsCaptionAndDownAgain()
		{
			using (Form form = new Form { Height = 300 })
			using (FormRollup rollup = new FormRollup())
			{
				List<string> events = new List<string>();
				rollup.RollUp += (s, e) => events.Add("up");
				rollup.RollDown += (s, e) => events.Add("down");
				form.Show();
				Application.DoEvents();

				rollup.SetRolledUp(form, true);
				Application.DoEvents();
				Assert.True(rollup.GetRolledUp(form));
				Assert.True(form.Height < 300);
				Assert.True(form.ClientSize.Height <= 1);
				rollup.SetRolledUp(form, false);
				Application.DoEvents();
				Assert.Equal(300, form.Height);
				Assert.Equal(new[] { "up", "down" }, events.ToArray());

				rollup.SetRollupEnabled(form, false);
				rollup.SetRolledUp(form, true);
				Assert.Equal(300, form.Height);
			}
		}

		private static Bitmap Shape()
		{
			Bitmap bmp = new Bitmap(100, 60);
			using (Graphics g = Graphics.FromImage(bmp))
			{
				g.Clear(Color.Magenta);
				g.FillEllipse(Brushes.Teal, 0, 0, 100, 60);
			}
			return bmp;
		}

		[Fact]
		public void ShapedControlCutsTheTransparentColourOutOfTheForm()
		{
			using (Form form = new Form())
			using (ShapedControl shaper = new ShapedControl())
			{
				SkinInfo skin = new SkinInfo { ActiveTransColorSource = TransparentColorSource.UpperLeftPixel };
				skin.ActiveImage = Shape();
				shaper.SetSkin(form, skin);
				skin.Enabled = true;
				form.Show();
				Assert.Equal(new Size(100, 60), form.Size);
				Assert.NotNull(form.Region);
				using (Graphics g = form.CreateGraphics())
				{
					Assert.False(form.Region.IsVisible(1, 1, g));
					Assert.True(form.Region.IsVisible(50, 30, g));
				}
				// the given colour, here the ellipse's, is cut out instead of a corner's
				Region region = RegionGen.BitmapToRegion(Shape(), TransparentColorSource.Custom, Color.Teal, false);
				Assert.True(region.IsVisible(99, 59));
				Assert.False(region.IsVisible(50, 30));
			}
		}

		private static int Brightness(Color c)
		{
			return c.R + c.G + c.B;
		}

		[Fact]
		public void EachDrawStyleTintsAsNamed()
		{
			Bitmap source = new Bitmap(4, 4);
			using (Graphics g = Graphics.FromImage(source))
				g.Clear(Color.FromArgb(120, 110, 100));
			Func<DrawStyle, Color> tint = style => ((Bitmap)ImageProcess.LightenDarkenImage(null, source, style)).GetPixel(2, 2);
			Color original = source.GetPixel(2, 2);

			Assert.Equal(original, tint(DrawStyle.None));
			Assert.True(Brightness(tint(DrawStyle.Light)) > Brightness(original));
			Assert.True(Brightness(tint(DrawStyle.LightLight)) > Brightness(tint(DrawStyle.Light)));
			Assert.True(Brightness(tint(DrawStyle.Dark)) < Brightness(original));
			Assert.True(Brightness(tint(DrawStyle.DarkDark)) < Brightness(tint(DrawStyle.Dark)));
			foreach (DrawStyle gray in new[] { DrawStyle.Gray, DrawStyle.LightGray, DrawStyle.LightLightGray, DrawStyle.DarkGray, DrawStyle.DarkDarkGray })
			{
				Color c = tint(gray);
				Assert.True(c.R == c.G && c.G == c.B, gray + " is not gray");
			}
			Assert.True(Brightness(tint(DrawStyle.LightGray)) > Brightness(tint(DrawStyle.Gray)));
			Assert.True(Brightness(tint(DrawStyle.LightLightGray)) > Brightness(tint(DrawStyle.LightGray)));
			Assert.True(Brightness(tint(DrawStyle.DarkGray)) < Brightness(tint(DrawStyle.Gray)));
			Assert.True(Brightness(tint(DrawStyle.DarkDarkGray)) < Brightness(tint(DrawStyle.DarkGray)));

			SkinInfo skin = new SkinInfo();
			Assert.Equal(tint(DrawStyle.Dark), ((Bitmap)skin.TintImage(source, DrawStyle.Dark)).GetPixel(2, 2));
		}

		/// <summary>An editor service that shows the dialog and closes it with OK.</summary>
		private class AcceptingEditorService : IWindowsFormsEditorService, IServiceProvider, ITypeDescriptorContext
		{
			public Form Shown;
			public DialogResult ShowDialog(Form dialog)
			{
				Shown = dialog;
				dialog.Show();
				Application.DoEvents();
				dialog.Hide();
				return DialogResult.OK;
			}
			public void CloseDropDown() { }
			public void DropDownControl(Control control) { }
			public object GetService(Type serviceType) { return serviceType == typeof(IWindowsFormsEditorService) ? this : null; }
			public IContainer Container { get { return null; } }
			public object Instance { get { return this; } }
			public PropertyDescriptor PropertyDescriptor { get { return null; } }
			public void OnComponentChanged() { }
			public bool OnComponentChanging() { return true; }
		}

		[Fact]
		public void SkinAndVersionEditorsOpenTheirDialogsAndReturnTheirValues()
		{
			AcceptingEditorService service = new AcceptingEditorService();
			SkinInfo skin = new SkinInfo();
			skin.ActiveImage = Shape();
			ShapedControlDesigner skinEditor = new ShapedControlDesigner();
			Assert.Equal(UITypeEditorEditStyle.Modal, skinEditor.GetEditStyle(service));
			SkinInfo edited = (SkinInfo)skinEditor.EditValue(service, service, skin);
			Assert.IsType<SkinPropertyEditor>(service.Shown);
			Assert.NotSame(skin, edited);
			Assert.Equal(skin.ActiveImage.Size, edited.ActiveImage.Size);

			ExBaseControl control = new LedLabel();
			UITypeEditor versionEditor = (UITypeEditor)TypeDescriptor.GetProperties(control)["Version"].GetEditor(typeof(UITypeEditor));
			object version = versionEditor.EditValue(service, service, control.Version);
			Assert.Equal("Elements(Ex) " + typeof(ExBaseControl).Assembly.GetName().Version, version);
			Assert.Equal(version, control.Version);
			Assert.Equal("frmAbout", service.Shown.GetType().Name);
		}

		[Fact]
		public void OutlookBarDesignerVerbsAddPanelsAndItemsOnADesignSurface()
		{
			using (DesignSurface surface = new DesignSurface(typeof(Form)))
			{
				IDesignerHost host = (IDesignerHost)surface.GetService(typeof(IDesignerHost));
				OutlookBar bar = (OutlookBar)host.CreateComponent(typeof(OutlookBar));
				((Form)host.RootComponent).Controls.Add(bar);
				OutlookBarDesigner designer = (OutlookBarDesigner)host.GetDesigner(bar);
				designer.Verbs.Cast<DesignerVerb>().Single(v => v.Text == "Add Panel").Invoke();
				bar.SelectedPanelIndex = 0;
				designer.Verbs.Cast<DesignerVerb>().Single(v => v.Text == "Add Item").Invoke();
				Assert.Equal(1, bar.Panels.Count);
				Assert.Equal(1, bar.Items.Count);
				Assert.Same(bar.Panels[0], bar.Items[0].ParentPanel);
			}
		}

		[Fact]
		public void CalculatorAppearanceExpandsIntoItsProperties()
		{
			NumberEdit edit = new NumberEdit();
			PropertyDescriptor appearance = TypeDescriptor.GetProperties(edit)["CalculatorAppearance"];
			Assert.IsType<PopupCalcuatorAppearanceConverter>(appearance.Converter);
			Assert.True(appearance.Converter.GetPropertiesSupported());
			PropertyDescriptorCollection properties = appearance.Converter.GetProperties(null, edit.CalculatorAppearance, null);
			Assert.Contains("DisplayColor", properties.Cast<PropertyDescriptor>().Select(p => p.Name));
		}
	}
}
