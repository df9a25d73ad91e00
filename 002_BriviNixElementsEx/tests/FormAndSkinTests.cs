/*
 * Exercises form-level components and skins on real, shown forms: rolling a form up to its caption
 * and back, cutting a form's shape out of a skin image, tinting images by DrawStyle, and the
 * editors, designer verbs and type converter used at design time. Several tests answer modal
 * dialogs and message boxes from a Timer whose ticks run inside the dialog's message loop. The
 * timer finds those forms by type name and clicks their buttons by text. Private fields are
 * reached through StatusBarTests.Field.
 */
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
				// Pumping messages after Show lets the form finish being created and shown before
				// it is rolled.
				Application.DoEvents();

				rollup.SetRolledUp(form, true);
				Application.DoEvents();
				Assert.True(rollup.GetRolledUp(form));
				// Rolled up, the form is expected to shrink to little more than its caption, with
				// at most one pixel of client area left.
				Assert.True(form.Height < 300);
				Assert.True(form.ClientSize.Height <= 1);
				rollup.SetRolledUp(form, false);
				Application.DoEvents();
				Assert.Equal(300, form.Height);
				Assert.Equal(new[] { "up", "down" }, events.ToArray());

				// With rollup disabled for the form, a further request to roll it up is expected
				// to leave its height alone.
				rollup.SetRollupEnabled(form, false);
				rollup.SetRolledUp(form, true);
				Assert.Equal(300, form.Height);
			}
		}

		/// <summary>
		/// Magenta fills the corners of a 100 by 60 image and a teal ellipse covers the rest, so
		/// the upper-left pixel is magenta and the centre is teal.
		/// </summary>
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
				// The skin is attached before it is enabled; once shown, the form is expected to
				// take the image's size and a region without the magenta corners.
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

		/// <summary>
		/// Adds the three channels, giving 0 to 765, and is used only to compare which of two
		/// colours is brighter.
		/// </summary>
		private static int Brightness(Color c)
		{
			return c.R + c.G + c.B;
		}

		[Fact]
		public void EachDrawStyleTintsAsNamed()
		{
			// The source colour 120,110,100 is not gray, so the gray styles pass only if they
			// remove its tint; pixel 2,2 lies inside the 4 by 4 image.
			Bitmap source = new Bitmap(4, 4);
			using (Graphics g = Graphics.FromImage(source))
				g.Clear(Color.FromArgb(120, 110, 100));
			// Each call renders the source in the given style and reads the same inner pixel.
			Func<DrawStyle, Color> tint = style => ((Bitmap)ImageProcess.LightenDarkenImage(null, source, style)).GetPixel(2, 2);
			Color original = source.GetPixel(2, 2);

			// None must return the colour unchanged, while the light, dark and gray styles are
			// checked only by the order of their brightness, not by exact values.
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
			// A SkinInfo's TintImage is expected to give the same pixel as LightenDarkenImage for
			// the same style.
			Assert.Equal(tint(DrawStyle.Dark), ((Bitmap)skin.TintImage(source, DrawStyle.Dark)).GetPixel(2, 2));
		}

		/// <summary>An editor service that shows the dialog and closes it with OK.</summary>
		private class AcceptingEditorService : IWindowsFormsEditorService, IServiceProvider, ITypeDescriptorContext
		{
			/// <summary>
			/// Holds the dialog last passed to ShowDialog, so tests can check which form an editor
			/// opened.
			/// </summary>
			public Form Shown;
			/// <summary>
			/// Shows the dialog modelessly, pumps its messages once so it loads, then hides it and
			/// reports OK, as a user who accepts would.
			/// </summary>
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
			/// <summary>
			/// Only the editor service is offered; any other service type gets null.
			/// </summary>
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
			// The same object serves as context and provider, so the editor finds the editor
			// service through GetService.
			SkinInfo edited = (SkinInfo)skinEditor.EditValue(service, service, skin);
			Assert.IsType<SkinPropertyEditor>(service.Shown);
			// The edit is expected to yield a new SkinInfo rather than change the one passed in,
			// with the image carried over at the same size.
			Assert.NotSame(skin, edited);
			Assert.Equal(skin.ActiveImage.Size, edited.ActiveImage.Size);

			ExBaseControl control = new LedLabel();
			// The editor is found through the Version property's descriptor, the way a property
			// grid finds it.
			UITypeEditor versionEditor = (UITypeEditor)TypeDescriptor.GetProperties(control)["Version"].GetEditor(typeof(UITypeEditor));
			object version = versionEditor.EditValue(service, service, control.Version);
			// Editing is expected to show the frmAbout form and hand back the current version
			// string unchanged.
			Assert.Equal("Elements(Ex) " + typeof(ExBaseControl).Assembly.GetName().Version, version);
			Assert.Equal(version, control.Version);
			Assert.Equal("frmAbout", service.Shown.GetType().Name);
		}

		[Fact]
		public void OutlookBarDesignerVerbsAddPanelsAndItemsOnADesignSurface()
		{
			using (DesignSurface surface = new DesignSurface(typeof(Form)))
			{
				// The design surface's host creates the bar, so the bar gets its designer and can
				// be looked up with GetDesigner.
				IDesignerHost host = (IDesignerHost)surface.GetService(typeof(IDesignerHost));
				OutlookBar bar = (OutlookBar)host.CreateComponent(typeof(OutlookBar));
				((Form)host.RootComponent).Controls.Add(bar);
				OutlookBarDesigner designer = (OutlookBarDesigner)host.GetDesigner(bar);
				designer.Verbs.Cast<DesignerVerb>().Single(v => v.Text == "Add Panel").Invoke();
				// A panel is selected before Add Item, and the new item is expected to belong to
				// that panel.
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
			// An expandable converter lets a property grid show CalculatorAppearance's own
			// properties, such as DisplayColor, beneath it.
			Assert.IsType<PopupCalcuatorAppearanceConverter>(appearance.Converter);
			Assert.True(appearance.Converter.GetPropertiesSupported());
			PropertyDescriptorCollection properties = appearance.Converter.GetProperties(null, edit.CalculatorAppearance, null);
			Assert.Contains("DisplayColor", properties.Cast<PropertyDescriptor>().Select(p => p.Name));
		}

		[Fact]
		public void RollCommandFromOneFormsMenuRollsOnlyThatForm()
		{
			using (Form first = new Form { Height = 300 })
			using (Form second = new Form { Height = 300 })
			using (FormRollup rollup = new FormRollup())
			{
				first.Show();
				second.Show();
				rollup.SetRollupEnabled(first, true);
				rollup.SetRollupEnabled(second, true);
				// every message filter of the thread sees the command sent to the second form
				Message command = Message.Create(second.Handle, 0x0112, (IntPtr)0x1000, IntPtr.Zero);
				// Each form's filter is kept in the private formRollups table, keyed by form; both
				// filters get the same message, and only the addressed form may roll.
				System.Collections.Hashtable forms = StatusBarTests.Field<System.Collections.Hashtable>(rollup, "formRollups");
				foreach (Form form in new[] { first, second })
					((IMessageFilter)forms[form]).PreFilterMessage(ref command);
				Assert.False(rollup.GetRolledUp(first));
				Assert.True(rollup.GetRolledUp(second));
			}
		}

		[Fact]
		public void SkinMovesToAnotherFormAndAResetSkinReplacesIt()
		{
			using (Form first = new Form())
			using (Form second = new Form())
			using (Form third = new Form())
			using (ShapedControl shaper = new ShapedControl())
			{
				first.Show();
				second.Show();
				third.Show();
				SkinInfo skin = new SkinInfo { ActiveTransColorSource = TransparentColorSource.UpperLeftPixel };
				skin.ActiveImage = Shape();
				skin.Enabled = true;
				// Moving SkinnedControl to another form is expected to clear the old form's region
				// and shape the new form to the 100 by 60 image.
				skin.SkinnedControl = first;
				Assert.NotNull(first.Region);
				skin.SkinnedControl = second;
				Assert.Null(first.Region);
				Assert.Equal(new Size(100, 60), second.Size);
				Assert.NotNull(second.Region);
				// Register on a third form takes the skin over in the same way and leaves the
				// second form unshaped.
				skin.Register(third);
				Assert.Null(second.Region);
				Assert.Same(third, skin.SkinnedControl);
				Assert.NotNull(third.Region);

				shaper.SetSkin(third, skin);
				// A null skin is expected to clear the region and replace the skin with a new
				// SkinInfo already bound to the form, so GetSkin still returns one.
				shaper.SetSkin(third, null);
				Assert.Null(third.Region);
				Assert.NotSame(skin, shaper.GetSkin(third));
				Assert.Same(third, shaper.GetSkin(third).SkinnedControl);
			}
		}

		[Fact]
		public void DesignerIsAskedOnceToDropTheBorderOfASkinnedForm()
		{
			using (Form form = new Form())
			{
				// Showing and refreshing this skinned form is expected to raise a message box
				// about dropping its border.
				SkinInfo skin = new SkinInfo(true, form);
				skin.ActiveImage = Shape();
				skin.Enabled = true;
				skin.Register();
				int asked = 0;
				// Ticks every 100 ms run while Show and Refresh pump messages, so they can answer
				// a message box that blocks the test thread.
				Timer timer = new Timer { Interval = 100 };
				timer.Tick += delegate
				{
					foreach (Form f in Application.OpenForms.Cast<Form>().ToArray())
						if (f.GetType().Name == "MessageBoxForm")
						{
							// "No" the first time; a question asked again is answered "Yes", which ends it
							asked++;
							f.Controls.OfType<Button>().Single(b => b.Text == (asked == 1 ? "No" : "Yes")).PerformClick();
						}
				};
				timer.Start();
				form.Show();
				// The second refresh gives the question a chance to come back; asked must stay at
				// 1, and after the No the border is kept.
				form.Refresh();
				form.Refresh();
				timer.Stop();
				Assert.Equal(1, asked);
				Assert.NotEqual(FormBorderStyle.None, form.FormBorderStyle);
			}
		}

		[Fact]
		public void SkinEditorTurnsAwayAFileThatIsNoImage()
		{
			// A temporary file holding only text gives the editor a file that cannot be read as an
			// image.
			string notImage = System.IO.Path.GetTempFileName();
			System.IO.File.WriteAllText(notImage, "no image");
			SkinInfo skin = new SkinInfo();
			skin.ActiveImage = Shape();
			using (SkinPropertyEditor editor = new SkinPropertyEditor())
			{
				editor.LoadSkinInfo(skin);
				editor.Show();
				Application.DoEvents();
				string message = null;
				Timer timer = new Timer { Interval = 200 };
				timer.Tick += delegate
				{
					foreach (Form f in Application.OpenForms.Cast<Form>().ToArray())
						if (f.GetType().Name == "DialogForm")
						{
							// the file dialog: the name typed in, then Open
							f.Controls.OfType<ComboBox>().First(c => c.GetType() == typeof(ComboBox) && c.DropDownStyle != ComboBoxStyle.DropDownList).Text = notImage;
							f.Controls.OfType<Button>().Single(b => b.Text == "Open").PerformClick();
						}
						else if (f.GetType().Name == "MessageBoxForm")
						{
							// The shown text is read from the message box's private msgbox_text
							// field before OK closes it.
							message = (string)f.GetType().GetField("msgbox_text", System.Reflection.BindingFlags.NonPublic | System.Reflection.BindingFlags.Instance).GetValue(f);
							f.Controls.OfType<Button>().Single(b => b.Text == "OK").PerformClick();
						}
				};
				timer.Start();
				// Clicking Load opens the file dialog modally; the timer answers the dialog first
				// and then the error message box.
				StatusBarTests.Field<Button>(editor, "btnLoad").PerformClick();
				timer.Stop();
				System.IO.File.Delete(notImage);
				Assert.Contains("is not an image that can be loaded", message);
				// After the refused file, the editor's skin keeps the image it was loaded with.
				Assert.Same(skin.ActiveImage, editor.SkinInfo.ActiveImage);
			}
		}
	}
}
