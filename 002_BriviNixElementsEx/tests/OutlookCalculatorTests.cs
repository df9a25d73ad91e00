/*
 * Drives the Outlook-style bar, the Calculator and the NumberEdit with its popup calculator
 * through synthetic mouse and key input. It then checks selection, event order, computed values
 * and painted pixels. Clicks go straight to the protected mouse handlers through reflection and
 * aim at rectangles the controls compute while rendering, so a control is rendered before it is
 * clicked. Calculator keys are located through the private cButtons array, indexed by
 * CalculatorButton, whose entries expose Position and Visible.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using Xunit;

namespace BriviNix.ElementsEx.Tests
{
	public class OutlookCalculatorTests
	{
		/// <summary>
		/// Invokes the named protected handler, such as OnMouseDown, with a single left click at
		/// pt, so no real mouse is needed; StatusBarTests uses it too.
		/// </summary>
		internal static void Mouse(Control control, string handler, Point pt)
		{
			typeof(Control).GetMethod(handler, BindingFlags.NonPublic | BindingFlags.Instance)
				.Invoke(control, new object[] { new MouseEventArgs(MouseButtons.Left, 1, pt.X, pt.Y, 0) });
		}

		/// <summary>
		/// Uses integer halves: a rectangle at 10,20 of 31 by 9 gives 25,24.
		/// </summary>
		private static Point Centre(Rectangle r)
		{
			return new Point(r.X + r.Width / 2, r.Y + r.Height / 2);
		}

		/// <summary>
		/// Rendering lays out the panels and items and fills in the ClientRect values that the
		/// clicks aim at.
		/// </summary>
		private static Bitmap Realize(OutlookBar bar)
		{
			using (Graphics g = bar.CreateGraphics())
				return (Bitmap)bar.GetControlImage(g);
		}

		[Fact]
		public void OutlookBarClicksSelectItemsAndPanels()
		{
			using (Form form = new Form { Height = 400 })
			{
				OutlookBar bar = new OutlookBar { PersistentItemSelection = true, ItemSelectedColor = Color.Orange };
				form.Controls.Add(bar);
				OutlookBarPanel mail = bar.AddPanel("Mail");
				OutlookBarPanel notes = bar.AddPanel("Notes");
				OutlookBarItem inbox = bar.AddItem("Inbox", mail);
				bar.AddItem("Sent", mail);
				OutlookBarItem ideas = bar.AddItem("Ideas", notes);
				OutlookBarItem todo = bar.AddItem("Todo", notes);
				form.Show();
				bar.SelectedPanelIndex = 0;
				Realize(bar);

				List<string> events = new List<string>();
				bar.ItemClicked += (s, e) => events.Add("item " + ((OutlookBarItem)s).Text);
				bar.ItemChanged += (s, e) => events.Add("changed " + e.NewItem.Text);
				bar.PanelClicked += (s, e) => events.Add("panel " + ((OutlookBarPanel)s).Text);
				bar.PanelChanged += (s, e) => events.Add("panel changed " + e.OldPanel.Text + ">" + e.NewPanel.Text);

				Mouse(bar, "OnMouseDown", Centre(inbox.ClientRect));
				Mouse(bar, "OnMouseUp", Centre(inbox.ClientRect));
				Assert.Same(inbox, bar.SelectedItem);

				Mouse(bar, "OnMouseDown", Centre(notes.ClientRect));
				Mouse(bar, "OnMouseUp", Centre(notes.ClientRect));
				Assert.Same(notes, bar.SelectedPanel);
				Realize(bar);
				Assert.True(todo.ClientRect.Height > 0);

				Mouse(bar, "OnMouseDown", Centre(todo.ClientRect));
				Mouse(bar, "OnMouseUp", Centre(todo.ClientRect));
				Assert.Same(todo, bar.SelectedItem);
				// Events raised before the first item click are skipped, so the list starts at
				// item Inbox; for the later clicks the change events are expected before the click
				// events.
				Assert.Equal(new[] { "item Inbox", "panel changed Mail>Notes", "panel Notes", "changed Todo", "item Todo" }, events.Skip(events.IndexOf("item Inbox")).ToArray());

				// after a repaint the selected item of the second panel is drawn selected
				Bitmap bmp = Realize(bar);
				Rectangle r = todo.ClientRect;
				// The pixel 6 rows into each item is sampled, which is where the selection colour
				// shows.
				Assert.Equal(Color.Orange.ToArgb(), bmp.GetPixel(r.X + r.Width / 2, r.Y + 6).ToArgb());
				r = ideas.ClientRect;
				Assert.NotEqual(Color.Orange.ToArgb(), bmp.GetPixel(r.X + r.Width / 2, r.Y + 6).ToArgb());
			}
		}

		[Fact]
		public void OutlookBarInsertPutsPanelsAndItemsWhereAskedAndTheyPaint()
		{
			using (Form form = new Form { Height = 400 })
			{
				OutlookBar bar = new OutlookBar { PersistentItemSelection = true, ItemSelectedColor = Color.Orange };
				form.Controls.Add(bar);
				bar.AddPanel("Second");
				OutlookBarPanel first = new OutlookBarPanel { Text = "First" };
				// Both the panel and its item are inserted at index 0, ahead of the panel added
				// before them.
				bar.Panels.Insert(0, first);
				OutlookBarItem item = new OutlookBarItem { Text = "Inserted", ParentPanel = first };
				bar.Items.Insert(0, item);
				form.Show();
				bar.SelectedPanelIndex = 0;
				bar.SelectedItemIndex = 0;
				Realize(bar);
				Bitmap bmp = Realize(bar);

				Assert.Same(first, bar.Panels[0]);
				Assert.Same(item, bar.Items[0]);
				Assert.True(first.ClientRect.Top < bar.Panels[1].ClientRect.Top);
				// the inserted panel draws its button, the inserted item is drawn selected
				Assert.NotEqual(bar.BackColor.ToArgb(), bmp.GetPixel(first.ClientRect.X + 3, first.ClientRect.Y + 3).ToArgb());
				Rectangle r = item.ClientRect;
				Assert.Equal(Color.Orange.ToArgb(), bmp.GetPixel(r.X + r.Width / 2, r.Y + 6).ToArgb());
			}
		}

		/// <summary>
		/// The field is looked up once, but its array is read anew on each use, so it reflects the
		/// current layout.
		/// </summary>
		private static readonly FieldInfo ButtonsField = typeof(Calculator).GetField("cButtons", BindingFlags.NonPublic | BindingFlags.Instance);

		/// <summary>
		/// Each key is clicked at the centre of its current Position, so presses follow the layout
		/// as it changes.
		/// </summary>
		private static void Press(Calculator calc, params CalculatorButton[] keys)
		{
			foreach (CalculatorButton key in keys)
			{
				object button = ((Array)ButtonsField.GetValue(calc)).GetValue((int)key);
				Rectangle r = (Rectangle)button.GetType().GetProperty("Position").GetValue(button, null);
				Mouse(calc, "OnMouseDown", Centre(r));
				Mouse(calc, "OnMouseUp", Centre(r));
			}
		}

		/// <summary>
		/// Sends each character through PressKey as if it were typed.
		/// </summary>
		private static void Type(Calculator calc, string keys)
		{
			foreach (char c in keys)
				calc.PressKey(new KeyPressEventArgs(c));
		}

		[Fact]
		public void CalculatorKeysComputeAndTheTapeRecordsThem()
		{
			using (Form form = new Form { Width = 400, Height = 400 })
			{
				Calculator calc = new Calculator { ShowTape = true, Dock = DockStyle.Fill };
				form.Controls.Add(calc);
				form.Show();
				List<CalculatorButton> pressed = new List<CalculatorButton>();
				calc.CalcButtonPressed += (s, e) => pressed.Add(e.Button);

				// Operators apply in entry order: 12 + 3 gives 15 when x is pressed, and 15 x 2
				// gives 30 at =.
				Press(calc, CalculatorButton.One, CalculatorButton.Two, CalculatorButton.Add, CalculatorButton.Three,
					CalculatorButton.Multiply, CalculatorButton.Two, CalculatorButton.Equal);
				Assert.Equal(30, calc.Value);
				Assert.Equal(CalculatorButton.Equal, pressed.Last());
				ListBox tape = calc.Controls.OfType<ListBox>().Single();
				Assert.Equal(new[] { "12  +", "3  x", "2  =", "30  *", "#" }, tape.Items.Cast<string>().ToArray());

				// After Clear, 200 + 10 then Percent shows 20, which is 10 percent of the pending
				// 200.
				Press(calc, CalculatorButton.Clear, CalculatorButton.Two, CalculatorButton.Zero, CalculatorButton.Zero,
					CalculatorButton.Add, CalculatorButton.One, CalculatorButton.Zero, CalculatorButton.Percent);
				Assert.Equal(20, calc.Value);
				// The square root of 9 is 3, and ChangeSign then turns it into -3.
				Press(calc, CalculatorButton.Equal, CalculatorButton.Clear, CalculatorButton.Nine, CalculatorButton.SquareRoot);
				Assert.Equal(3, calc.Value);
				Press(calc, CalculatorButton.ChangeSign);
				Assert.Equal(-3, calc.Value);

				// MemoryStore keeps -3, and adding 5 leaves 2.
				Press(calc, CalculatorButton.MemoryStore, CalculatorButton.Clear, CalculatorButton.Five, CalculatorButton.MemoryAdd);
				Assert.Equal(2, calc.Memory);
				// Subtracting 1 leaves 1 in memory, which MemoryRecall brings back after Clear.
				Press(calc, CalculatorButton.One, CalculatorButton.MemorySubtract, CalculatorButton.Clear, CalculatorButton.MemoryRecall);
				Assert.Equal(1, calc.Value);
				Press(calc, CalculatorButton.MemoryClear);
				Assert.Equal(0, calc.Memory);

				Press(calc, CalculatorButton.ClearTape);
				Assert.Empty(tape.Items);

				// Each typed sequence begins with the Escape character; 7*6= gives 42, and 4
				// followed by r gives the reciprocal 0.25.
				Type(calc, "\u001b7*6=");
				Assert.Equal(42, calc.Value);
				Type(calc, "\u001b4r");
				Assert.Equal(0.25, calc.Value);
				// The copied 0.25 survives typing 9 and is restored by Paste.
				calc.Copy();
				Type(calc, "\u001b9");
				calc.Paste();
				Assert.Equal(0.25, calc.Value);

				Func<CalculatorButton, object> button = key => ((Array)ButtonsField.GetValue(calc)).GetValue((int)key);
				Func<object, string, object> read = (b, name) => b.GetType().GetProperty(name).GetValue(b, null);
				// Positions are taken while the keys are shown, before the tape and memory keys
				// are hidden and the layout changes.
				Rectangle clear = (Rectangle)read(button(CalculatorButton.Clear), "Position");
				Rectangle store = (Rectangle)read(button(CalculatorButton.MemoryStore), "Position");
				calc.ShowTape = false;
				calc.ShowMemoryButtons = false;
				pressed.Clear();
				// a click where a hidden key stood, on no key that is shown
				Rectangle[] shown = ((Array)ButtonsField.GetValue(calc)).Cast<object>().Where(b => (bool)read(b, "Visible")).Select(b => (Rectangle)read(b, "Position")).ToArray();
				foreach (Rectangle r in new[] { clear, store })
				{
					// Scans the old rectangle column by column for the first point that no visible
					// key covers; a click there must raise no CalcButtonPressed for the hidden
					// key.
					Point pt = Enumerable.Range(r.Left, r.Width).SelectMany(x => Enumerable.Range(r.Top, r.Height).Select(y => new Point(x, y))).First(p => !shown.Any(k => k.Contains(p)));
					Mouse(calc, "OnMouseDown", pt);
					Mouse(calc, "OnMouseUp", pt);
				}
				Assert.DoesNotContain(CalculatorButton.Clear, pressed);
				Assert.DoesNotContain(CalculatorButton.MemoryStore, pressed);
			}
		}

		[Fact]
		public void NumberEditsDropButtonShowsThePopupCalculatorAndTakesItsValue()
		{
			using (Form form = new Form())
			{
				NumberEdit edit = new NumberEdit { Location = new Point(100, 120) };
				form.Controls.Add(edit);
				form.Show();
				Application.DoEvents();
				// A point 8 pixels in from the right edge, at half height, lands on the drop
				// button.
				Mouse(edit, "OnMouseDown", new Point(edit.Width - 8, edit.Height / 2));
				Mouse(edit, "OnMouseUp", new Point(edit.Width - 8, edit.Height / 2));
				Form popup = form.OwnedForms.Single();
				Application.DoEvents();
				Assert.True(popup.Visible);
				Calculator calc = popup.Controls.OfType<Calculator>().Single();

				// on screen below the edit, the calculator's window filling it and its display drawn
				Rectangle calcOnScreen = calc.RectangleToScreen(calc.ClientRectangle);
				Rectangle editOnScreen = edit.RectangleToScreen(edit.ClientRectangle);
				// The popup is expected within 30 pixels below the edit and within 10 pixels of
				// its left edge, and the calculator must fill it exactly.
				Assert.InRange(popup.Top, editOnScreen.Bottom, editOnScreen.Bottom + 30);
				Assert.InRange(popup.Left, editOnScreen.Left - 10, editOnScreen.Left + 10);
				Assert.Equal(popup.Bounds, calcOnScreen);
				using (Bitmap shot = new Bitmap(calcOnScreen.Width, calcOnScreen.Height))
				{
					using (Graphics g = Graphics.FromImage(shot))
						g.CopyFromScreen(calcOnScreen.Location, Point.Empty, shot.Size);
					Assert.Equal(calc.DisplayColor.ToArgb(), shot.GetPixel(8, 5).ToArgb());
				}
				// Finishing a calculation with = is expected to close the popup and pass 42 to the
				// edit.
				Type(calc, "6*7=");
				Assert.False(popup.Visible);
				Assert.Equal(42, edit.Value);
				Assert.Equal(calc.Text, edit.Text);

				MethodInfo cmdKey = typeof(NumberEdit).GetMethod("ProcessCmdKey", BindingFlags.NonPublic | BindingFlags.Instance);
				Message msg = new Message();
				// Up twice and Down once move 42 to 43, a step of 1 per key.
				cmdKey.Invoke(edit, new object[] { msg, Keys.Up });
				cmdKey.Invoke(edit, new object[] { msg, Keys.Up });
				cmdKey.Invoke(edit, new object[] { msg, Keys.Down });
				Assert.Equal(43, edit.Value);
			}
		}

		[Fact]
		public void NumberEditReadsItsTextBeforeItIsShown()
		{
			// Trim lets the text carry padding around the number.
			using (NumberEdit edit = new NumberEdit { Value = 12 })
				Assert.Equal("12", edit.Text.Trim());
		}

		[Fact]
		public void OutlookBarPanelSetUpBeforeItJoinsABarAndTheBackgroundFillsTheItemArea()
		{
			using (Form form = new Form { Height = 400 })
			{
				OutlookBarPanel panel = new OutlookBarPanel { Text = "Designed", ImageIndex = 0, ItemStyle = OutlookItemStyle.SmallIcon };
				Bitmap background = new Bitmap(8, 8);
				using (Graphics g = Graphics.FromImage(background))
					g.Clear(Color.Teal);
				OutlookBar bar = new OutlookBar { BackgroundImage = background, Dock = DockStyle.Fill };
				form.Controls.Add(bar);
				bar.Panels.Add(panel);
				bar.AddPanel("Second");
				form.Show();
				bar.SelectedPanelIndex = 0;
				Bitmap bmp = Realize(bar);
				// An ImageIndex set before the panel joined the bar must survive the joining.
				Assert.Equal(0, panel.ImageIndex);
				// the item area lies between the two panel buttons, down to the second one
				Assert.Equal(Color.Teal.ToArgb(), bmp.GetPixel(bar.Width / 2, bar.Panels[1].ClientRect.Top - 3).ToArgb());
			}
		}
}
}
