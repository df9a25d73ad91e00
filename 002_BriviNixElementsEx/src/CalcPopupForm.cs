/*
 * Shows a Calculator in a borderless, topmost popup window and hands focus back to a NumberEdit
 * when the popup hides. The constructor creates the window handle before moving the calculator
 * into the form and docking it to fill. The caller sets PopLeft and PopTop before making the form
 * visible, because both activation and becoming visible move the window there. Escape hides the
 * popup, while Delete and typed characters go straight to the calculator.
 */
using System.Windows.Forms;
using System.ComponentModel;

namespace BriviNix.ElementsEx
{
   [ToolboxItem(false), System.Serializable]
   internal class CalcPopupForm : Form
   {
      private const int cDefCalcWidth = 150;
      private const int cDefCalcHeight = 130;

      private const int CS_VREDRAW = 0x0001;
      private const int CS_HREDRAW = 0x0002;
      private const int CS_PARENTDC = 0x0080;
      private const int CS_SAVEBITS = 0x0800;
      private const int WS_EX_TOPMOST = 0x00000008;
      private const int WS_EX_TOOLWINDOW = 0x00000080;
      private const int WS_EX_CONTROLPARENT = 0x00010000;
      private const uint WS_POPUP = 0x80000000;
      private const uint WS_CHILD = 0x40000000;

      private int _popLeft;
      public int PopLeft
      {
         get {return _popLeft;}
         set {_popLeft = value;}
      }
      private int _popTop;
      public int PopTop
      {
         get {return _popTop;}
         set {_popTop = value;}
      }
      private Calculator _calc;
      private NumberEdit _edit;

      public CalcPopupForm(Form owner, Calculator calc, NumberEdit edit)
      {
         this.Width = cDefCalcWidth;
         this.Height = cDefCalcHeight;
         TopLevel = true;
         // no border or caption, as the WS_POPUP style alone gives
         FormBorderStyle = FormBorderStyle.None;
         _calc = calc;
         // made first, so that the calculator, whose handle exists already, is placed in it
         CreateHandle();
         _calc.Parent = this;
         Owner = owner;
         _edit = edit;
         _calc.Dock = DockStyle.Fill;
      }
      protected override CreateParams CreateParams
      {
         get
         {
            CreateParams cp = base.CreateParams;
            cp.ClassStyle =
               CS_SAVEBITS |
               CS_PARENTDC |
               CS_HREDRAW |
               CS_VREDRAW;
            cp.ExStyle =
               WS_EX_CONTROLPARENT |
               WS_EX_TOOLWINDOW |
               WS_EX_TOPMOST;
            // The style replaces the base styles rather than being combined with them, so the
            // window gets no caption, border or system menu. The unchecked cast is needed because
            // WS_POPUP sets the high bit, which lies outside the positive int range.
            cp.Style =
               unchecked((int)WS_POPUP);
            return cp;
         }
      }
      protected override void OnActivated(System.EventArgs e)
      {
         this.Left = _popLeft;
         this.Top = _popTop;
      }
      protected override void OnVisibleChanged(System.EventArgs e)
      {
         _calc.Visible = this.Visible;
         if (this.Visible)
         {
            // placed here too, as a window that no window manager activates gets no OnActivated
            Location = new System.Drawing.Point(_popLeft, _popTop);
            Activate();
         }
         else
         {
            // Hiding hands focus back to the edit, whose focus handler then resolves any pending
            // calculation.
            _edit.Focus();
         }
      }
      protected override void OnKeyPress(KeyPressEventArgs e)
      {
         _calc.PressKey(e);
      }
      protected override bool ProcessCmdKey(ref Message msg, Keys keyData)
      {
         if (keyData == Keys.Escape)
         {
            Visible = false;
            return true;
         }

         if (keyData == Keys.Delete)
         {
            // Delete is handled as a command key and never arrives as a key press, so it is passed
            // on as the same character NumberEdit sends for Delete.
            _calc.PressKey(new KeyPressEventArgs((char)0x7f));
            return true;
         }

         return base.ProcessCmdKey(ref msg, keyData);
      }
   }
}
