/*
 * Settings object for an LED label's segments. It holds the segment size in pixels and a style
 * looked up by name through LedLabel.FindSegmentStyle, and it passes character measurement and
 * drawing to that style. Changing Size raises SizeChanged. Changing Style raises StyleChanged and
 * then SizeChanged.
 */
using System;
using System.ComponentModel;
using System.Windows.Forms;
using BriviNix.ElementsEx.Design;

namespace BriviNix.ElementsEx {
	public class LedSegment {
		private const int defaultSegmentSize = 2;
		private const string defaultStyleName = "14 segment";

		private int _size;
		private LedSegmentStyle _style;

		public LedSegment() {
			_size = defaultSegmentSize;
			_style = LedLabel.FindSegmentStyle(defaultStyleName);
		}

		public LedSegment(int size, string styleName) {
			_size = size;
			_style = LedLabel.FindSegmentStyle(styleName);
		}

		[Browsable(false)]
		public int CharacterHeight {
			get { return _style.CharacterHeight(_size); }
		}

		[Browsable(false)]
		public int CharacterWidth {
			get { return _style.CharacterWidth(_size); }
		}

		[Description("The size (in pixels) of each LED segment."), DefaultValue(defaultSegmentSize), Category("Appearance")]
		public int Size {
			get {
				return _size;
			}
			set {
				if (_size != value) {
					// Sizes below 1 are clamped to 1. Because the comparison uses the raw value,
					// setting 0 while the size is already 1 still raises SizeChanged.
					if (value < 1) {
						_size = 1;
					} else {
						_size = value;
					}
					if (SizeChanged != null) {
						SizeChanged(this, EventArgs.Empty);
					}
				}
			}
		}

		[Description("The drawing style of the LED segments."), Category("Appearance"), TypeConverter(typeof(LedSegmentStyleConverter)), DefaultValue(defaultStyleName)]
		public string Style {
			get { return _style.StyleName; }
			set {
				if (_style.StyleName != value) {
					_style = LedLabel.FindSegmentStyle(value);
					// another style also sizes its characters differently
					if (StyleChanged != null) {
						StyleChanged(this, EventArgs.Empty);
					}
					if (SizeChanged != null) {
						SizeChanged(this, EventArgs.Empty);
					}
				}
			}
		}

		protected void ResetSegmentStyle() {
			Style = defaultStyleName;
		}

		protected bool ShouldSerializeSegmentStyle() {
			// True only when the current style name differs from the default "14 segment".
			return !(Style.Equals(defaultStyleName));
		}

		internal bool RenderChar(char ch, char punctuation, LedRenderingArgs args) {
			// Returns the style's result, which tells the caller whether the character was drawn.
			return _style.RenderChar(ch, punctuation, args);
		}
		public event EventHandler SizeChanged;
		public event EventHandler StyleChanged;
	}
}
