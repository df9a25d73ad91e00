/*
 * Seven-segment LED style covering the space and the digits 0 to 9. Each character is a table of
 * seven on/off flags. RenderChar walks all seven elements and paints lit ones in OnColor and unlit
 * ones in OffColor, so every character draws its full frame. Coordinates come from two fixed
 * tables: hexagons filled as polygons for segment size 2 and above, or single lines for size 1.
 */
using System;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Collections.Specialized;

namespace BriviNix.ElementsEx {
	[Serializable]
	public class SevenSegmentStyle : LedSegmentStyle {
		private const int ELEMENT_COUNT = 7;
		private const int POINT_COUNT = 6;

		private static HybridDictionary _characters;

		/// <summary>
		/// Rows follow the flag order: top, upper left, upper right, middle, lower left, lower
		/// right, bottom. For example, '1' lights only rows 2 and 5.
		/// </summary>
		private static readonly Point[,] Elements = new Point[ELEMENT_COUNT, POINT_COUNT] {
			{ new Point(3, 3), new Point(4, 2), new Point(12, 2), new Point(13, 3), new Point(12, 4), new Point(4, 4) },
			{ new Point(3, 4), new Point(4, 5), new Point(4, 13), new Point(3, 14), new Point(2, 13), new Point(2, 5) },
			{ new Point(13, 4), new Point(14, 5), new Point(14, 13), new Point(13, 14), new Point(12, 13), new Point(12, 5) },
			{ new Point(3, 15), new Point(4, 14), new Point(12, 14), new Point(13, 15), new Point(12, 16), new Point(4, 16) },
			{ new Point(3, 16), new Point(4, 17), new Point(4, 25), new Point(3, 26), new Point(2, 25), new Point(2, 17) },
			{ new Point(13, 16), new Point(14, 17), new Point(14, 25), new Point(13, 26), new Point(12, 25), new Point(12, 17) },
			{ new Point(3, 27), new Point(4, 26), new Point(12, 26), new Point(13, 27), new Point(12, 28), new Point(4, 28) }
		};

		private static readonly Point[,] ThinElements = new Point[ELEMENT_COUNT, 2] {
			{ new Point(3, 2), new Point(9, 2) },
			{ new Point(2, 3), new Point(2, 9) },
			{ new Point(10, 3), new Point(10, 9) },
			{ new Point(3, 10), new Point(9, 10) },
			{ new Point(2, 11), new Point(2, 17) },
			{ new Point(10, 11), new Point(10, 17) },
			{ new Point(3, 18), new Point(9, 18) }
		};

		static SevenSegmentStyle() {
			// The dictionary uses case-sensitive keys and is filled once, shared by all instances.
			// The keys are boxed chars, so lookups must also pass a char.
			_characters = new HybridDictionary(false);
			_characters.Add(' ', new LedCharacterSegments(' ', new int[] { 0, 0, 0, 0, 0, 0, 0 }));
			_characters.Add('0', new LedCharacterSegments('0', new int[] { 1, 1, 1, 0, 1, 1, 1 }));
			_characters.Add('1', new LedCharacterSegments('1', new int[] { 0, 0, 1, 0, 0, 1, 0 }));
			_characters.Add('2', new LedCharacterSegments('2', new int[] { 1, 0, 1, 1, 1, 0, 1 }));
			_characters.Add('3', new LedCharacterSegments('3', new int[] { 1, 0, 1, 1, 0, 1, 1 }));
			_characters.Add('4', new LedCharacterSegments('4', new int[] { 0, 1, 1, 1, 0, 1, 0 }));
			_characters.Add('5', new LedCharacterSegments('5', new int[] { 1, 1, 0, 1, 0, 1, 1 }));
			_characters.Add('6', new LedCharacterSegments('6', new int[] { 1, 1, 0, 1, 1, 1, 1 }));
			_characters.Add('7', new LedCharacterSegments('7', new int[] { 1, 0, 1, 0, 0, 1, 0 }));
			_characters.Add('8', new LedCharacterSegments('8', new int[] { 1, 1, 1, 1, 1, 1, 1 }));
			_characters.Add('9', new LedCharacterSegments('9', new int[] { 1, 1, 1, 1, 0, 1, 0 }));
		}

		public override string StyleName {
			get { return "7 segment"; }
		}

		public override int CharacterHeight(int segmentSize) {
			// Example: size 1 gives 20x12 (height by width), size 2 gives 30x17, and size 3 gives
			// 60x34. CharacterWidth follows the same pattern with 12 and 17.
			return (segmentSize == 1) ? 20 : (30 * (segmentSize - 1));
		}

		public override int CharacterWidth(int segmentSize) {
			return (segmentSize == 1) ? 12 : (17 * (segmentSize - 1));
		}

		protected Point[] GetRelativePoints(LedRenderingArgs args, int el) {
			Point[] points;
			if (args.SegmentSize > 1) {
				points = new Point[POINT_COUNT];
				for (int j = 0; j < POINT_COUNT; j++) {
					// Size 2 uses the outline table unscaled and offsets it by 1 pixel, which fits
					// within 17x30. Larger sizes scale by size-1. Example: point (4,2) at size 3
					// with origin (10,0) becomes (18,4).
					if (args.SegmentSize == 2) {
						points[j].X = Elements[el, j].X + args.X + 1;
						points[j].Y = Elements[el, j].Y + args.Y + 1;
					} else {
						points[j].X = Elements[el, j].X * (args.SegmentSize - 1) + args.X;
						points[j].Y = Elements[el, j].Y * (args.SegmentSize - 1) + args.Y;
					}
				}
			} else {
				// At size 1 each element is just a two-point line taken from the thin table.
				points = new Point[2];
				for (int j = 0; j < 2; j++) {
					points[j].X = ThinElements[el, j].X + args.X;
					points[j].Y = ThinElements[el, j].Y + args.Y;
				}
			}
			return points;
		}

		public override bool IsCharacterSupported(char ch) {
			return _characters.Contains(ch);
		}

		public override bool RenderChar(char ch, char punctuation, LedRenderingArgs args) {
			LedCharacterSegments characterSegments = null;
			if (IsCharacterSupported(ch)) {
				characterSegments = (LedCharacterSegments)_characters[ch];
			} else {
				// Unsupported characters fall back to the blank entry, so they render as an unlit
				// frame, and the method still returns true.
				characterSegments = (LedCharacterSegments)_characters[' '];
			}
			if (characterSegments != null) {
				for (int i = 0; i < characterSegments.SegmentCount; i++) {
					Color foreColor;
					if (characterSegments[i]) {
						foreColor = args.OnColor;
					} else {
						foreColor = args.OffColor;
					}
					Point[] points = GetRelativePoints(args, i);
					if (args.SegmentSize > 1) {
						using (SolidBrush brush = new SolidBrush(foreColor))
						args.Graphics.FillPolygon(brush, points, FillMode.Alternate);
					} else {
						using (Pen pen = new Pen(foreColor))
						args.Graphics.DrawLine(pen, points[0], points[1]);
					}
				}
				return true;
			}
			return false;
		}
	}
}
