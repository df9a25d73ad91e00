/*
 * Display modes for an LED label. Each mode supplies a name, a refresh interval in milliseconds
 * and the text to show when asked. The normal mode returns the label's _upperCaseText field with a
 * refresh of 0. The clock modes share a colon-flashing state in LedBaseClockMode, refresh every
 * 1000 ms, and build a time string from the local clock on each DisplayText call.
 */
using System;
using System.ComponentModel;

namespace BriviNix.ElementsEx {
	[Serializable]
	public abstract class LedDisplayMode {

		[Browsable(false)]
		public abstract string ModeName { get; }

		[Description("The frequency (in milliseconds) at which the display of the label is updated")]
		public abstract int RefreshRate { get; }

		public abstract string DisplayText(LedLabel ledLabel);
	}

	[Serializable]
	public class LedNormalMode : LedDisplayMode {
		public override string ModeName {
			get { return "Normal"; }
		}

		public override int RefreshRate {
			get { return 0; }
		}

		public override string DisplayText(LedLabel ledLabel) {
			return ledLabel._upperCaseText;
		}
	}

	[Serializable]
	public class LedBaseClockMode : LedDisplayMode {

		[DefaultValue(true)]
		[Description("Indicates whether the colon should flash off and on.")]
		public bool FlashColon {
			get { return _flashColon; }
			set { 
				_flashColon = value; 
				// Turning flashing off forces the colon back on, so the clock cannot stay stuck
				// with the colon hidden.
				if (!_flashColon) {
					_colonVisible = true;
				}
			}
		}

		public override string ModeName {
			get { return "<do not register this mode>"; }
		}

		public override int RefreshRate {
			get { return 1000; }
		}

		protected bool ColonVisible {
			get { return _colonVisible; }
			set { _colonVisible = value; }
		}


		public override string DisplayText(LedLabel ledLabel) {
			return String.Empty;
		}

		private bool _flashColon = true;
		private bool _colonVisible = true;
	}

	[Serializable]
	public class LedClockMode : LedBaseClockMode {

		public override string ModeName {
			get { return "Clock"; }
		}

		public override string DisplayText(LedLabel ledLabel) {
			DateTime now = DateTime.Now;
			TimeSpan time = now.TimeOfDay;
			if (FlashColon) {
				// The colon toggles on each call, so its blink rate follows how often DisplayText
				// is called and not the clock itself.
				ColonVisible = !ColonVisible;
			}
			bool isPM = (time.Hours >= 12);
			// Example: 13:05 gives displayHours 1 and " 1:05 PM", padded to two columns by {0,2}.
			// 00:30 maps hour 0 to 12 and gives "12:30 AM".
			int displayHours = time.Hours % 12;
			if (displayHours == 0) {
				displayHours = 12;
			}
			return String.Format("{0,2}{1}{2:d2} {3}", displayHours, ColonVisible ? ":" : " ", time.Minutes, isPM ? "PM" : "AM");
		}
	}

	[Serializable]
	public class Led24HourClockMode : LedBaseClockMode {

		public override string ModeName {
			get { return "Clock (24 hour)"; }
		}

		public override string DisplayText(LedLabel ledLabel) {
			TimeSpan time = DateTime.Now.TimeOfDay;
			if (FlashColon) {
				ColonVisible = !ColonVisible;
			}
			// Example: 09:07 gives " 9:07". A hidden colon is replaced by a space, so the string
			// keeps the same width.
			return String.Format("{0,2}{1}{2:d2}", time.Hours, ColonVisible ? ":" : " ", time.Minutes);
		}
	}
}
