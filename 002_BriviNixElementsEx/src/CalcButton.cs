/*
 * Represents one calculator key: which button it is, where it sits as a rectangle, whether it is
 * visible or pressed, and what colour its text uses. The caption comes from the button identity
 * rather than being stored, and mouse hit testing checks the key's rectangle.
 */
using System;
using System.Drawing;
namespace BriviNix.ElementsEx
{
	[Serializable]
	internal class CalcButton
	{
		private CalculatorButton _id;
		/// <summary>
		/// Area the key covers, in the coordinates that ContainsPoint callers pass in; it stays
		/// empty until Position is set, so hit tests fail until then.
		/// </summary>
		private Rectangle _position;
		private bool _visible;
		private bool _pressed;
		private Color _textColor;

		public CalcButton(CalculatorButton id)
		{
			this._id = id;
		}
		public CalculatorButton ID
		{
			get{ return _id; }

			set{ _id = value; }
		}
		public Rectangle Position
		{
			get{ return _position; }
			
			set{ _position = value; }
		}
		public Color TextColor
		{
			get{ return _textColor; }

			set{ _textColor = value; }
		}
		public bool Visible
		{
			get{ return _visible; }

			set{ _visible = value; }
		}
		/// <summary>
		/// The caption is computed on each read from _id, so changing ID also changes the text; any
		/// identity without a case here, such as None, gets an empty caption.
		/// </summary>
		public string Text
		{
			get
			{
				switch(_id)
				{
					case CalculatorButton.Add:
						return "+";
					case CalculatorButton.Backspace:
						return "Back";
					case CalculatorButton.ChangeSign:
						return "+/-";
					case CalculatorButton.Clear:
						return "C";
					case CalculatorButton.ClearEntry:
						return "CE";
					case CalculatorButton.ClearTape:
						return "CT";
					case CalculatorButton.Decimal:
						return ".";
					case CalculatorButton.Divide:
						return "/";
					case CalculatorButton.Eight:
						return "8";
					case CalculatorButton.Equal:
						return "=";
					case CalculatorButton.Five:
						return "5";
					case CalculatorButton.Four:
						return "4";
					case CalculatorButton.Invert:
						return "1/x";
					case CalculatorButton.MemoryAdd:
						return "M+";
					case CalculatorButton.MemoryClear:
						return "MC";
					case CalculatorButton.MemoryRecall:
						return "MR";
					case CalculatorButton.MemoryStore:
						return "MS";
					case CalculatorButton.MemorySubtract:
						return "M-";
					case CalculatorButton.Multiply:
						return "*";
					case CalculatorButton.Nine:
						return "9";
					case CalculatorButton.One:
						return "1";
					case CalculatorButton.Percent:
						return "%";
					case CalculatorButton.Seven:
						return "7";
					case CalculatorButton.Six:
						return "6";
					case CalculatorButton.SquareRoot:
						return "sqrt";
					case CalculatorButton.Subtract:
						return "-";
					case CalculatorButton.Three:
						return "3";
					case CalculatorButton.Two:
						return "2";
					case CalculatorButton.Zero:
						return "0";
					default:
						return "";
				}
			}
		}
		public bool Pressed
		{
			get{ return _pressed; }
			
			set{ _pressed = value; }
		}
		/// <summary>
		/// Rectangle.Contains includes the left and top edges but not the right and bottom ones, so
		/// for a position of (10,10,20,20) the point (10,10) hits and (30,10) misses.
		/// </summary>
		public bool ContainsPoint(Point point)
		{
			return _position.Contains(point);
		}
		public bool ContainsPoint(int x, int y)
		{
			return _position.Contains(x, y);
		}
	}
}
