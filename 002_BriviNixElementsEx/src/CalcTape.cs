/*
 * Keeps a scrolling, owner-drawn tape of calculator entries. AddToTape appends each value with an
 * operation suffix, then AdjustItemCount trims the oldest lines to MaxItemCount and scrolls to the
 * newest. OnDrawItem paints each line right-aligned, or paints the "#" marker as a horizontal
 * rule. Copy puts the whole tape on the clipboard as text. CalcTapeEventArgs carries an operation
 * and a value as read-only properties.
 */
using System;
using System.Windows.Forms;
using System.Drawing;
using System.Text;

namespace BriviNix.ElementsEx
{
	[Serializable]
	internal class CalcTape : ListBox
	{
        private int _maxItemCount = 99;

		public CalcTape()
		{
			ScrollAlwaysVisible = true;
			SelectionMode = SelectionMode.None;
			DrawMode = DrawMode.OwnerDrawFixed;
			float fontSize = Font.Size;
			// Keeps the inherited size but switches to a fixed-width face so the digits of
			// right-aligned entries line up.
			Font = new Font("Courier New", fontSize);
			UseTabStops = true ;

		}
        public int MaxItemCount
        {
            get { return _maxItemCount; }
            set 
            {
                // Lowering the limit trims the existing tape at once rather than waiting for the
                // next add.
                _maxItemCount = value; 
                AdjustItemCount();
            }
        }
		public void AddToTape(CalculatorOperation operation, double Value)
		{
			switch(operation)
			{
				case CalculatorOperation.Add:
					Items.Add(Value.ToString() + "  +");
					break;
				case CalculatorOperation.Divide:
					Items.Add(Value.ToString() + "  /");
					break;
				case CalculatorOperation.Equal:
					Items.Add(Value.ToString() + "  *");
					// This entry is a marker that OnDrawItem draws as a rule under the result, not
					// as text.
					Items.Add("#");
					break;
				case CalculatorOperation.Multiply:
					Items.Add(Value.ToString() + "  x");
					break;
				case CalculatorOperation.Subtract:
					Items.Add(Value.ToString() + "  -");
					break;
				case CalculatorOperation.None:
					Items.Add(Value.ToString() + "  =");
					break;
				case CalculatorOperation.Clear:
					break;
				default:
					//do nothing
					break;
			}
            // Runs for every operation, including Clear and unlisted ones that add nothing, so the
            // tape is trimmed and scrolled after each call.
            AdjustItemCount();
			Parent.Focus();
		}
		
		public void Copy()
		{
			StringBuilder sb = new StringBuilder();
			for(int i = 0; i < Items.Count; i++)
			{
				sb.Append(Items[i] as string);
				sb.Append(Environment.NewLine);
			}
			
			// Passing true keeps the text on the clipboard after the application exits; separator
			// entries are copied as "#" lines.
			Clipboard.SetDataObject(sb.ToString(), true);
		}

		protected override void OnDrawItem(DrawItemEventArgs e)
		{
			Rectangle dRect = e.Bounds;

			if(e.Index >= 0)
			{
				string label = (string)Items[e.Index];
				if(label == "#")
				{
    				
					Pen pen = new Pen(System.Drawing.Color.Black);
					int start = dRect.Left +4;
					int height = dRect.Top + dRect.Height/2;
					e.Graphics.DrawLine(pen, start, height, dRect.Right-4, height);
					pen.Dispose();
					return;
				}

				SolidBrush myBrush = new SolidBrush(System.Drawing.Color.Black);
			
				int strWidth = CanvasUtilities.TextWidth(label ,Font, e.Graphics);
				// Right-aligns the label: in a 150-pixel row a 40-pixel label starts at x 110.
				int x_start = dRect.Width - strWidth;
				int y = dRect.Top;
				e.Graphics.DrawString(label, Font, myBrush, 
					x_start, y);
				myBrush.Dispose();
			}
		}

        private void AdjustItemCount()
        {
            // Removes from the front, so the oldest entries go first; with a limit of 99 and 101
            // items, two are removed.
            while(Items.Count > _maxItemCount)
                Items.RemoveAt(0);
            TopIndex = Items.Count-1;
        }

	}

	internal class CalcTapeEventArgs : System.EventArgs
	{
		private double _value = 0;
		private CalculatorOperation _operation = CalculatorOperation.None;
		public CalcTapeEventArgs(CalculatorOperation operation, double Value)
		{
			_operation = operation;
			_value = Value;
		}

		public CalculatorOperation Operation
		{
			get{return _operation;}
		}
		public double Value
		{
			get{return _value;}
		}
	}
}
