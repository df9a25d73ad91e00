using System.Drawing;

namespace BriviNix.ElementsEx
{
  internal class CanvasUtilities
  {
    /// <summary>
    /// Draws a one-pixel frame with the first colour on the right and bottom edges and the second
    /// on the top and left, so callers swap colours to get a raised or sunken look.
    /// </summary>
    public static void DrawBevel(Graphics g, Rectangle r, Color light, Color dark)
    {
      // Only draw the bevel if the rectangle is larger than 2 pixels
      if (r.Width > 2 && r.Height > 2)
      {
        using(Pen pLight = new Pen(light))
        {
          using(Pen pDark = new Pen(dark))
          {
            // r.Right and r.Bottom are X+Width and Y+Height, so for (0,0,10,10) the right edge is
            // drawn at x=10.
            g.DrawLine(pLight, r.Right, r.Top, r.Right, r.Bottom);  // Light Right
            g.DrawLine(pLight, r.Right, r.Bottom, r.Left, r.Bottom);  // Light Bottom

            g.DrawLine(pDark, r.Right, r.Top, r.Left, r.Top);       // Dark Top
            g.DrawLine(pDark, r.Left, r.Top, r.Left, r.Bottom);      // Dark Left
          }
        }
      }
    }

    public static int TextHeight(string text, Font f, Graphics g)
    {
      // The 2048 layout width bounds wrapping, and the float height is truncated and then padded
      // by 2, so 13.6 becomes 15.
      return((int)g.MeasureString(text, f, 2048).Height + 2);
    }

    public static int TextWidth(string text, Font f, Graphics g)
    {
      return((int)g.MeasureString(text, f, 2048).Width + 2);
    }

    /// <summary>
    /// When not centred, the origin moves and the size shrinks by the same amount, keeping the
    /// right and bottom edges fixed: (0,0,100,50) by 1 gives (1,1,99,49), while centred gives
    /// (1,1,98,48).
    /// </summary>
    public static void ResizeRect(ref Rectangle rect, int resizeBy, bool centered)
    {
      rect.X = rect.X + resizeBy;
      rect.Y = rect.Y + resizeBy;

      if(!centered)
        rect.Width = rect.Width - resizeBy;
      else
        rect.Width = rect.Width - resizeBy * 2;

      if(!centered) 
        rect.Height = rect.Height - resizeBy;
      else
        rect.Height = rect.Height - resizeBy * 2;
    }

    /// <summary>
    /// r is passed by ref so the caller gets back the area inside the border.
    /// </summary>
    public static void DrawBorder(Graphics g, ref Rectangle r, BorderStyle borderStyle)
    {
      switch(borderStyle)
      {
        case BorderStyle.None:
          // Returning here skips the final shrink, so with no border r comes back unchanged.
          return;
        case BorderStyle.Raised:
          DrawBevel(g, r, SystemColors.ControlDark, SystemColors.ControlLightLight);
          break;
        case BorderStyle.Sunken:
          DrawBevel(g, r, SystemColors.ControlLightLight, SystemColors.ControlDark);
          break;
        case BorderStyle.Flat:
          DrawBevel(g, r, SystemColors.ControlDarkDark, SystemColors.ControlDarkDark);
          break;
        case BorderStyle.Ridge:
          using (Pen pen = new Pen(SystemColors.ControlDark))
            g.DrawRectangle(pen, r.X, r.Y, r.Width + 1, r.Height + 1);
          DrawBevel(g, new Rectangle(r.X + 1, r.Y + 1, r.Width, r.Height), SystemColors.ControlDark, SystemColors.ControlDark);
          DrawBevel(g, new Rectangle(r.X, r.Y, r.Width, r.Height), SystemColors.ControlLightLight, SystemColors.ControlLightLight);
          // Ridge and Groove shrink here and again below, two pixels in all, against one for the
          // single-line styles.
          ResizeRect(ref r, 1, false);
          break;
        case BorderStyle.Groove:
          using (Pen pen = new Pen(SystemColors.ControlLightLight))
            g.DrawRectangle(pen, r.X, r.Y, r.Width + 1, r.Height + 1);
          DrawBevel(g, new Rectangle(r.X + 1, r.Y + 1, r.Width, r.Height), SystemColors.ControlLightLight, SystemColors.ControlLightLight);
          DrawBevel(g, new Rectangle(r.X, r.Y, r.Width, r.Height), SystemColors.ControlDark, SystemColors.ControlDark);
          ResizeRect(ref r, 1, false);
          break;
      }

      ResizeRect(ref r, 1, false);
    }

    /// <summary>
    /// r is a copy, so the inset in the Flyover case affects only this call.
    /// </summary>
    public static void DrawButton(Graphics g, Rectangle r, CustomButtonState state)
    {
      switch(state)
      {
        case CustomButtonState.Normal:
          DrawBevel(g, r, SystemColors.ControlDark, SystemColors.ControlLight);
          break;
        case CustomButtonState.Pushed:
          DrawBevel(g, r, SystemColors.ControlLight, SystemColors.ControlDark);
          break;
        case CustomButtonState.Flyover:
          DrawBevel(g, r, SystemColors.ControlDarkDark, SystemColors.ControlLightLight); 
          ResizeRect(ref r, 1, true);
          // The second bevel is inset one pixel on every side, giving a two-pixel frame.
          DrawBevel(g, r, SystemColors.ControlDarkDark, SystemColors.ControlLightLight);
          break;
      }
    }
  }

  public enum CustomButtonState
  {
    Normal,
    Pushed,
    Flyover
  }
}
