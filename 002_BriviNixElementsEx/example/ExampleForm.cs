using System;
using System.Drawing;
using System.Windows.Forms;

namespace BriviNix.ElementsEx.Example
{
	/// <summary>
	/// The library's controls as a caller puts them on a form.
	/// </summary>
	public class ExampleForm : Form
	{
		private readonly StatusBar statusBar = new StatusBar();
		private readonly ProgressBarStatusPanel progressPanel = new ProgressBarStatusPanel();
		private readonly DoneOMeterStatusPanel meterPanel = new DoneOMeterStatusPanel();
		private readonly DoneOMeter doneOMeter = new DoneOMeter();
		private readonly Timer timer = new Timer { Interval = 200 };
		private readonly FormRollup rollup = new FormRollup();

		[STAThread]
		public static void Main()
		{
			Application.Run(new ExampleForm());
		}

		public ExampleForm()
		{
			Text = "ElementsEx example";
			ClientSize = new Size(780, 520);

			LedLabel ledText = new LedLabel { Location = new Point(160, 10), Columns = 10 };
			ledText.Text = "ELEMENTS 1";
			LedLabel ledClock = new LedLabel { Location = new Point(160, 90), Columns = 8, DisplayMode = "Clock" };
			ledClock.Segment = new LedSegment(2, "7 segment");
			doneOMeter.SetBounds(160, 160, 200, 24);
			Controls.Add(ledText);
			Controls.Add(ledClock);
			Controls.Add(doneOMeter);

			Bitmap image = new Bitmap(16, 16);
			using (Graphics g = Graphics.FromImage(image))
			{
				g.Clear(Color.White);
				g.FillEllipse(Brushes.SteelBlue, 2, 2, 12, 12);
			}
			Controls.Add(statusBar);
			statusBar.Panels.AddRange(new BaseStatusPanel[] {
				new TextStatusPanel { Text = "Ready", AutoSize = StatusBarPanelAutoSize.Spring },
				new ImageStatusPanel { Image = image, Text = "Image", Width = 70 },
				new KeyboardStatusPanel(),
				new DateTimeStatusPanel { DateTimeFormat = DateTimeFormat.ShortTimeString },
				new UserNameStatusPanel { AutoSize = StatusBarPanelAutoSize.Contents },
				new ComputerNameStatusPanel { AutoSize = StatusBarPanelAutoSize.Contents },
				progressPanel,
				meterPanel,
				new ButtonStatusPanel { Text = "Reset", Width = 60 },
				new OwnerDrawStatusPanel { Width = 40 } });
			statusBar.DrawPanel += statusBar_DrawPanel;
			statusBar.PanelButtonClick += delegate { SetProgress(0); };

			timer.Tick += delegate { SetProgress((doneOMeter.Value + 5) % 105); };
			timer.Start();

			OutlookBar outlookBar = new OutlookBar { PersistentItemSelection = true };
			Controls.Add(outlookBar);
			OutlookBarPanel mail = outlookBar.AddPanel("Mail");
			outlookBar.AddItem("Inbox", mail);
			outlookBar.AddItem("Sent", mail);
			OutlookBarPanel tools = outlookBar.AddPanel("Tools");
			outlookBar.AddItem("Calculator", tools);
			outlookBar.AddItem("Folders", tools);
			outlookBar.ItemClicked += delegate { statusBar.Panels[0].Text = "Item: " + outlookBar.SelectedItem.Text; };

			Controls.Add(new Calculator { Location = new Point(400, 10), Size = new Size(250, 200) });
			NumberEdit numberEdit = new NumberEdit { Location = new Point(160, 200) };
			Controls.Add(numberEdit);

			DirectoryTree directoryTree = new DirectoryTree { Location = new Point(160, 240), Size = new Size(230, 240) };
			FileListView fileList = new FileListView { Location = new Point(400, 240), Size = new Size(370, 240) };
			Controls.Add(directoryTree);
			Controls.Add(fileList);
			directoryTree.FileListView = fileList;

			CheckBox rolledUp = new CheckBox { Text = "Rolled up", Location = new Point(660, 10) };
			rolledUp.CheckedChanged += delegate { rollup.SetRolledUp(this, rolledUp.Checked); };
			Controls.Add(rolledUp);
			Button skinned = new Button { Text = "Skinned form", Location = new Point(660, 40), Width = 110 };
			skinned.Click += delegate { ShowSkinnedForm(); };
			Controls.Add(skinned);
		}

		/// <summary>
		/// A small form shaped by a ShapedControl: an ellipse on a magenta background, which the
		/// skin leaves out.
		/// </summary>
		private void ShowSkinnedForm()
		{
			Bitmap shape = new Bitmap(200, 120);
			using (Graphics g = Graphics.FromImage(shape))
			{
				g.Clear(Color.Magenta);
				g.FillEllipse(Brushes.SteelBlue, 0, 0, 200, 120);
				g.DrawString("Skinned", Font, Brushes.White, 70, 52);
			}
			Form form = new Form { StartPosition = FormStartPosition.CenterScreen };
			ShapedControl shaper = new ShapedControl();
			SkinInfo skin = new SkinInfo { ActiveTransColorSource = TransparentColorSource.UpperLeftPixel };
			skin.ActiveImage = shape;
			shaper.SetSkin(form, skin);
			skin.Enabled = true;
			form.Click += delegate { form.Close(); };
			form.Show(this);
		}

		private void SetProgress(int value)
		{
			doneOMeter.Value = value;
			progressPanel.Value = value;
			meterPanel.Value = value;
		}

		private void statusBar_DrawPanel(StatusPanelOwnerEventArgs e)
		{
			using (Brush brush = new SolidBrush(doneOMeter.Value % 2 == 0 ? Color.OrangeRed : Color.Gold))
				e.Graphics.FillRectangle(brush, e.Rectangle);
		}
	}
}
