/*
 * Exposes the colors, font and memory-button setting of a Calculator as designer properties. Every
 * property reads and writes the wrapped calculator directly, so this class keeps no copy of its
 * own values. Changes made here or on the calculator show up on both sides at once. The
 * constructor applies a default color scheme and hides the memory buttons.
 */
using System.Drawing;
using System.ComponentModel;

namespace BriviNix.ElementsEx
{
   [ToolboxItem(false), System.Serializable]
   public class PopupCalculatorAppearance
   {
      /// <summary>
      /// The calculator whose settings this object reads and writes; NumberEdit passes in the one
      /// hosted by its popup.
      /// </summary>
      private Calculator calc;
      public PopupCalculatorAppearance(Calculator calculator)
      {
         calc = calculator;
         calc.BackColor = System.Drawing.SystemColors.Window;
         calc.DisplayColor = System.Drawing.SystemColors.ActiveCaption;
         calc.DisplayTextColor = System.Drawing.SystemColors.ActiveCaptionText;
         calc.NumberButtonsColor = System.Drawing.SystemColors.WindowText;
         // Field initializers run before the constructor body, so the cCalc fields already hold
         // their defaults here, and these assignments give the calculator the values of all eight
         // fields below.
         calc.BackColor = cCalcBackColor;
         calc.DisplayColor = cCalcDisplayColor;
         calc.DisplayTextColor = cCalcDisplayTextColor;
         calc.NumberButtonsColor = cCalcNumberButtonsColor;
         calc.EditButtonsColor = cCalcEditButtonsColor;
         calc.FunctionButtonsColor = cCalcFunctionButtonsColor;
         calc.MemoryButtonsColor = cCalcMemoryButtonsColor;
         calc.OperatorButtonsColor = cCalcOperatorButtonsColor;
         // Memory buttons start hidden; the ShowMemoryButtons property can turn them back on.
         calc.ShowMemoryButtons = false;
      }
      #region Properties
      /// <summary>
      /// Defaults applied by the constructor. They are read only there, so changing them afterwards
      /// does not touch the calculator.
      /// </summary>
      private Color cCalcBackColor = System.Drawing.SystemColors.Window;
      private Color cCalcDisplayColor = System.Drawing.SystemColors.ActiveCaption;
      private Color cCalcDisplayTextColor = System.Drawing.SystemColors.ActiveCaptionText;
      private Color cCalcNumberButtonsColor = System.Drawing.SystemColors.WindowText;
      private Color cCalcEditButtonsColor = System.Drawing.Color.Maroon;
      private Color cCalcFunctionButtonsColor = System.Drawing.Color.Navy;
      private Color cCalcMemoryButtonsColor = System.Drawing.Color.Red;
      private Color cCalcOperatorButtonsColor = System.Drawing.Color.Red;

      [Browsable(true)]
      [Description("Indicates whether or not memory function buttons are displayed")]
      public bool ShowMemoryButtons
      {
         get
         {
            return calc.ShowMemoryButtons;
         }
         set
         {
            calc.ShowMemoryButtons = value;
         }
      }
      /// <summary>
      /// Straight after construction this reads the Window system color that the constructor
      /// assigned.
      /// </summary>
      [Browsable(true)]
      [Description("The background color of the popup calculator")]
      public Color BackColor
      {
         get
         {
            return calc.BackColor;
         }
         set
         {
            calc.BackColor = value;
         }
      }
      /// <summary>
      /// Starts as the ActiveCaption system color, and the display text as ActiveCaptionText, both
      /// set by the constructor.
      /// </summary>
      [Browsable(true)]
      [Description("The background color of the popup calculator's display area")]
      public Color DisplayColor
      {
         get
         {
            return calc.DisplayColor;
         }
         set
         {
            calc.DisplayColor = value;
         }
      }
      [Browsable(true)]
      [Description("The color of the popup calculator's display area text")]
      public Color DisplayTextColor
      {
         get
         {
            return calc.DisplayTextColor;
         }
         set
         {
            calc.DisplayTextColor = value;
         }
      }
      [Browsable(true)]
      [Description("The color of the popup calculator's number buttons")]
      public Color NumberButtonsColor
      {
         get
         {
            return calc.NumberButtonsColor;
         }
         set
         {
            calc.NumberButtonsColor = value;
         }
      }
      [Browsable(true)]
      [Description("The color of the popup calculator's edit buttons")]
      public Color EditButtonsColor
      {
         get
         {
            return calc.EditButtonsColor;
         }
         set
         {
            calc.EditButtonsColor = value;
         }
      }
      [Browsable(true)]
      [Description("The color of the popup calculator's function buttons")]
      public Color FunctionButtonsColor
      {
         get
         {
            return calc.FunctionButtonsColor;
         }
         set
         {
            calc.FunctionButtonsColor = value;
         }
      }
      [Browsable(true)]
      [Description("The color of the popup calculator's memory function buttons")]
      public Color MemoryButtonsColor
      {
         get
         {
            return calc.MemoryButtonsColor;
         }
         set
         {
            calc.MemoryButtonsColor = value;
         }
      }
      [Browsable(true)]
      [Description("The color of the popup calculator's operator buttons")]
      public Color OperatorButtonsColor
      {
         get
         {
            return calc.OperatorButtonsColor;
         }
         set
         {
            calc.OperatorButtonsColor = value;
         }
      }
      [Browsable(true)]
      [Description("The font used by the popup calculator")]
      public Font Font
      {
         get
         {
            return calc.Font;
         }
         set
         {
            calc.Font = value;
         }
      }
      #endregion 
   }
}
