/*
 * Implements a simple left-to-right calculator. It turns button presses into digit entry, operator
 * chaining, unary functions and memory operations on a single current value. Digits build that
 * value through AppendDigit, which keeps a stack of earlier values so Backspace can undo them.
 * Binary operators store the current value and the pending operator, and apply the previous
 * pending operator first. Tape events report each operand, result and clear to subscribers.
 */
using System;
using System.Collections;
using System.Globalization;
namespace BriviNix.ElementsEx
{
	[Serializable]
	internal class CalcEngine
	{
		private const int cMaxFixedDecimals = 17;

		private double _value;
		private double _memory;

		/// <summary>
		/// Left operand and running total of a chain; after an operator it holds the value shown
		/// when that operator was pressed.
		/// </summary>
		private double cLastValue;
		/// <summary>
		/// -1 means general formatting; 0 to 17 means a fixed number of decimal places once a
		/// result has been calculated.
		/// </summary>
		private int _decimals = -1;
		/// <summary>
		/// Operator waiting for its right operand; None means nothing is pending.
		/// </summary>
		private CalculatorButton cLastOp = CalculatorButton.None;
		/// <summary>
		/// True while a number is being typed; the next digit extends the value instead of starting
		/// a new one.
		/// </summary>
		private bool cAllowBackup;
		/// <summary>
		/// 0 means no decimal point yet, 1 means the point was pressed, and n means n-1 fraction
		/// digits have been entered.
		/// </summary>
		private int cDecimalPlaceEntry;

		private NumberFormatInfo cNfi;
		/// <summary>
		/// Earlier values during entry, newest at index 0, popped by RemoveDigit.
		/// </summary>
		private ArrayList cBackupList;

		// Declare the delegate.
		public delegate void CalcTapeEventHandler(
			object sender,
			CalcTapeEventArgs e);

		// Declare the event.
		public event CalcTapeEventHandler CalcTapeNotify;

