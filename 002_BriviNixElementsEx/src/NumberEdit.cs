/*
 * Edits a number in a single-line box with a drop-down button that opens a calculator in a popup.
 * The control owns one hidden Calculator that holds the live value, and the popup form, created
 * once the control's handle exists, hosts it. An operator key, Alt+Down or a click on the button
 * opens the popup; pressing equals in the calculator copies its text into _text and hides the
 * popup again. While the popup is open the box keeps showing _text. Gaining or losing focus forces
 * an equals with calcCleaning set, so the result goes back into the calculator without closing
 * anything.
 */
using System;
using System.Drawing;
using System.Windows.Forms;

namespace BriviNix.ElementsEx
{
   using System.ComponentModel;
   using BriviNix.ElementsEx.Design;
   
   [ToolboxBitmap(typeof(Bitmaps.Utilities), "NumberEdit.bmp")]
   [ToolboxItem(true), System.Serializable]
   public class NumberEdit : ExBaseControl
   {
      private const int cDefWidth = 150;
      private const int cDefHeight = 20;
      private const int cDefBtnWidth = 20;
      private const int cDefBtnHeight = 20;

      #region Properties

      /// <summary>
      /// Last committed text, shown while the popup is open so the box does not follow entries in
      /// progress.
      /// </summary>
      private string _text;

