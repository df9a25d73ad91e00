/*
 * Checks display controls by rendering them to bitmaps and sampling pixels. It covers the
 * DoneOMeter's fill, text and range clamping, the LED label in each segment style and display
 * mode, and the design-time converters that list LED modes and styles and rebuild an LedSegment.
 * The painting and lit-pixel helpers come from StatusBarTests and LedLabelTests.
 */
using System;
using System.ComponentModel.Design.Serialization;
using System.Drawing;
using System.Linq;
using BriviNix.ElementsEx.Design;
using Xunit;

namespace BriviNix.ElementsEx.Tests
{
	public class DisplayTests
	{
		[Fact]
		public void DoneOMeterShowsPercentageOrValueHorizontallyAndVertically()
		{
			using (DoneOMeter meter = new DoneOMeter { Width = 100, Height = 40, Maximum = 200, Value = 50 })
			using (Graphics g = meter.CreateGraphics())
			{
				// 50 of a 0 to 200 range is 25%, so the horizontal fill covers about the left 25
				// of 100 pixels: x 5 lies inside it and x 90 beyond it.
				meter.TextStyle = MeterTextStyle.Percentage;
				Bitmap horizontal = (Bitmap)meter.GetControlImage(g);
				Assert.Equal("25%", meter.Text);
				Assert.Equal(meter.DoneColor.ToArgb(), horizontal.GetPixel(5, 5).ToArgb());
				Assert.Equal(meter.BackColor.ToArgb(), horizontal.GetPixel(90, 5).ToArgb());

				meter.TextStyle = MeterTextStyle.Value;
				// Vertically the same quarter fills from the bottom, about the lowest 10 of 40
				// pixels, so y 36 shows the done colour and y 5 the background.
				meter.Orientation = MeterOrientation.Vertical;
				Bitmap vertical = (Bitmap)meter.GetControlImage(g);
				Assert.Equal("50", meter.Text);
				Assert.Equal(meter.DoneColor.ToArgb(), vertical.GetPixel(5, 36).ToArgb());
				Assert.Equal(meter.BackColor.ToArgb(), vertical.GetPixel(5, 5).ToArgb());
			}
		}

		[Fact]
		public void DoneOMeterRangeChangesBringTheValueIntoRange()
		{
			using (DoneOMeter meter = new DoneOMeter { Maximum = 100, Value = 70, TextStyle = MeterTextStyle.Value })
			using (Graphics g = meter.CreateGraphics())
			{
				// Lowering the maximum below the value is expected to pull the value down to 10;
				// Text is checked only after a render.
				meter.Maximum = 10;
				Assert.Equal(10, meter.Value);
				meter.GetControlImage(g);
				Assert.Equal("10", meter.Text);
				// A minimum above the current maximum is expected to push the maximum up, to 250
				// here, and to raise the value to the new minimum.
				meter.Minimum = 150;
				Assert.Equal(250, meter.Maximum);
				Assert.Equal(150, meter.Value);
			}
		}

		[Theory]
		[InlineData("14 segment", "Normal")]
		[InlineData("7 segment", "Normal")]
		[InlineData("14 segment", "Clock")]
		[InlineData("7 segment", "Clock (24 hour)")]
		public void LedLabelRendersItsTextInEachStyleAndMode(string style, string mode)
		{
			using (LedLabel led = new LedLabel { Columns = 8 })
			{
				led.Segment = new LedSegment(2, style);
				led.DisplayMode = mode;
				led.Text = "12345678";
				Bitmap bmp = StatusBarTests.Paint(led);
				// With Columns 8 the label has eight cells of CharacterWidth by CharacterHeight,
				// and the rectangle at x w is the second of them.
				int w = led.Segment.CharacterWidth, h = led.Segment.CharacterHeight;
				// the first two cells always hold a digit (the text, or the hours)
				Assert.True(LedLabelTests.LitPixels(bmp, new Rectangle(w, 0, w, h), led.ForeColor) > 0);
			}
		}

		[Fact]
		public void LedLabelWithoutTextPaints()
		{
			using (LedLabel led = new LedLabel())
			{
				Bitmap bmp = StatusBarTests.Paint(led);
				Assert.Equal(0, LedLabelTests.LitPixels(bmp, new Rectangle(0, 0, led.Width, led.Height), led.ForeColor));
			}
		}

		[Fact]
		public void LedConvertersListAndDescribeTheRegisteredModesStylesAndSegments()
		{
			LedDisplayModeConverter modes = new LedDisplayModeConverter();
			// The standard values are sorted before comparing, so the order in which modes and
			// styles are registered does not matter.
			Assert.Equal(new[] { "Clock", "Clock (24 hour)", "Normal" }, modes.GetStandardValues(null).Cast<string>().OrderBy(s => s).ToArray());
			Assert.Equal("Clock", modes.ConvertToString("Clock"));
			LedSegmentStyleConverter styles = new LedSegmentStyleConverter();
			Assert.Equal(new[] { "14 segment", "7 segment" }, styles.GetStandardValues(null).Cast<string>().OrderBy(s => s).ToArray());
			Assert.True(styles.GetStandardValuesExclusive(null));

			LedSegmentConverter segments = new LedSegmentConverter();
			LedSegment segment = new LedSegment(3, "7 segment");
			Assert.Equal("size 3, 7 segment", segments.ConvertToString(segment));
			// An InstanceDescriptor is what designer code serialization uses to rebuild a value,
			// and invoking it must give back the same size and style.
			InstanceDescriptor descriptor = (InstanceDescriptor)segments.ConvertTo(segment, typeof(InstanceDescriptor));
			LedSegment rebuilt = (LedSegment)descriptor.Invoke();
			Assert.Equal(3, rebuilt.Size);
			Assert.Equal("7 segment", rebuilt.Style);
		}
	}
}
