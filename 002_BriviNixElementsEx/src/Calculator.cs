/*
 * Implements a self-drawn Windows Forms calculator control: 29 painted keys, a display band and an
 * optional CalcTape child control, with input passed to a CalcEngine. InitializeComponent creates
 * the tape, engine and buttons, applies colors, then runs PlaceButtons, and only after that sets
 * cCalcInitialized, which later resize, font and color changes check before laying out or
 * repainting. PlaceButtons computes every key and display rectangle from the client size, the font
 * height and the tape and memory flags, and OnPaint draws from those rectangles and the engine's
 * DisplayText. A mouse press marks one key; the release sends its ID to the engine (or clears the
 * tape) and raises CalcButtonPressed, and typed characters are mapped to keys the same way. The
 * engine's tape notifications are added to the tape only while it is shown.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

using BriviNix.ElementsEx.Bitmaps;

namespace BriviNix.ElementsEx
{
	#region Constant and Delegate definitions

	//
	// CalcButtonPressed event
	//
	public class CalcButtonEventArgs : EventArgs
	{
		/// <summary>
		/// Starts as None, but the only constructor always overwrites it with the key that was
		/// pressed.
		/// </summary>
		private CalculatorButton _button = CalculatorButton.None;

		/// <summary>
		/// Built both for keys clicked with the mouse and for characters that OnKeyPress maps to a
		/// key.
		/// </summary>
		public CalcButtonEventArgs(CalculatorButton button)
		{
			_button = button;
		}

		public CalculatorButton Button
		{
			get { return _button; }
		}
	}
	
	#endregion
	
	#region Calculator class

	//=================================================================================
	// Calculator
	//=================================================================================
	[ToolboxBitmap(typeof(Utilities), "Calculator.bmp")]
	[ToolboxItem(true)]
	[Serializable]
	public class Calculator : ExBaseControl
	{
		#region Constants
		/// <summary>
		/// Besides being the default height, PlaceButtons uses this value as a width threshold:
		/// client widths over 200 get 4-pixel gaps and 6-pixel margins instead of 2 and 4.
		/// </summary>
		private const int	calcDefHeight = 200;
		/// <summary>
		/// OnResize enforces this minimum only while the tape is hidden; with the tape shown it
		/// enforces 120 plus the tape height instead.
		/// </summary>
		private const int	calcMinHeightNoTape = 80;
		private const int	calcMinHeightWithTape = 150;
		private const int	calcDefWidth = 220;
		private const int	calcMinWidth = 80;
		private const int	calcDefRightMargin = 4;
		private const int	calcDefTapeHeight = 56;
		/// <summary>
		/// Lower bound enforced by the TapeHeight setter, which silently ignores smaller values.
		/// </summary>
		private const int calcMinTapeHeight = 30;

		private const CalculatorBorderStyle	calcDefBorderStyle = CalculatorBorderStyle.Fixed3D;
		private const CalculatorButtonStyle	calcDefButtonStyle = CalculatorButtonStyle.Normal;
		private const CalculatorColorScheme	calcDefColorScheme = CalculatorColorScheme.Windows;
		#endregion
		
		#region Locals
		
		private CalculatorBorderStyle _borderStyle;
		private CalculatorButtonStyle _buttonStyle;
		/// <summary>
		/// Starting at Windows lets InitColorScheme fill in all seven colors during construction.
		/// </summary>
		private CalculatorColorScheme _colorScheme = CalculatorColorScheme.Windows;

		private Color		_displayColor;
		private Color		_displayTextColor;
		private Color		_editButtonsColor;
		private Color		_functionButtonsColor;
		private Color		_memoryButtonsColor;
		private Color		_numberButtonsColor;
		private Color		_operatorButtonsColor;
		/// <summary>
		/// True by default, so the first layout has six columns, with the five memory keys in the
		/// leftmost column.
		/// </summary>
		private bool		_showMemoryButtons = true;
		private bool		_showTape;
		private int			_tapeHeight = calcDefTapeHeight;

		/// <summary>
		/// Rebuilt by PlaceButtons; its height is the measured text height plus 6, and OnPaint
		/// fills it in non-popup styles.
		/// </summary>
		private Rectangle	cDisplay;
		private CalcEngine	cEngine;
		/// <summary>
		/// Indexed by (int)CalculatorButton, so entry i always holds the key whose ID is i.
		/// </summary>
		private CalcButton[] cButtons;
		private CalcTape	cTape;
		/// <summary>
		/// Set on mouse down and cleared on mouse up, so at most one key is held at a time.
		/// </summary>
		private CalcButton	cLastBtnPressed;

		/// <summary>
		/// Copy of the adjusted margin from the last PlaceButtons run; OnPaint uses it to size the
		/// popup display band.
		/// </summary>
		private int			cMargin;
		/// <summary>
		/// Setting Height and Width in InitializeComponent triggers OnResize before the buttons and
		/// tape exist; this flag keeps layout and refresh calls from running until everything is
		/// created.
		/// </summary>
		private bool		cCalcInitialized;

		#endregion
		#region Events

		// Calculator button pressed/invoked
		public delegate void CalcButtonEventHandler(object sender, CalcButtonEventArgs e);

		/// <summary>
		/// Raised after the engine has processed a clicked or typed key; for the ClearTape key it
		/// follows clearing the tape instead.
		/// </summary>
		[Category("BriviNix"), Browsable(true)]
		[Description("Occurs when a calculator button is pressed or invoked via keystroke")]
		public event CalcButtonEventHandler CalcButtonPressed;

		#endregion
		#region Initialization 
		/// <summary>
		/// Same as passing Fixed3D to the other constructor.
		/// </summary>
		public Calculator()
		{
			InitializeComponent(CalculatorBorderStyle.Fixed3D);
		}

		public Calculator(CalculatorBorderStyle borderStyle)
		{
			InitializeComponent(borderStyle); 
		}

		#endregion
		#region Set/Get functions

		//////////////////////////////////////////////////////////////////////////////////
		//
		//						OVERRIDDEN PUBLIC PROPERTIES
		//
		//////////////////////////////////////////////////////////////////////////////////

		[Browsable(false)]
		public override string Text
		{
			// Reads and writes the engine's display string directly, so the setter's text is shown
			// exactly as the engine keeps it.
			get 
			{
				return cEngine.DisplayText;
			}
			set 
			{
				cEngine.DisplayText = value;
				Refresh();
			}
		}

		//////////////////////////////////////////////////////////////////////////////////
		//
		//						NEW PUBLIC PROPERTIES
		//
		//////////////////////////////////////////////////////////////////////////////////

		[Browsable(true)]
		[Category("Behavior")]
		[Description("The number of fixed decimal points used by the calculator display")]
		public int FixedDecimals
		{
			// Passed straight to the engine; any range checking belongs to CalcEngine.
			get 
			{
				return cEngine.Decimals;
			}
			set 
			{
				cEngine.Decimals = value;
				Refresh();
			}
		}

		[Browsable(true)]
		[Category("Appearance")]
		[Description("Indicates the style of border the calculator will have")]
		public CalculatorBorderStyle BorderStyle
		{
			get { return _borderStyle; }
			// Only repaints. Window styles for Popup come from CreateParams, which is read when
			// the handle is created, so switching to or from Popup afterwards changes painting and
			// focus behavior but not the window styles.
			set 
			{
				_borderStyle = value;
				Refresh();
			}
		}

		[Browsable(true)]
		[Category("Appearance")]
		[Description("Indicates the style of buttons the calculator will have")]
		public CalculatorButtonStyle ButtonStyle
		{
			get { return _buttonStyle; }
			set 
			{
				_buttonStyle = value;
				Refresh();
			}
		}

		/// <summary>
		/// Setting a value goes to the engine and repaints; the display text then comes from the
		/// engine.
		/// </summary>
		[Browsable(false)]
		public double Value
		{
			get 
			{
				return cEngine.Value;
			}
			set 
			{
				cEngine.Value = value;
				Refresh();
			}
		}

		/// <summary>
		/// Read-only; memory changes only through the memory keys.
		/// </summary>
		[Browsable(false)]
		public double Memory
		{
			get 
			{
				return cEngine.Memory;
			}
		}

		[Browsable(true)]
		[Category("Behavior")]
		[Description("Indicates whether or not the memory function buttons are displayed")]
		public bool ShowMemoryButtons
		{
			get 
			{
				return _showMemoryButtons;
			}
			// Triggers a full relayout, which hides or places the memory column and widens or
			// narrows every other key.
			set 
			{
				_showMemoryButtons = value;
				PlaceButtons();
			}
		}

		#region Color Scheme

		[Browsable(true)]
		[Category("Appearance")]
		[Description("The pre-defined set of colors for the calculator")]
		public CalculatorColorScheme ColorScheme
		{
			get 
			{
				return _colorScheme;
			}
			// A preset overwrites all seven colors; Custom leaves the current ones.
			// InitColorScheme then reapplies them to the keys once the control is initialized.
			set 
			{
				_colorScheme = value;
				InitColorScheme();
			}
		}


		[Browsable(true)]
		[Category("Appearance")]
		[Description("The background color of the calculator's display area")]
		public Color DisplayColor
		{
			get { return _displayColor; }
			set 
			{
				// Changing any single color switches the scheme to Custom, so a later read of
				// ColorScheme reports Custom instead of the preset the colors came from.
				_displayColor = value;
				_colorScheme = CalculatorColorScheme.Custom;
				SetButtonColors();
			}
		}

		[Browsable(true)]
		[Category("Appearance")]
		[Description("The color of the text in the calculator's display area")]
		public Color DisplayTextColor
		{
			get { return _displayTextColor; }
			set 
			{
				_displayTextColor = value;
				_colorScheme = CalculatorColorScheme.Custom;
				SetButtonColors();
			}
		}

		[Browsable(true)]
		[Category("Appearance")]
		[Description("The color of the calculator's edit buttons")]
		public Color EditButtonsColor
		{
			get { return _editButtonsColor; }
			set 
			{
				_editButtonsColor = value;
				_colorScheme = CalculatorColorScheme.Custom;
				SetButtonColors();
			}
		}

		[Browsable(true)]
		[Category("Appearance")]
		[Description("The color of the calculator's function buttons")]
		public Color FunctionButtonsColor
		{
			get { return _functionButtonsColor; }
			set 
			{
				_functionButtonsColor = value;
				_colorScheme = CalculatorColorScheme.Custom;
				SetButtonColors();
			}
		}

		[Browsable(true)]
		[Category("Appearance")]
		[Description("The color of the calculator's memory function buttons")]
		public Color MemoryButtonsColor
		{
			get { return _memoryButtonsColor; }
			set 
			{
				_memoryButtonsColor = value;
				_colorScheme = CalculatorColorScheme.Custom;
				SetButtonColors();
			}
		}

		[Browsable(true)]
		[Category("Appearance")]
		[Description("The color of the calculator's number buttons")]
		public Color NumberButtonsColor
		{
			get { return _numberButtonsColor; }
			set 
			{
				_numberButtonsColor = value;
				_colorScheme = CalculatorColorScheme.Custom;
				SetButtonColors();
			}
		}

		[Browsable(true)]
		[Category("Appearance")]
		[Description("The color of the calculator's operator buttons")]
		public Color OperatorButtonsColor
		{
			get { return _operatorButtonsColor; }
			set 
			{
				_operatorButtonsColor = value;
				_colorScheme = CalculatorColorScheme.Custom;
				SetButtonColors();
			}
		}

		#endregion
		#region Calculator Tape
		[Browsable(true)]
		[Category("Calculator Tape")]
		[Description("Indicates whether or not the calculator tape window is displayed")]
		public bool ShowTape
		{
			get 
			{
				return _showTape;
			}
			// Needs at least 120 pixels left after the tape. With Height 200 and tape 56, 144
			// passes; with Height 150, 94 fails, the tape is forced off whatever value was given,
			// and no relayout runs.
			set 
			{
				if ((Height - _tapeHeight) < 120)
				{
					_showTape = false;
					return;
				}

				_showTape = value;
				PlaceButtons();
			}
		}
	
	
		[Browsable(true)]
		[Category("Calculator Tape")]
		[Description("The height (in pixels) of the calculator tape window")]
		public int TapeHeight
		{
			get 
			{
				return _tapeHeight;
			}
			set 
			{
				// Values that are too small or too large are ignored without error. With Height
				// 200, anything from 30 to 80 is accepted.
				if (value < calcMinTapeHeight || (Height - value) < 120)
				{
					return;
				}
				
				_tapeHeight = value;
				
				// While the tape is hidden, only the stored height changes; it takes effect when
				// ShowTape next triggers a layout.
				if (_showTape)
				{
					PlaceButtons();
				}
			}
		}

		[Browsable(true)]
		[Category("Calculator Tape")]
		[Description("The capacity of calculator tape")]
		public int TapeMaxItems
		{
			get 
			{
				return cTape.MaxItemCount;
			}
			// Capacity is kept by the tape control itself.
			set 
			{
				cTape.MaxItemCount = value;	
			}
		}
		#endregion
		#endregion
		#region Public methods
		/// <summary>
		/// Passing true asks the clipboard to keep the text after the application exits.
		/// </summary>
		public void Copy()
		{
			Clipboard.SetDataObject(cEngine.DisplayText, true);
		}

		public void Paste()
		{
			// Pull data from clipboard
			IDataObject data;

			// Only the text format is used; the string goes to the engine unparsed, and the
			// control repaints even when nothing was pasted.
			data = Clipboard.GetDataObject();

			// Check data
			if (data.GetDataPresent(DataFormats.Text))
			{
				// Populate calc
				cEngine.DisplayText = (string) data.GetData(DataFormats.Text);
			}
			Refresh();
		}

		public void CopyTape()
		{
			cTape.Copy();
		}


		/// <summary>
		/// Same effect as clicking the ClearTape key, but no CalcButtonPressed event is raised.
		/// </summary>
		public void ClearTape()
		{
			cTape.Items.Clear();
		}

		#endregion
		#region internal methods
		//	PressKey : It is our special entry point to call OnKeyPress
		//	from another control. OnKeyPress is protected Form's method
		//	(not our) so we cannot call it from another control or from
		//	another form. But Calculator object is receiving Paste event
		//	manually and it should receive key events as well. If the
		//	control or the form doesn't delegate OnKeyPress method then
		//	we seems don't have chance to invoke it. So the calculator
		//	should call this method manualy.

		internal void PressKey(KeyPressEventArgs e)
		{
			// Because it goes through OnKeyPress, callers get the same character mapping, engine
			// call, event and repaint as typed keys.
			OnKeyPress(e);
		}
		#endregion
		#region Protected methods
		protected override CreateParams CreateParams
		{
			get 
			{
				// For Popup, the class, extended and window styles are replaced outright rather
				// than combined with the base values.
				CreateParams createParams = base.CreateParams;

				if (_borderStyle == CalculatorBorderStyle.Popup)
				{
					// CS_SAVEBITS | CS_DBLCLKS
					createParams.ClassStyle =	0x0800 | 
												0x0008;
			
					// WS_EX_TOPMOST | WS_EX_NOPARENTNOTIFY | WS_EX_TOOLWINDOW
					createParams.ExStyle = 		0x0008 |
												0x0004 |
												0x0080;
				
					// WS_POPUP
					createParams.Style	=		unchecked((int)0x80000000);
				}
				return createParams;
			}
		}
		
		/// <summary>
		/// Raises CalcButtonPressed only if something is subscribed.
		/// </summary>
		protected virtual void OnCalcButtonPressed (CalcButtonEventArgs e) 
		{
			if (CalcButtonPressed != null) 
			{
				CalcButtonPressed(this, e);
			}
		}

		protected override void OnLostFocus(EventArgs e)
		{
			// A popup calculator hides itself, along with its parent, as soon as it loses focus;
			// other border styles are unaffected.
			if (_borderStyle == CalculatorBorderStyle.Popup)
			{
				Visible = false;
				if (Parent != null)
				{
					Parent.Visible = false;
				}
			}
			base.OnLostFocus (e);
		}

		//	We can't let the base class paint because it assumes 
		//	a single contiguous region to fill and therefore fails for
		//	complex user controls.
		protected override void OnPaint(PaintEventArgs e)
		{
			Rectangle r;

			// Start with border
			r = new Rectangle(0, 0, Width - 1, Height - 1);
			// The border rectangle is one pixel smaller than the control, so its right and bottom
			// edges fall inside the client area.
			switch (_borderStyle)
			{
				case CalculatorBorderStyle.Fixed3D :
					ControlPaint.DrawBorder3D(e.Graphics, r, Border3DStyle.Sunken);
					break;

				case CalculatorBorderStyle.FixedSingle :
					ControlPaint.DrawBorder3D(e.Graphics, r, Border3DStyle.Flat);
					break;

				case CalculatorBorderStyle.Popup :
					e.Graphics.DrawRectangle(SystemPens.WindowFrame, r);
					break;
			}

			// Then fill in display area
			if (_borderStyle == CalculatorBorderStyle.Popup)
			{
				// In popup style the display band spans the width inside the 1-pixel frame and
				// includes the margin. With a 19-pixel display and margin 8, the band is 31 pixels
				// high.
				r = new Rectangle(1, 1, Width - 2, cDisplay.Height + cMargin + 4);
			}
			else
			{
				r = cDisplay;
			}

			// No 3D border is drawn around the popup band; only the two fixed styles get one
			// below.
			using (SolidBrush displayBrush = new SolidBrush(_displayColor))
				e.Graphics.FillRectangle(displayBrush, r);
			switch (_borderStyle)
			{
				case CalculatorBorderStyle.Fixed3D :
					ControlPaint.DrawBorder3D(e.Graphics, r, Border3DStyle.Sunken);
					break;

				case CalculatorBorderStyle.FixedSingle :
					ControlPaint.DrawBorder3D(e.Graphics, r, Border3DStyle.Flat);
					break;
			}

			// Draw display value
			Font font;

			// The bold font is created for each paint and disposed at the end, while the control's
			// own Font is left alone.
			if (_borderStyle == CalculatorBorderStyle.Popup)
			{
				font = new Font(Font, FontStyle.Bold);
			}
			else
			{
				font = Font;
			}

			// Right-aligns the display text with 4 pixels of padding and centers it vertically.
			// For a 202-wide band and 60-pixel text, x is Left + 138.
			int x = r.Left + (r.Width - CanvasUtilities.TextWidth(cEngine.DisplayText, font, e.Graphics)) - 4;
			int y = r.Top + (r.Height - CanvasUtilities.TextHeight(cEngine.DisplayText, font, e.Graphics)) / 2;

			using (SolidBrush textBrush = new SolidBrush(_displayTextColor))
				e.Graphics.DrawString(cEngine.DisplayText, font, textBrush, x, y);
			if (font != Font)
				font.Dispose();
			
			// Draw buttons
			for (int i = 0; i<29; i++)
			{
				CalcButton button;
				
				button = cButtons[i];
				if (button.Visible)
				{
					// Normal draws a raised or pushed 3D button, Flat uses a lighter fill while
					// pressed, and None draws nothing except a focus rectangle on the pressed key.
					switch (_buttonStyle)
					{
						case CalculatorButtonStyle.Normal :
							ControlPaint.DrawButton(e.Graphics, button.Position, 
									button.Pressed ? ButtonState.Pushed : ButtonState.Normal);
							break;

						case CalculatorButtonStyle.Flat :
							e.Graphics.FillRectangle(button.Pressed ? SystemBrushes.ControlLight : SystemBrushes.Control, button.Position);
							ControlPaint.DrawBorder3D(e.Graphics, button.Position, Border3DStyle.Flat);
							break;

						case CalculatorButtonStyle.None :
							if (button.Pressed)
							{
								ControlPaint.DrawFocusRectangle(e.Graphics, button.Position);
							}
							break;
					}

					string text;
					SolidBrush brush;

					brush = new SolidBrush(button.TextColor);

					text = button.Text;
					// Key labels use the control's regular Font, even when the popup display uses
					// bold.
					x = button.Position.X + (button.Position.Width - CanvasUtilities.TextWidth(text, Font, e.Graphics)) / 2;
					y = button.Position.Y + (button.Position.Height - CanvasUtilities.TextHeight(text, Font, e.Graphics)) / 2;
					// Shifts the label one pixel down and right so a pushed Normal button looks
					// sunken.
					if (button.Pressed && _buttonStyle == CalculatorButtonStyle.Normal)
					{
						x += 1;
						y += 1;
					}
					e.Graphics.DrawString(text, Font, brush, x, y);
					brush.Dispose();
				}
			}
		}

		protected override void OnMouseDown(MouseEventArgs e)
		{
			for (int i = 0; i<29; i++)
			{
				// The first shown key containing the point wins, and only one pressed key is
				// tracked at a time.
				if (cButtons[i].Visible && cButtons[i].ContainsPoint(e.X, e.Y))
				{
					cLastBtnPressed = cButtons[i];
					cLastBtnPressed.Pressed = true;
					Refresh();
					break;
				}
			}
			base.OnMouseDown (e);
		}

		protected override void OnMouseUp(MouseEventArgs e)
		{
			// A release with no key pressed does nothing. The pressed key still fires even if the
			// pointer was moved off it before release.
			if (cLastBtnPressed != null)
			{
				cLastBtnPressed.Pressed = false;
				// ClearTape is handled here and never reaches the engine, so it has no typed-key
				// equivalent.
				if (cLastBtnPressed.ID == CalculatorButton.ClearTape)
				{
					cTape.Items.Clear();
				}
				else
				{
					cEngine.ButtonPress(cLastBtnPressed.ID);
				}
				OnCalcButtonPressed(new CalcButtonEventArgs(cLastBtnPressed.ID));
				cLastBtnPressed = null;
				Refresh();
			}
			base.OnMouseUp (e);
		}

		//	ProcessCmdKey: As Delete key is a special key we have to override
		//	this method, otherwise it raised exeption "unknow key" or we process
		//	Delete as a regural key.
	
		protected override bool ProcessCmdKey(ref Message msg, Keys keyData)
		{
		
			// Delete is turned into character 127, which OnKeyPress maps to ClearEntry; returning
			// true stops the base class from processing the key further.
			if (keyData == (Keys.Delete))
			{
				OnKeyPress(new KeyPressEventArgs((char)127));
				return true;
			}
			
			return base.ProcessCmdKey(ref msg, keyData);
		}

		protected override void OnKeyPress(KeyPressEventArgs e)
		{
			// Characters with no mapping leave the key at None: the engine is not called and no
			// event fires, but base.OnKeyPress still runs.
			CalculatorButton key = CalculatorButton.None;
			char KeyChar = e.KeyChar;

			switch(KeyChar)
			{
				// ASCII mapping: Escape gives Clear, 127 gives ClearEntry, Backspace goes back one
				// character, and both Enter and '=' give Equal. Digits map directly, and both ','
				// and '.' give Decimal. The four operators and '%' map to themselves. Lowercase
				// 'r' gives Invert, lowercase 's' gives ChangeSign and '@' gives SquareRoot;
				// uppercase letters are not mapped.
				case (char)27:
					key = CalculatorButton.Clear;
					break;
				case (char)127:
					key = CalculatorButton.ClearEntry;
					break;
				case (char)8:
					key = CalculatorButton.Backspace;
					break;
				case (char)13:
					key = CalculatorButton.Equal;
					break;
				case (char)48:
					key = CalculatorButton.Zero;
					break;
				case (char)49:
					key = CalculatorButton.One;
					break;
				case (char)50:
					key = CalculatorButton.Two;
					break;
				case (char)51:
					key = CalculatorButton.Three;
					break;
				case (char)52:
					key = CalculatorButton.Four;
					break;
				case (char)53:
					key = CalculatorButton.Five;
					break;
				case (char)54:
					key = CalculatorButton.Six;
					break;
				case (char)55:
					key = CalculatorButton.Seven;
					break;
				case (char)56:
					key = CalculatorButton.Eight;
					break;
				case (char)57:
					key = CalculatorButton.Nine;
					break;
				case (',') :
					key = CalculatorButton.Decimal;
					break;
				case ('.') :
					key = CalculatorButton.Decimal;
					break;
				case (char)43:
					key = CalculatorButton.Add;
					break;
				case (char)45:
					key = CalculatorButton.Subtract;
					break;
				case (char)42:
					key = CalculatorButton.Multiply;
					break;
				case (char)47:
					key = CalculatorButton.Divide;
					break;
				case ('%') :
					key = CalculatorButton.Percent;
					break;
				case (char)61:
					key = CalculatorButton.Equal;
					break;
				case (char)114:
					key = CalculatorButton.Invert;
					break;
				case (char)115:
					key = CalculatorButton.ChangeSign;
					break;
				case (char)64:
					key = CalculatorButton.SquareRoot;
					break;

			}
			if (key != CalculatorButton.None)
			{
				cEngine.ButtonPress(key);
				OnCalcButtonPressed(new CalcButtonEventArgs(key));
				Refresh();				

			}
			base.OnKeyPress(e);
		}

		/// <summary>
		/// Setting Width or Height here triggers OnResize again, which then finds the size valid.
		/// With the default 56-pixel tape, the minimum height is 176.
		/// </summary>
		protected override void OnResize(EventArgs e)
		{
			// Adjust if resized to less than minimum size

			if (Width < calcMinWidth)
			{
				Width = calcMinWidth;
			}
			if (!_showTape)
			{
				if (Height < calcMinHeightNoTape)
				{
					Height = calcMinHeightNoTape;
				}
			}
			else
			{
				if (Height < (120 + _tapeHeight))
				{
					Height = 120 + _tapeHeight;
				}
				
			}
	
			// Before construction finishes, cButtons and cTape do not exist yet, so layout is
			// skipped.
			if (cCalcInitialized)
			{
				PlaceButtons();
			}

			base.OnResize(e);
		}


		protected override void OnFontChanged(EventArgs e)
		{
			// Key sizes depend on the measured font height, so a font change needs a full
			// relayout.
			if (cCalcInitialized)
			{
				PlaceButtons();
			}
			base.OnFontChanged(e);
		}
	#endregion 
	#region Core functions
		/// <summary>
		/// Order matters. BorderStyle, Height and Width are set before any children exist, and the
		/// resize calls they cause skip layout because cCalcInitialized is still false. The tape,
		/// the engine and its tape notification, and the 29 buttons (each ID equal to its index)
		/// are then created. The colors are applied and the buttons placed, and the flag is set
		/// last.
		/// </summary>
		private void InitializeComponent(CalculatorBorderStyle borderStyle)
		{
			BorderStyle	= borderStyle;
			Height		= calcDefHeight;
			Width		= calcDefWidth;

			// Create child objects

			// Tape
			cTape = new CalcTape();
			cTape.Parent = this;

			// Engine
			cEngine = new CalcEngine();
			cEngine.CalcTapeNotify += new CalcEngine.CalcTapeEventHandler(cEngine_CalcTapeNotify);

			// Buttons
			cButtons = new CalcButton[29];

			for (int i=0; i<29; i++)
			{
				cButtons[i] = new CalcButton((CalculatorButton)i);
			}

			// Display
			cDisplay = new Rectangle(0, 0, 0, 0);

			// Set colors
			InitColorScheme();
			SetButtonColors();

			// Place buttons
			PlaceButtons();
			cCalcInitialized = true;
		}

		/// <summary>
		/// During construction the flag is false, so InitializeComponent calls SetButtonColors
		/// itself right after this method.
		/// </summary>
		private void InitColorScheme()
		{
			switch (_colorScheme)
			{
				case CalculatorColorScheme.Windows :
					
					// Set colors for "Windows" color scheme.
					_displayColor					= SystemColors.Window;
					_displayTextColor				= SystemColors.WindowText;
		
					_editButtonsColor				= Color.Maroon;
					_functionButtonsColor			= Color.Navy;
					_memoryButtonsColor				= Color.Red;
					_numberButtonsColor				= Color.Blue;
					_operatorButtonsColor			= Color.Red;
					break;

				case CalculatorColorScheme.Dark :
					_displayColor					= Color.Black;
					_displayTextColor				= Color.Aqua;
		
					_editButtonsColor				= Color.Black;
					_functionButtonsColor			= Color.Teal;
					_memoryButtonsColor				= Color.Navy;
					_numberButtonsColor				= Color.Maroon;
					_operatorButtonsColor			= Color.Blue;
					break;

				case CalculatorColorScheme.Ocean :
					_displayColor					= Color.Aqua;
					_displayTextColor				= Color.Black;
		
					_editButtonsColor				= Color.Purple;
					_functionButtonsColor			= Color.Navy;
					_memoryButtonsColor				= Color.Navy;
					_numberButtonsColor				= Color.Aqua;
					_operatorButtonsColor			= Color.Blue;
					break;

				case CalculatorColorScheme.Plain :
					_displayColor					= Color.White;
					_displayTextColor				= Color.Navy;
		
					_editButtonsColor				= Color.Black;
					_functionButtonsColor			= Color.Navy;
					_memoryButtonsColor				= Color.Navy;
					_numberButtonsColor				= Color.Blue;
					_operatorButtonsColor			= Color.Blue;
					break;
				
				case CalculatorColorScheme.Custom :
					// Don't change existing colors
					break;
			}

			if (cCalcInitialized)
			{
				SetButtonColors();
			}
		}

		private void SetButtonColors()
		{
			// The tape shares the display's background and text colors.
			cTape.BackColor = _displayColor;
			cTape.ForeColor = _displayTextColor;

			Color edit = _editButtonsColor;
			cButtons[(int)CalculatorButton.ClearTape].TextColor = edit;
			cButtons[(int)CalculatorButton.Clear].TextColor = edit;
			cButtons[(int)CalculatorButton.ClearEntry].TextColor = edit;
			cButtons[(int)CalculatorButton.Backspace].TextColor = edit;

			Color opr = _operatorButtonsColor;
			cButtons[(int)CalculatorButton.Add].TextColor = opr;
			cButtons[(int)CalculatorButton.Subtract].TextColor = opr;
			cButtons[(int)CalculatorButton.Multiply].TextColor = opr;
			cButtons[(int)CalculatorButton.Divide].TextColor = opr;

			Color num = _numberButtonsColor;
			cButtons[(int)CalculatorButton.Zero].TextColor = num;
			cButtons[(int)CalculatorButton.One].TextColor = num;
			cButtons[(int)CalculatorButton.Two].TextColor = num;
			cButtons[(int)CalculatorButton.Three].TextColor = num;
			cButtons[(int)CalculatorButton.Four].TextColor = num;
			cButtons[(int)CalculatorButton.Five].TextColor = num;
			cButtons[(int)CalculatorButton.Six].TextColor = num;
			cButtons[(int)CalculatorButton.Seven].TextColor = num;
			cButtons[(int)CalculatorButton.Eight].TextColor = num;
			cButtons[(int)CalculatorButton.Nine].TextColor = num;

			Color func = _functionButtonsColor;
			cButtons[(int)CalculatorButton.ChangeSign].TextColor = func;
			cButtons[(int)CalculatorButton.Equal].TextColor = func;
			cButtons[(int)CalculatorButton.SquareRoot].TextColor = func;
			cButtons[(int)CalculatorButton.Decimal].TextColor = func;
			cButtons[(int)CalculatorButton.Invert].TextColor = func;
			cButtons[(int)CalculatorButton.Percent].TextColor = func;

			// Memory key colors are assigned only while the memory column is shown.
			if (_showMemoryButtons)
			{
				Color mem = _memoryButtonsColor;
				cButtons[(int)CalculatorButton.MemoryStore].TextColor = mem;
				cButtons[(int)CalculatorButton.MemoryRecall].TextColor = mem;
				cButtons[(int)CalculatorButton.MemoryClear].TextColor = mem;
				cButtons[(int)CalculatorButton.MemoryAdd].TextColor = mem;
				cButtons[(int)CalculatorButton.MemorySubtract].TextColor = mem;
			}
			if (cCalcInitialized)
			{
				Refresh();
			}
		}

		/// <summary>
		/// Worked example for a 218-pixel client width, height 200, memory shown, no tape and a
		/// 13-pixel text height. Gap 4, margin 6, key width (218-18-16)/6=30, margin raised to 8.
		/// Display 19 high, key height (200-37-8-16)/5=27, grid top 41. Digit columns start at 44,
		/// 34 apart, ending at 210.
		/// </summary>
		private void PlaceButtons()
		{
			Graphics		g;
			int				textHeight;

			int				buttonWidth;
			int				buttonHeight;

			int				width;
			int				margin;
			int				mainMargin;	
			int				yMargin;
			int				LHSWidth;

			int				i;
			int				x;
			int				y;
			int				dx;

			// Measures the height of "W" once per layout and uses it for the display height.
			g = CreateGraphics();
			textHeight = CanvasUtilities.TextHeight("W", Font, g);
			g.Dispose();
		
			cDisplay.Height = textHeight + 6;

			if (_showTape)
			{
				cTape.Height = _tapeHeight;
			}

			cTape.Visible = _showTape;
			
			// Every key is made visible first and then selectively hidden, so keys hidden by an
			// earlier layout reappear when their flag returns.
			for (i = 0; i<29; i++)
			{
				cButtons[i].Visible = true;
			}
			
			// Get layout metrics
			
			int h, w;
			h = ClientRectangle.Height;
			w = ClientRectangle.Width - 2;

			width						= w > calcDefHeight ? 4 : 2;
			margin						= w > calcDefHeight ? 6 : 4;
			if (_showMemoryButtons)
			{
				// Six columns include the memory column; five do not. Integer division drops
				// leftover pixels.
				buttonWidth = (w - 3 * margin - 4 * width) / 6;
			}
			else
			{
				buttonWidth = (w - 2 * margin - 4 * width) / 5;
			}

			// mainMargin keeps the unadjusted margin for the gap between the memory column and the
			// main keys, before margin is raised below.
			mainMargin = margin;

			// The margin is raised after the key width has already been computed from the smaller
			// value. In the example, (218-12-16)/6=31 adds 2.
			if ((w - 2 * margin - 4 * width) / 6 >= 4)
			{
				margin += 2;
			}
			else if ((w - 2 * margin - 4 * width) / 6 >= 2)
			{
				margin += 1;
			}

			int topMargin;

			if (_showTape)
			{
				topMargin = 3 * margin + cTape.Height + cDisplay.Height + 2;
			}
			else
			{
				topMargin = 2 * margin + cDisplay.Height + 2;
			}
			// Five key rows and four gaps share the height left below the display (and the tape,
			// if shown).
			buttonHeight = (h - topMargin - margin - 4 * width) / 5;

			// The leftover vertical space pushes the grid down, so the bottom row always ends
			// exactly one margin above the bottom edge.
			yMargin = h - margin - cDisplay.Height - 5 * buttonHeight - 4 * width - margin;
			if (_showTape)
			{
				yMargin -= cTape.Height;
			}

			topMargin = margin + yMargin + cDisplay.Height;
			if (_showTape)
			{
				topMargin += cTape.Height;
			}

			// The wide top-row keys span four key columns when there are three of them (no tape),
			// or five columns when there are four (with tape). In the example, (4*30+4)/3=41.
			LHSWidth = _showTape ? (5 * buttonWidth + width) / 4 : (4 * buttonWidth + width) / 3;

			cMargin = margin;

			int tapeWidth;
			// The display and tape span all key columns, plus the memory column and its gap when
			// it is shown. In the example this is 6*30+6+16=202.
			tapeWidth = _showMemoryButtons ? 6 * buttonWidth + mainMargin + 4 * width : 5 * buttonWidth + 4 * width;

			if (_showTape)
			{
				// The tape sits 4 pixels below the top margin, and the display starts 4 pixels
				// below the tape.
				cTape.SetBounds(cMargin, cMargin + 4, tapeWidth, cTape.Height);
				cDisplay = new Rectangle(cMargin, cMargin + 8 + cTape.Height, tapeWidth, cDisplay.Height);
			}
			else
			{
				cDisplay = new Rectangle(cMargin, cMargin + 4, tapeWidth, cDisplay.Height);
			}

			if (_showMemoryButtons)
			{
				x = margin;
				y = topMargin;
				// Despite its name, this is the vertical step between memory keys: key height plus
				// one gap (31 in the example).
				dx = buttonHeight + width;

				cButtons[(int)CalculatorButton.MemoryStore].Position		= new Rectangle(x, y, buttonWidth, buttonHeight);
				cButtons[(int)CalculatorButton.MemoryRecall].Position		= new Rectangle(x, y + dx, buttonWidth, buttonHeight);
				cButtons[(int)CalculatorButton.MemoryClear].Position		= new Rectangle(x, y + 2 * dx, buttonWidth, buttonHeight);
				cButtons[(int)CalculatorButton.MemoryAdd].Position			= new Rectangle(x, y + 3 * dx, buttonWidth, buttonHeight);
				cButtons[(int)CalculatorButton.MemorySubtract].Position	= new Rectangle(x, y + 4 * dx, buttonWidth, buttonHeight);
			}
			else
			{
				// These four indexes are contiguous in CalculatorButton, so the loop hides exactly
				// the five memory keys.
				for (i = (int)CalculatorButton.MemoryStore; i <= (int)CalculatorButton.MemorySubtract; i++)
				{
					cButtons[i].Visible = false;
				}
			}

			// Without the tape the top row starts one column further right. In the example it
			// starts at 44+34=78, and the three keys end at 209, lining up with the digit grid's
			// right edge.
			x = _showMemoryButtons ? buttonWidth + mainMargin + margin : margin;
			x += _showTape ? 0 : buttonWidth + width;
			y = topMargin;
			dx = LHSWidth + width;

			cButtons[(int)CalculatorButton.ClearTape].Position			= new Rectangle(x, y, LHSWidth, buttonHeight);
			x += dx;
			if (_showTape)
			{
				cButtons[(int)CalculatorButton.Clear].Position			= new Rectangle(x, y, LHSWidth, buttonHeight);
				x += dx;
			}
			else
			{
				// With the tape hidden, the Clear key gets no new position and is not drawn or
				// hit-tested.
				cButtons[(int)CalculatorButton.Clear].Visible = false;
			}
			cButtons[(int)CalculatorButton.ClearEntry].Position			= new Rectangle(x, y, LHSWidth, buttonHeight);
			x += dx;
			cButtons[(int)CalculatorButton.Backspace].Position			= new Rectangle(x, y, LHSWidth, buttonHeight);
		
			// The four digit rows share the same left edge and column step; each row only changes
			// y.
			x = _showMemoryButtons ? margin + buttonWidth + mainMargin : margin;
			y = topMargin + buttonHeight + width;
			dx = buttonWidth + width;

			cButtons[(int)CalculatorButton.Seven].Position				= new Rectangle(x, y, buttonWidth, buttonHeight);
			cButtons[(int)CalculatorButton.Eight].Position				= new Rectangle(x + dx, y, buttonWidth, buttonHeight);
			cButtons[(int)CalculatorButton.Nine].Position				= new Rectangle(x + 2 * dx, y, buttonWidth, buttonHeight);
			cButtons[(int)CalculatorButton.Divide].Position				= new Rectangle(x + 3 * dx, y, buttonWidth, buttonHeight);
			cButtons[(int)CalculatorButton.Percent].Position			= new Rectangle(x + 4 * dx, y, buttonWidth, buttonHeight);

			x = _showMemoryButtons ? margin + buttonWidth + mainMargin : margin;
			y = topMargin + 2 * buttonHeight + 2 * width;

			cButtons[(int)CalculatorButton.Four].Position				= new Rectangle(x, y, buttonWidth, buttonHeight);
			cButtons[(int)CalculatorButton.Five].Position				= new Rectangle(x + dx, y, buttonWidth, buttonHeight);
			cButtons[(int)CalculatorButton.Six].Position				= new Rectangle(x + 2 * dx, y, buttonWidth, buttonHeight);
			cButtons[(int)CalculatorButton.Multiply].Position			= new Rectangle(x + 3 * dx, y, buttonWidth, buttonHeight);
			cButtons[(int)CalculatorButton.Invert].Position				= new Rectangle(x + 4 * dx, y, buttonWidth, buttonHeight);
		
			x = _showMemoryButtons ? margin + buttonWidth + mainMargin : margin;
			y = topMargin + 3 * buttonHeight + 3 * width;

			cButtons[(int)CalculatorButton.One].Position				= new Rectangle(x, y, buttonWidth, buttonHeight);
			cButtons[(int)CalculatorButton.Two].Position				= new Rectangle(x + dx, y, buttonWidth, buttonHeight);
			cButtons[(int)CalculatorButton.Three].Position				= new Rectangle(x + 2 * dx, y, buttonWidth, buttonHeight);
			cButtons[(int)CalculatorButton.Subtract].Position			= new Rectangle(x + 3 * dx, y, buttonWidth, buttonHeight);
			cButtons[(int)CalculatorButton.SquareRoot].Position		= new Rectangle(x + 4 * dx, y, buttonWidth, buttonHeight);

			x = _showMemoryButtons ? margin + buttonWidth + mainMargin : margin;
			y = topMargin + 4 * buttonHeight + 4 * width;

			cButtons[(int)CalculatorButton.Zero].Position		= new Rectangle(x, y, buttonWidth, buttonHeight);
			cButtons[(int)CalculatorButton.Decimal].Position		= new Rectangle(x + dx, y, buttonWidth, buttonHeight);
			cButtons[(int)CalculatorButton.ChangeSign].Position	= new Rectangle(x + 2 * dx, y, buttonWidth, buttonHeight);
			cButtons[(int)CalculatorButton.Add].Position			= new Rectangle(x + 3 * dx, y, buttonWidth, buttonHeight);
			cButtons[(int)CalculatorButton.Equal].Position		= new Rectangle(x + 4 * dx, y, buttonWidth, buttonHeight);

			Refresh();
		}
		

	#endregion

		/// <summary>
		/// Entries raised while the tape is hidden are dropped, not queued.
		/// </summary>
		private void cEngine_CalcTapeNotify(object sender, CalcTapeEventArgs e)
		{
			if (_showTape)
			{
				cTape.AddToTape(e.Operation, e.Value);
			}
		}
	}
	#endregion

	/// <summary>
	/// The calculator's keys; each value is the key's index in the button array.
	/// </summary>
	public enum CalculatorButton
	{
		/// <summary>
		/// Because None is -1, the 29 real keys take indexes 0 through 28, matching the fixed loops
		/// that build, paint and hit-test cButtons; OnKeyPress uses None for unmapped characters.
		/// </summary>
		None = -1,
		Zero,
		One,
		Two,
		Three,
		Four,
		Five,
		Six,
		Seven,
		Eight,
		Nine,
		Decimal,
		Add,
		Subtract,
		Multiply,
		Divide,
		Equal,
		ChangeSign,
		SquareRoot,
		Percent,
		Invert,
		Clear,
		ClearEntry,
		Backspace,
		ClearTape,
		MemoryStore,
		MemoryRecall,
		MemoryClear,
		MemoryAdd,
		MemorySubtract
	}

	public enum CalculatorOperation
	{
		None,
		Add,
		Subtract,
		Multiply,
		Divide,
		Equal,
		Clear
	}

	/// <summary>
	/// Popup also switches to popup window styles, draws a plain frame with a bold display font,
	/// and hides the control when it loses focus.
	/// </summary>
	public enum CalculatorBorderStyle
	{
		Fixed3D,
		FixedSingle,
		Popup
	}

	/// <summary>
	/// How each style is drawn is decided per key in OnPaint.
	/// </summary>
	public enum CalculatorButtonStyle
	{
		Normal,
		Flat,
		None
	}

	/// <summary>
	/// Custom is also set automatically whenever a single color property is assigned.
	/// </summary>
	public enum CalculatorColorScheme
	{
		Windows,
		Dark,
		Ocean,
		Plain,
		Custom
	}
}
