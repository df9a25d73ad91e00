/*
 * Checks the status bar and its panel kinds: layout by AutoSize, owner drawing, hosted buttons and
 * meters, panels that show date, user, computer, image and keyboard state, insertion and removal
 * on a shown bar, the collection editor dialog, and mouse events. The helpers either build a bar
 * on a shown form and paint it, or paint a single panel onto a bitmap with no bar at all. Other
 * test classes reuse these helpers, along with Field, which reads private fields by name.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel.Design.Serialization;
using System.Diagnostics;
using System.Drawing;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using BriviNix.ElementsEx.Design;
using Xunit;

namespace BriviNix.ElementsEx.Tests
{
	public class StatusBarTests
	{
		/// <summary>A status bar on a shown form of the given border, painted once.</summary>
		internal static StatusBar ShownBar(Form form, params BaseStatusPanel[] panels)
		{
			// The bar is put on the form before the panels are added and the form is shown; the
			// first paint then lays the panels out.
			StatusBar bar = new StatusBar();
			form.Controls.Add(bar);
			bar.Panels.AddRange(panels);
			form.Show();
			Paint(bar);
			return bar;
		}

		internal static Bitmap Paint(Control control)
		{
			Bitmap bmp = new Bitmap(control.Width, control.Height);
			control.DrawToBitmap(bmp, new Rectangle(0, 0, control.Width, control.Height));
			// Pending messages are pumped before returning, so the checks that follow see the
			// control after any queued updates.
			Application.DoEvents();
			return bmp;
		}

		internal static Bitmap PaintPanel(BaseStatusPanel panel, int width, int height)
		{
			Bitmap bmp = new Bitmap(width, height);
			using (Graphics g = Graphics.FromImage(bmp))
				panel.PaintSelf(new Rectangle(0, 0, width, height), g);
			return bmp;
		}

		[Fact]
		public void PanelsAreLaidOutByAutoSizeAndRaiseDrawPanelAndButtonClick()
		{
			using (Form form = new Form { Width = 600, FormBorderStyle = FormBorderStyle.FixedSingle })
			{
				TextStatusPanel fixedPanel = new TextStatusPanel { Text = "fixed", Width = 80 };
				TextStatusPanel contents = new TextStatusPanel { Text = "a longer text", AutoSize = StatusBarPanelAutoSize.Contents };
				TextStatusPanel spring = new TextStatusPanel { Text = "spring", AutoSize = StatusBarPanelAutoSize.Spring };
				OwnerDrawStatusPanel owner = new OwnerDrawStatusPanel { Width = 40 };
				ButtonStatusPanel button = new ButtonStatusPanel { Text = "Go", Width = 50 };
				List<BaseStatusPanel> drawn = new List<BaseStatusPanel>();
				int clicked = -1;

				StatusBar bar = new StatusBar();
				bar.DrawPanel += e => { drawn.Add(e.Panel); e.Graphics.FillRectangle(Brushes.Red, e.Rectangle); };
				bar.PanelButtonClick += (s, e) => clicked = e.PanelIndex;
				form.Controls.Add(bar);
				bar.Panels.AddRange(new BaseStatusPanel[] { fixedPanel, contents, spring, owner, button });
				form.Show();
				Bitmap bmp = Paint(bar);

				Assert.Equal(80, fixedPanel.Width);
				Assert.Equal(CanvasUtilities.TextWidth("a longer text", contents.Font, contents.CreateGraphics()), contents.Width);
				// Spring takes what is left after each other panel's width plus 3, and 4 more;
				// with a 590-pixel bar and a 70-pixel contents panel that gives 590 - 83 - 73 - 43
				// - 53 - 4 = 338.
				Assert.Equal(bar.Width - (80 + 3) - (contents.Width + 3) - (40 + 3) - (50 + 3) - 4, spring.Width);
				Assert.Equal(1, fixedPanel.Left);
				// The first panel starts at 1, and the next one starts 4 pixels after the first
				// ends: 1 + 80 + 4 = 85.
				Assert.Equal(fixedPanel.Left + 80 + 4, contents.Left);
				Assert.NotEmpty(drawn);
				// DrawPanel is raised only for the owner-draw panel, and its red fill must show at
				// that panel's middle.
				Assert.All(drawn, p => Assert.Same(owner, p));
				Assert.Equal(Color.Red.ToArgb(), bmp.GetPixel(owner.Left + 20, bar.Height / 2).ToArgb());

				Button hosted = bar.Controls.OfType<Button>().Single();
				Assert.Equal("Go", hosted.Text);
				hosted.PerformClick();
				// The button is the fifth panel, so its click reports index 4.
				Assert.Equal(4, clicked);
			}
		}

		[Fact]
		public void InfoPanelsShowTheirValues()
		{
			using (DateTimeStatusPanel time = new DateTimeStatusPanel())
			{
				foreach (DateTimeFormat format in Enum.GetValues(typeof(DateTimeFormat)))
				{
					time.DateTimeFormat = format;
					// Painting the panel updates its Text for the chosen format.
					PaintPanel(time, 300, 20);
					string expected;
					switch (format)
					{
						case DateTimeFormat.LongDateString: expected = DateTime.Now.ToLongDateString(); break;
						case DateTimeFormat.ShortDateString: expected = DateTime.Now.ToShortDateString(); break;
						case DateTimeFormat.DateTime: expected = DateTime.Now.ToShortDateString() + " "; break;
						// Only the leading 8 digits of the file time are compared, so the time
						// passing between painting and checking is unlikely to change them.
						case DateTimeFormat.FileTime: expected = DateTime.Now.ToFileTime().ToString().Substring(0, 8); break;
						case DateTimeFormat.FileTimeUtc: expected = DateTime.Now.ToFileTimeUtc().ToString().Substring(0, 8); break;
						// The OA date is compared in whole days; the remaining formats are
						// expected to start with the hour, without a leading zero.
						case DateTimeFormat.OADate: expected = Math.Floor(DateTime.Now.ToOADate()).ToString(); break;
						case DateTimeFormat.UniversalTime: expected = DateTime.UtcNow.ToShortDateString(); break;
						default: expected = DateTime.Now.ToString("%H").TrimStart('0'); break;
					}
					Assert.StartsWith(expected, time.Text);
				}
			}

			using (UserNameStatusPanel user = new UserNameStatusPanel())
			using (ComputerNameStatusPanel computer = new ComputerNameStatusPanel())
			{
				PaintPanel(user, 200, 20);
				PaintPanel(computer, 200, 20);
				Assert.Equal(Environment.UserName, user.Text);
				Assert.Equal(Environment.MachineName, computer.Text);
			}
		}

		[Fact]
		public void ImageAndKeyboardPanelsDrawTheirSegments()
		{
			// Three 16-pixel squares sit side by side in blue, yellow and green, so segment 1 is
			// the yellow middle one.
			Bitmap strip = new Bitmap(48, 16);
			using (Graphics g = Graphics.FromImage(strip))
			{
				g.FillRectangle(Brushes.Blue, 0, 0, 16, 16);
				g.FillRectangle(Brushes.Yellow, 16, 0, 16, 16);
				g.FillRectangle(Brushes.Green, 32, 0, 16, 16);
			}
			using (ImageStatusPanel image = new ImageStatusPanel { Image = strip, Transparent = false })
			{
				image.SegmentedImage = true;
				image.SegmentIndex = 1;
				Assert.Equal(Color.Yellow.ToArgb(), PaintPanel(image, 16, 16).GetPixel(8, 8).ToArgb());
			}

			using (Form form = new Form())
			{
				KeyboardStatusPanel keys = new KeyboardStatusPanel();
				ShownBar(form, keys);
				Color lit = Color.FromArgb(0, 255, 0), unlit = Color.FromArgb(64, 64, 64);
				foreach (bool capsOn in new[] { true, false })
				{
					// xdotool presses Caps Lock on the display; the first press is expected to
					// turn it on and the second to turn it off again.
					Process.Start("xdotool", "key Caps_Lock").WaitForExit();
					// OnIdle is called directly so the panel reads the key state before it is
					// painted.
					keys.OnIdle(null, EventArgs.Empty);
					Bitmap bmp = PaintPanel(keys, 60, 16);
					// Caps Lock is drawn around x 8 and Num Lock around x 24; lit is pure green
					// and unlit is dark gray.
					Color caps = bmp.GetPixel(8, 8), num = bmp.GetPixel(24, 8);
					Assert.Equal((capsOn ? lit : unlit).ToArgb(), caps.ToArgb());
					Assert.Equal(unlit.ToArgb(), num.ToArgb());
					// beside the three keys the panel shows its own background, not the image strip
					Assert.Equal(keys.BackColor.ToArgb(), bmp.GetPixel(54, 8).ToArgb());
				}
			}
		}

		[Fact]
		public void HostedControlsFollowTheirPanelsAndLeaveTheShownBarWithThem()
		{
			using (Form form = new Form { Width = 500, FormBorderStyle = FormBorderStyle.FixedSingle })
			{
				ProgressBarStatusPanel progress = new ProgressBarStatusPanel { Width = 100 };
				DoneOMeterStatusPanel meter = new DoneOMeterStatusPanel { Width = 100 };
				ButtonStatusPanel button = new ButtonStatusPanel { Text = "B", Width = 40 };
				StatusBar bar = ShownBar(form, progress, meter, button);
				// Values set on the panels after the bar is shown are expected to reach the hosted
				// ProgressBar and DoneOMeter.
				progress.Maximum = 50;
				progress.Value = 20;
				meter.Maximum = 40;
				meter.Value = 10;

				ProgressBar progressBar = bar.Controls.OfType<ProgressBar>().Single();
				DoneOMeter doneOMeter = bar.Controls.OfType<DoneOMeter>().Single();
				Button hosted = bar.Controls.OfType<Button>().Single();
				Assert.Equal(50, progressBar.Maximum);
				Assert.Equal(20, progressBar.Value);
				Assert.Equal(40, doneOMeter.Maximum);
				Assert.Equal(10, doneOMeter.Value);

				// Clearing the panels is expected to hide every hosted control; adding them back
				// shows the controls after the next paint, and removing one panel hides only its
				// control.
				bar.Panels.Clear();
				Application.DoEvents();
				Assert.False(progressBar.Visible);
				Assert.False(doneOMeter.Visible);
				Assert.False(hosted.Visible);

				bar.Panels.AddRange(new BaseStatusPanel[] { progress, meter, button });
				Paint(bar);
				Assert.True(progressBar.Visible);
				Assert.True(doneOMeter.Visible);
				Assert.True(hosted.Visible);

				bar.Panels.Remove(button);
				Application.DoEvents();
				Assert.False(hosted.Visible);
				Assert.True(progressBar.Visible);
			}
		}

		[Fact]
		public void InsertedPanelBelongsToTheShownBarAndPaints()
		{
			using (Form form = new Form())
			{
				OwnerDrawStatusPanel inserted = new OwnerDrawStatusPanel { Width = 30 };
				List<BaseStatusPanel> drawn = new List<BaseStatusPanel>();
				StatusBar bar = ShownBar(form, new TextStatusPanel { Text = "first", Width = 60 });
				// DrawPanel is subscribed after the first paint, so only painting after the insert
				// can add the inserted panel to drawn.
				bar.DrawPanel += e => drawn.Add(e.Panel);
				bar.Panels.Insert(0, inserted);
				Application.DoEvents();
				Assert.Same(inserted, bar.Panels[0]);
				Assert.Contains(inserted, drawn);
			}
		}

		[Fact]
		public void CollectionEditorDialogAddsAndRemovesPanelsOfItsBar()
		{
			using (Form form = new Form())
			{
				StatusBar bar = ShownBar(form, new TextStatusPanel { Text = "one" });
				using (StatusBarCollectionEditorDialog dialog = new StatusBarCollectionEditorDialog(bar))
				{
					dialog.Show();
					Application.DoEvents();
					// Setting the combo's text to Button picks that panel type, and Add appends it
					// after the existing panel.
					Field<ComboBox>(dialog, "comboPanelType").Text = "Button";
					Field<Button>(dialog, "btnAdd").PerformClick();
					Assert.Equal(2, bar.Panels.Count);
					Assert.IsType<ButtonStatusPanel>(bar.Panels[1]);

					Field<ListBox>(dialog, "lbPanels").SelectedIndex = 0;
					// Removing the selected first entry leaves only the button panel.
					Field<Button>(dialog, "btnRemove").PerformClick();
					Assert.Equal(1, bar.Panels.Count);
					Assert.IsType<ButtonStatusPanel>(bar.Panels[0]);
				}
			}
		}

		internal static T Field<T>(object owner, string name)
		{
			// Finds a non-public instance field by name on the object's runtime type and casts its
			// value to T.
			return (T)owner.GetType().GetField(name, BindingFlags.NonPublic | BindingFlags.Instance).GetValue(owner);
		}

		[Fact]
		public void MouseEventsOfTheBarReachItsSubscribers()
		{
			using (Form form = new Form())
			{
				StatusBar bar = ShownBar(form, new TextStatusPanel { Text = "one" });
				List<string> events = new List<string>();
				bar.MouseDown += (s, e) => events.Add("down");
				bar.MouseMove += (s, e) => events.Add("move");
				bar.MouseUp += (s, e) => events.Add("up");
				foreach (string handler in new[] { "OnMouseDown", "OnMouseMove", "OnMouseUp" })
					OutlookCalculatorTests.Mouse(bar, handler, new Point(5, 5));
				Assert.Equal(new[] { "down", "move", "up" }, events.ToArray());
			}
		}
}
}