		public CalcEngine()
		{
			cBackupList = new ArrayList();
			// A private writable format, seeded with the current culture's separators, lets the
			// separator properties change display formatting without touching the culture.
			cNfi = new NumberFormatInfo();
			cNfi.NumberDecimalSeparator = NumberFormatInfo.CurrentInfo.NumberDecimalSeparator;
			cNfi.NumberGroupSeparator = NumberFormatInfo.CurrentInfo.NumberGroupSeparator;
		}
		public double Value
		{
			get{ return _value; }

			set
			{
				// Clear ends any entry in progress, so the next digit replaces the assigned value
				// instead of extending it.
				this.Clear();
				_value = value;
			}
		}
		public double Memory
		{
			get{ return _memory; }
		}
		public string DecimalSeparator
		{
			get{ return cNfi.NumberDecimalSeparator; }

			set{ cNfi.NumberDecimalSeparator = value; }
		}
		public string GroupSeparator
		{
			get{ return cNfi.NumberGroupSeparator; }

			set{ cNfi.NumberGroupSeparator = value; }
		}
		public int Decimals
		{
			get{ return _decimals; }

			set
			{
				// Clamped, so 20 becomes 17 and any negative becomes -1.
				if(value >= 0)
				{
					if(value > cMaxFixedDecimals)
						_decimals = cMaxFixedDecimals;
					else
						_decimals = value;
				}
				else
				{
					_decimals = -1;
				}
			}
		}
		public string DisplayText
		{
			get
			{
				if(cAllowBackup)
				{
					if(cDecimalPlaceEntry > 0) // show the decimal places entered so far
					{
						// Fraction digits entered so far is one less than the counter, so typing
						// "12." shows "12" and "12.5" shows "12.5".
						cNfi.NumberDecimalDigits = (cDecimalPlaceEntry - 1);
						return _value.ToString("F", cNfi);
					}
					else
						return _value.ToString();
				}
				else
				{
					// the number has been calculated so use the fixed standard
					if(_decimals >= 0)
					{
						cNfi.NumberDecimalDigits = _decimals;
						return _value.ToString("F", cNfi);
					}
					else
						return _value.ToString();
				}
			}

			set
			{
				// If the text cannot be converted, the exception is dropped and the value stays at
				// the 0.0 set by Clear.
				this.Clear();

				try
				{
					_value = Convert.ToDouble(value);
				}
				catch {}
			}
		}
		public void Clear()
		{
			this._value = 0.0;
			this.cAllowBackup = false;
			this.cDecimalPlaceEntry = 0;
			this.cBackupList.Clear();
		}
		/// <summary>
		/// Any identity without a case here, including None, throws.
		/// </summary>
		public void ButtonPress(CalculatorButton button)
		{
			switch(button)
			{
				case CalculatorButton.Add:
					this.PerformAdd();
					break;
				case CalculatorButton.Backspace:
					this.RemoveDigit();
					break;
				case CalculatorButton.ChangeSign:
					this.PerformChangeSign();
					break;
				case CalculatorButton.Clear:
					this.PerformClear();
					break;
				case CalculatorButton.ClearEntry:
					this.PerformClearEntry();
					break;
				case CalculatorButton.Decimal:
					this.AppendDigit(-1);
					break;
				case CalculatorButton.Divide:
					this.PerformDivide();
					break;
				case CalculatorButton.Eight:
					this.AppendDigit(8);
					break;
				case CalculatorButton.Equal:
					this.PerformEqual();
					break;
				case CalculatorButton.Five:
					this.AppendDigit(5);
					break;
				case CalculatorButton.Four:
					this.AppendDigit(4);
					break;
				case CalculatorButton.Invert:
					this.PerformInvert();
					break;
				case CalculatorButton.MemoryAdd:
					this.PerformMemAdd();
					break;
				case CalculatorButton.MemoryClear:
					this.PerformMemClear();
					break;
				case CalculatorButton.MemoryRecall:
					this.PerformMemRecall();
					break;
				case CalculatorButton.MemoryStore:
					this.PerformMemStore();
					break;
				case CalculatorButton.MemorySubtract:
					this.PerformMemSubtract();
					break;
				case CalculatorButton.Multiply:
					this.PerformMultiply();
					break;
				case CalculatorButton.Nine:
					this.AppendDigit(9);
					break;
				case CalculatorButton.One:
					this.AppendDigit(1);
					break;
				case CalculatorButton.Percent:
					this.PerformPercent();
					break;
				case CalculatorButton.Seven:
					this.AppendDigit(7);
					break;
				case CalculatorButton.Six:
					this.AppendDigit(6);
					break;
				case CalculatorButton.SquareRoot:
					this.PerformSqrt();
					break;
				case CalculatorButton.Subtract:
					this.PerformSubtract();
					break;
				case CalculatorButton.Three:
					this.AppendDigit(3);
					break;
				case CalculatorButton.Two:
					this.AppendDigit(2);
					break;
				case CalculatorButton.Zero:
					this.AppendDigit(0);
					break;
				default:
					throw new System.Exception("CalcEngine: Invalid Button ID");
			}
		}
		/// <summary>
		/// Operators apply the previously pending one first, with no precedence: 2 + 3 * shows 5
		/// and keeps 5 as the left operand for the multiply.
		/// </summary>
		public void PerformAdd()
		{
			OnTapeNotify(CalculatorOperation.Add, this._value);
			if(this.cLastOp != CalculatorButton.None)
				DoTwoOperandMath(this.cLastOp);

			this.cLastOp = CalculatorButton.Add;
			this.cLastValue = this._value;
			this.cAllowBackup = false;
			this.cDecimalPlaceEntry = 0;
		}
		public void PerformSubtract()
		{
			OnTapeNotify(CalculatorOperation.Subtract, this._value);
			if(this.cLastOp != CalculatorButton.None)
				DoTwoOperandMath(this.cLastOp);

			this.cLastOp = CalculatorButton.Subtract;
			this.cLastValue = this._value;
			this.cAllowBackup = false;
			this.cDecimalPlaceEntry = 0;
		}
		public void PerformMultiply()
		{
			OnTapeNotify(CalculatorOperation.Multiply, this._value);
			if(this.cLastOp != CalculatorButton.None)
				DoTwoOperandMath(this.cLastOp);

			this.cLastOp = CalculatorButton.Multiply;
			this.cLastValue = this._value;
			this.cAllowBackup = false;
			this.cDecimalPlaceEntry = 0;
		}
		public void PerformDivide()
		{
			OnTapeNotify(CalculatorOperation.Divide, this._value);
			if(this.cLastOp != CalculatorButton.None)
				DoTwoOperandMath(this.cLastOp);

			this.cLastOp = CalculatorButton.Divide;
			this.cLastValue = this._value;
			this.cAllowBackup = false;
			this.cDecimalPlaceEntry = 0;
		}
		/// <summary>
		/// Raises two tape events, first the right operand with None and then the result with
		/// Equal; 8 - 3 = computes 8-3 into both cLastValue and _value, giving 5.
		/// </summary>
		public void PerformEqual()
		{
			OnTapeNotify(CalculatorOperation.None, this._value);
			if(this.cLastOp != CalculatorButton.None)
				DoTwoOperandMath(this.cLastOp);
			this.cLastOp = CalculatorButton.None;
			cAllowBackup = false;
			this.cDecimalPlaceEntry = 0;
			OnTapeNotify(CalculatorOperation.Equal, this._value);
		}
		public void PerformChangeSign()
		{
			_value = (-_value);
		}
		public void PerformInvert()
		{
			_value = (1.0/_value);
			this.cAllowBackup = false;
			this.cDecimalPlaceEntry = 0;
		}
		public void PerformSqrt()
		{
			_value = System.Math.Sqrt(_value);
			this.cAllowBackup = false;
			this.cDecimalPlaceEntry = 0;
		}
		/// <summary>
		/// With a pending operator the percent is taken of the left operand, so 200 + 10 % gives
		/// 20; with none, 10 % gives 0.1.
		/// </summary>
		public void PerformPercent()
		{
			_value = (_value/100.0);
			if(this.cLastOp != CalculatorButton.None)
				_value = (_value * this.cLastValue);
			this.cAllowBackup = false;
			this.cDecimalPlaceEntry = 0;
		}
		/// <summary>
		/// Unlike clear entry, this also drops the pending operator and operand; memory keeps its
		/// value.
		/// </summary>
		public void PerformClear()
		{
			Clear();
			this.cLastOp = CalculatorButton.None;
			this.cLastValue = 0.0;
			this.cAllowBackup = false;
			this.cDecimalPlaceEntry = 0;
			OnTapeNotify(CalculatorOperation.Clear, this._value);
		}
		/// <summary>
		/// The pending operator and left operand survive, so 8 - 4 CE 3 = gives 5.
		/// </summary>
		public void PerformClearEntry()
		{
			this.Clear();
			this.cAllowBackup = false;
			this.cDecimalPlaceEntry = 0;
		}
		/// <summary>
		/// Memory operations end digit entry, so the next digit starts a new number.
		/// </summary>
		public void PerformMemAdd()
		{
			_memory += _value;
			this.cAllowBackup = false;
			this.cDecimalPlaceEntry = 0;
		}
		public void PerformMemSubtract()
		{
			_memory -= _value;
			this.cAllowBackup = false;
			this.cDecimalPlaceEntry = 0;
		}
		public void PerformMemStore()
		{
			_memory = _value;
			this.cAllowBackup = false;
			this.cDecimalPlaceEntry = 0;
		}
		public void PerformMemRecall()
		{
			_value = _memory;
			this.cAllowBackup = false;
			this.cDecimalPlaceEntry = 0;
		}
		public void PerformMemClear()
		{
			_memory = 0.0;
			this.cAllowBackup = false;
			this.cDecimalPlaceEntry = 0;
		}
		/// <summary>
		/// The result goes into both fields, so a further operator or Equal can chain from it.
		/// </summary>
		private void DoTwoOperandMath(CalculatorButton opId)
		{
			switch(opId)
			{
				case CalculatorButton.Add:
					cLastValue += _value;
					_value = cLastValue;
					break;
				case CalculatorButton.Divide:
					cLastValue /= _value;
					_value = cLastValue;
					break;
				case CalculatorButton.Multiply:
					cLastValue *= _value;
					_value = cLastValue;
					break;
				case CalculatorButton.Subtract:
					cLastValue -= _value;
					_value = cLastValue;
					break;
				default:
					break;
			}
		}
		/// <summary>
		/// -1 means the decimal point; otherwise the digit is placed at the next integer or
		/// fraction position.
		/// </summary>
		private void AppendDigit(int newDigit)
		{
			double tmpVal;

			// The first keypress after an operator, result or clear starts a new number from 0;
			// later ones save the current value for Backspace.
			if(!cAllowBackup)
				Clear();
			else
				this.cBackupList.Insert(0, this._value); //backup

			this.cAllowBackup = true;

			// Decimal point pressed
			if(newDigit == -1)
			{
				// A repeated decimal point is ignored apart from the backup pushed above.
				if(this.cDecimalPlaceEntry == 0)
					this.cDecimalPlaceEntry = 1;
				return;
			}

			tmpVal = 1;

			// Typing 12 . 5 gives tmpVal 10^-1 here and 12 + 0.5 = 12.5; without a point the value
			// is shifted left, so 1 then 2 gives 12.
			if(this.cDecimalPlaceEntry > 0)
			{
				tmpVal = System.Math.Pow(10, -this.cDecimalPlaceEntry); 
				this.cDecimalPlaceEntry++;
			}
			else
			{
				this._value *= 10.0;
			}

			// Negative values grow away from zero: -1 followed by 2 gives -10 - 2 = -12.
			if(this._value >= 0.0)
			{
				this._value += (this.cDecimalPlaceEntry > 0 ? tmpVal * (double)newDigit : (double)newDigit);
			}
			else
			{
				this._value -= (this.cDecimalPlaceEntry > 0 ? tmpVal * (double)newDigit : (double)newDigit);
			}

		}
		private void RemoveDigit()
		{
			double tmpVal;

			// Backspace has no effect unless a number is being typed.
			if(cAllowBackup == true)
			{
				if(this.cBackupList.Count > 0)
				{
					tmpVal = (double)this.cBackupList[0];
					// The backed-up magnitude gets the sign of the current value, so a sign change
					// made during entry is kept.
					if(this._value < 0)
						_value = (tmpVal < 0 ? tmpVal : 0.0 - tmpVal);
					else
						_value = (tmpVal < 0 ? 0.0 - tmpVal : tmpVal);
					this.cBackupList.RemoveAt(0);
				}
				else // last digit removed
				{
					// Once there are no backups left, the value becomes 0 and entry ends.
					this._value = 0.0;
					this.cAllowBackup = false;
					return;
				}

				// step back one decimal place if any were entered
				if(this.cDecimalPlaceEntry > 0)
					this.cDecimalPlaceEntry--;
			}
		}
		/// <summary>
		/// The event is raised only when at least one handler is attached.
		/// </summary>
		private void OnTapeNotify(CalculatorOperation operation, double Value)
		{
			if (CalcTapeNotify != null)
				CalcTapeNotify(this, new CalcTapeEventArgs(operation, Value));
		}
	}
}
