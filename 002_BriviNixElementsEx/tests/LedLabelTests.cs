/*
 * Checks the LED label's rendering by counting the pixels that exactly match the fore colour in
 * each character cell. It also checks how a segment of another size resizes the label, and that
 * the clock modes show their colon.
 */
using System.Drawing;
using Xunit;

namespace BriviNix.ElementsEx.Tests
{
	public class LedLabelTests
	{
		/// <summary>
		/// Compares full ARGB values over the cell, with right and bottom edges excluded: the cell
		/// at x w with width w covers x w to 2w-1.
		/// </summary>
		internal static int LitPixels(Bitmap bmp, Rectangle cell, Color on)
		{
			int lit = 0;
			for (int x = cell.Left; x < cell.Right; x++)
				for (int y = cell.Top; y < cell.Bottom; y++)
					if (bmp.GetPixel(x, y).ToArgb() == on.ToArgb())
						lit++;
			return lit;
		}

		[Fact]
		public void FourteenSegmentStyleLightsSegmentsForSupportedCharactersAndNoneForASpace()
		{
			using (LedLabel led = new LedLabel())
			{
				Assert.Equal("14 segment", led.Segment.Style);
				led.Columns = 3;
				// With three columns, A, the space and K take the first, second and third cells.
				led.Text = "A K";
				int w = led.Segment.CharacterWidth, h = led.Segment.CharacterHeight;
				using (Bitmap bmp = new Bitmap(led.Width, led.Height))
				{
					led.DrawToBitmap(bmp, new Rectangle(0, 0, led.Width, led.Height));
					int a = LitPixels(bmp, new Rectangle(0, 0, w, h), led.ForeColor);
					int space = LitPixels(bmp, new Rectangle(w, 0, w, h), led.ForeColor);
					int k = LitPixels(bmp, new Rectangle(2 * w, 0, w, h), led.ForeColor);
					Assert.True(a > 0);
					Assert.True(k > 0);
					// A and K light different numbers of pixels, showing that they use different
					// segments.
					Assert.NotEqual(a, k);
					Assert.Equal(0, space);
				}
			}
		}

		[Fact]
		public void ASegmentOfAnotherSizeKeepsItAndSizesTheLabel()
		{
			using (LedLabel led = new LedLabel { Columns = 4 })
			{
				led.Segment = new LedSegment(3, "7 segment");
				Assert.Equal(3, led.Segment.Size);
				Assert.Equal(4 * led.Segment.CharacterWidth + 4, led.Width);
				Assert.Equal(led.Segment.CharacterHeight + 4, led.Height);
			}
		}

		[Fact]
		public void ClockWithoutFlashingShowsItsColonSteadily()
		{
			using (LedLabel led = new LedLabel())
			{
				foreach (LedBaseClockMode clock in new LedBaseClockMode[] { new LedClockMode(), new Led24HourClockMode() })
				{
					// DisplayText is read twice so that a colon blinking off on either call would
					// fail; with FlashColon false both reads must show it.
					clock.FlashColon = false;
					Assert.Contains(":", clock.DisplayText(led));
					Assert.Contains(":", clock.DisplayText(led));
				}
			}
		}
}
}