      private PopupCalculatorAppearance _calcAppearance;
      [Category("Appearance")]
      [Description("Properties of the popup calculator")]
      [DefaultValue((string)null)]
      [TypeConverter(typeof(PopupCalcuatorAppearanceConverter))]
      [DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
      public PopupCalculatorAppearance CalculatorAppearance
      {
         get
         {
            return _calcAppearance;
         }
         set
         {
            _calcAppearance = value;
            Invalidate();
         }
      }

		#endregion

      public NumberEdit()
      {
         Height = cDefHeight;
         Width = cDefWidth;

         calc = new Calculator(CalculatorBorderStyle.Popup);
         calc.Visible = false;
         calc.CalcButtonPressed += new Calculator.CalcButtonEventHandler(calc_CalcBtnPressed);
         calc.ButtonStyle = CalculatorButtonStyle.None;
         _calcAppearance = new PopupCalculatorAppearance(calc);
      }
      [Browsable(true)]
      [Category("Behavior")]
      [Description("The number of fixed decimal points")]
      public int FixedDecimals
      {
         get
         {
            return calc.FixedDecimals;
         }
         set
         {
            calc.FixedDecimals = value;
            Refresh();
         }
      }
      private HorizontalAlignment _textAlign = HorizontalAlignment.Right;
      [Description("Indicates how the text should be aligned in the edit control")]
      [Browsable(true)]
      [Category("Appearance")]
      public HorizontalAlignment TextAlign
      {
         get
         {
            return _textAlign;
         }
         set
         {
            _textAlign = value;
            Refresh();
         }
      }
      [Browsable(false)]
		public override string Text
      {
         get
         {
            // Before the popup exists, or while it is hidden, the cache follows the calculator, so
            // outside the popup the box shows the calculator's current text.
            if (pop == null || !pop.Visible)
            {
               _text = calc.Text;
            }
            return _text;
         }
         set
         {
            calc.Text = value;
            Refresh();
         }
      }
      [Browsable(false)]
      public double Value
      {
         get
         {
            return calc.Value;
         }
         set
         {
            calc.Value = value;
            Refresh();
         }
      }
      public void Copy()
      {
         calc.Copy();
      }
      public void Paste()
      {
         calc.Paste();
         Refresh();
      }
      ButtonState bs;
      Rectangle rBtn;
      Rectangle rText;
      Calculator calc;
      CalcPopupForm pop;
      Form owner;
      bool calcCleaning = false;

      protected override void OnHandleCreated(System.EventArgs e)
      {
         // The popup needs the containing form as its owner, so the control must be on a form when
         // its handle is created; otherwise owner is null here.
         owner = FindImmediateForm();
         pop = new CalcPopupForm(owner, calc, this);
         owner.AddOwnedForm(pop);

         base.OnHandleCreated(e);
      }

      protected override void OnPaint(PaintEventArgs e)
      {
         Rectangle r = ClientRectangle;
         e.Graphics.FillRectangle(SystemBrushes.Window, r);
         ControlPaint.DrawBorder3D(e.Graphics, r, Border3DStyle.Sunken);
         ControlPaint.DrawComboButton(e.Graphics, rBtn, bs);
         UpdateTextRect(e.Graphics);

         if (Focused)
         {
            e.Graphics.FillRectangle(SystemBrushes.Highlight, rText);
            e.Graphics.DrawString(Text, Font, SystemBrushes.HighlightText, 
               rText.Left, rText.Top);
         }
         else
         {
            e.Graphics.DrawString(Text, Font, SystemBrushes.WindowText, 
               rText.Left, rText.Top);
         }
      }
      protected override void OnGotFocus(System.EventArgs e)
      {
         // The flag is set first so that the Equal event raised by this key press makes the
         // handler restore _text instead of committing the result and hiding the popup.
         calcCleaning = true;
         calc.PressKey(new KeyPressEventArgs('='));
         calc.Text = _text;
         calcCleaning = false;
         Refresh();
         base.OnGotFocus(e);
      }
      protected override void OnLostFocus(System.EventArgs e)
      {
         // Make sure to resolve the current calculator equation before hiding
         // it from the control's view.
         calcCleaning = true;
         calc.PressKey(new KeyPressEventArgs('='));
         calc.Text = _text;
         calcCleaning = false;
         Refresh();
         base.OnLostFocus(e);
      }
      protected override bool ProcessCmdKey(ref Message msg, Keys keyData)
      {
         switch(keyData)
         {
            case Keys.Up:
               // Up and Down step the value by one, so 2.5 becomes 3.5 or 1.5.
               calc.Value += 1;
               Refresh();
               return true;
            case Keys.Down:
               calc.Value -= 1;
               Refresh();
               return true;
            case Keys.Delete:
               calc.PressKey(new KeyPressEventArgs((char)0x7F));
               Refresh();
               return true;
            default:
               return base.ProcessCmdKey(ref msg, keyData);
         }
      }
      protected override void OnKeyPress(KeyPressEventArgs e)
      {
         // The popup opens before the operator reaches the calculator, so the calculation starts
         // with the popup showing; other characters, such as digits, edit the value in place.
         if (e.KeyChar == '+' | e.KeyChar == '-' | e.KeyChar == '*' | e.KeyChar == '/')
         {
            ShowCalculator();
         }
         calc.PressKey(e);
			base.OnKeyPress (e);
      }

      protected override void OnKeyDown(KeyEventArgs e)
      {
         if (e.Alt && e.KeyCode == Keys.Down && !pop.Visible)
         {
            ShowCalculator();
         }
         else if (e.Control && ! (e.Shift | e.Alt)) 
         {
            if (e.KeyCode == Keys.C) 
            {
               Copy();
            }
            else if (e.KeyCode == Keys.V) 
            {
               Paste();
            }
         }

         base.OnKeyDown (e);
      }
      protected override void OnMouseDown(MouseEventArgs e)
      {
         // A click on the button while the popup is hidden presses the button and opens the popup;
         // any other click closes the popup and takes focus.
         if (rBtn.Contains(e.X, e.Y) && ! pop.Visible)
         {
            bs = ButtonState.Pushed;
            Refresh();
            ShowCalculator();
         }
         else
         {
            pop.Visible = false;
            Focus();
         }
         base.OnMouseDown(e);
      }
      protected override void OnMouseUp(MouseEventArgs e)
      {
         if (bs  == ButtonState.Pushed)
         {
            bs = ButtonState.Normal;
         }
         Refresh();
         base.OnMouseUp(e);
      }
      protected override void OnLocationChanged(System.EventArgs e)
      {
         if (pop != null)
         {
            // The popup's screen position is fixed when it opens, so moving the control closes the
            // popup rather than leaving it out of place.
            pop.Visible = false;
         }
         base.OnLocationChanged(e);
      }
      protected override void OnResize(System.EventArgs e)
      {
         // The button sits at the right edge inside the border; at the default 150 by 20 size it
         // is Rectangle(131, 2, 17, 16).
         rBtn = new Rectangle(Width - cDefBtnWidth + 1, 2, cDefBtnWidth - 3, Height - 4);
         Refresh();
         base.OnResize(e);
      }
      private void SetPopupLocation()
      {
         // The parent's Left and Top are used as screen coordinates, and its outer height minus
         // its client height is taken as its caption and border. With the parent at (100, 200), a
         // border height of 30 and this control at (10, 40) with height 20, the popup goes to left
         // 100 + 4 + 10 + 4 = 118 and top 200 + 30 - 4 + 40 + 20 = 286.
         int BorderHeight = Parent.Height - Parent.ClientSize.Height;

         Rectangle r = new Rectangle(Parent.Left + 4 + Left + 4,
            Parent.Top + BorderHeight - 4 + Top + Height, pop.Width,
            pop.Height);

         Screen s = Screen.FromRectangle(r);
         Rectangle ScreenRect = s.Bounds;
         // A popup crossing the screen's right or left edge is shifted to lie 2 pixels inside it.
         // One crossing the bottom is moved up by its own height plus the control's, so it opens
         // above the control.
         if (r.Right >= ScreenRect.Right)
            r.Offset(ScreenRect.Right - r.Right - 2, 0);
         else if (r.Left <= ScreenRect.Left)
            r.Offset(ScreenRect.Left - r.Left + 2, 0);
         if (r.Bottom >= ScreenRect.Bottom)
            r.Offset(0, -(r.Height + Height));

         pop.PopLeft = r.Left;
         pop.PopTop = r.Top;
      }
      private void ShowCalculator()
      {
         SetPopupLocation();
         calc.Text = _text;
         pop.Visible = true;
      }
      private void calc_CalcBtnPressed(object sender, 
         BriviNix.ElementsEx.CalcButtonEventArgs e)
      {
         // Only Equal commits. Outside a focus change, the result becomes the committed text and
         // the popup closes; during one, the committed text is written back into the calculator.
         if (e.Button == CalculatorButton.Equal)
         {
            if (!calcCleaning)
            {
               _text = calc.Text;
               pop.Visible = false;
            }
            else
            {
               calc.Text = _text;
            }
         }
         Refresh();
      }
      private void UpdateTextRect(Graphics g)
      {
         // X is the left edge of the text, and right alignment leaves 4 pixels before the button.
         // With width 150 and text 40 pixels wide, X is 150 - 20 - 40 - 4 = 86, and centering
         // halves that to 43.
         int w = CanvasUtilities.TextWidth(Text, Font, g);
         int h = CanvasUtilities.TextHeight(Text, Font, g);
         int Y = (Height - h) / 2;
         int X = 0;

         switch (_textAlign)
         {
            case HorizontalAlignment.Right:
               X = Width - cDefBtnWidth - w - 4;
               break;
            case HorizontalAlignment.Left:
               X = 4;
               break;
            case HorizontalAlignment.Center:
               X = (Width - cDefBtnWidth - w - 4) / 2;
               break;
            default:
               X = Width - cDefBtnWidth - w - 4;
               break;
         }

         rText = new Rectangle(X, Y, w, h);
      }
   }
}
