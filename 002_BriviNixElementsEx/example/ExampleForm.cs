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

		[STAThread]
		public static void Main()
		{
			Application.Run(new ExampleForm());
		}

		public ExampleForm()
		{
			Text = "ElementsEx example";
			ClientSize = new Size(780, 520);

			LedLabel ledText = new LedLabel { Location = new Point(10, 10), Columns = 10 };
			ledText.Text = "ELEMENTS 1";
			LedLabel ledClock = new LedLabel { Location = new Point(10, 90), Columns = 8, DisplayMode = "Clock" };
			ledClock.Segment = new LedSegment(2, "7 segment");
			doneOMeter.SetBounds(10, 160, 200, 24);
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
