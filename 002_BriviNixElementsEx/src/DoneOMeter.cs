/*
 * Draws a progress meter control that fills a share of its area according to where Value lies
 * between Minimum and Maximum. Appearance and range setters store the new value and call
 * Invalidate only when it differs, and OnPaint then draws the image that GetControlImage builds
 * off-screen. That image has a border, a fill in DoneColor or a cut of the background image, and
 * an optional centred label. The part of the label over the fill is drawn in the contrasting
 * colour, and the rest in ForeColor. The three enums at the end pick the background image mode,
 * the label content and the fill direction.
 */
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;

namespace BriviNix.ElementsEx
{
    [ToolboxBitmap(typeof(BriviNix.ElementsEx.Bitmaps.Utilities), "DoneOMeter.bmp"),
    ToolboxItem(true)]
    public class DoneOMeter : BriviNix.ElementsEx.ExBaseControl
    {
        /// <summary>
        /// Range defaults are 0 to 100 with Value 0, so a new meter paints empty with a "0%" label.
        /// </summary>
        private int _minValue = 0;
        private MeterImageStyle _backgroundImageStyle = MeterImageStyle.Stretch;
        private BriviNix.ElementsEx.BorderStyle _borderStyle = BriviNix.ElementsEx.BorderStyle.Sunken;
        private Color _doneColor = Color.Blue;
        private Color _foreContrast = Color.White;
        private int _maxValue = 100;
        private MeterOrientation _orientation = MeterOrientation.Horizontal;
        private MeterTextStyle _textStyle = MeterTextStyle.Percentage;
        private int _value = 0;

        /// <summary>
        /// Gives the control a default size of 100 by 23 pixels.
        /// </summary>
        public DoneOMeter()
            : base()
        {
            Height = 23;
            Width = 100;
        }

        /// <summary>
        /// Draws the whole control as one bitmap, which the using block disposes after each paint.
        /// </summary>
        protected override void OnPaint(System.Windows.Forms.PaintEventArgs e)
        {
            using (Image backImage = GetControlImage(e.Graphics))
                e.Graphics.DrawImage(backImage,
                    new Rectangle(0, 0, Width, Height),
                    0, 0, Width, Height,
                    GraphicsUnit.Pixel);


        }

        /// <summary>
        /// Returns the filled fraction from 0 to 1; for example, Minimum 0, Maximum 200 and Value
        /// 50 give 50 / 200 = 0.25.
        /// </summary>
        private float _GetDonePercentage()
        {
            float answer = 0f;
            int donePoints = _maxValue - _minValue;
            int currPoints = _value - _minValue;

            // Clamps the offset to [0, range], so the fraction can never fall below 0 or go above
            // 1.
            if (currPoints < 0)
                currPoints = 0;
            if (currPoints > donePoints)
                currPoints = donePoints;
            // An empty or inverted range (Maximum <= Minimum) yields 0 instead of dividing by
            // zero.
            if (donePoints > 0)
                answer = (float)currPoints / (float)donePoints;

            return answer;
        }

        /// <summary>
        /// Hides the inherited BorderStyle with the library's own enum, which GetControlImage
        /// passes to CanvasUtilities.DrawBorder.
        /// </summary>
        [Description("Determines the appearance of the border surrounding the DoneOMeter"),
        Category("Appearance")]
        public new BriviNix.ElementsEx.BorderStyle BorderStyle
        {
            get { return _borderStyle; }
            set
            {
                if (_borderStyle != value)
                {
                    _borderStyle = value;
                    this.Invalidate();
                }
            }
        }

        [Description("Determines the color which will be used to represent the completed area of the DoneOMeter."), Category("Appearance")]
        public Color DoneColor
        {
            get { return _doneColor; }
            set
            {
                if (_doneColor != value)
                {
                    _doneColor = value;
                    this.Invalidate();
                }
            }
        }

        [Description("Determines the color of the text, which is over the completed portion of the DoneOMeter."), Category("Appearance")]
        public Color ForeContrastingColor
        {
            get { return _foreContrast; }
            set
            {
                if (_foreContrast != value)
                {
                    _foreContrast = value;
                    this.Invalidate();
                }
            }
        }

        [Description("Determines how the image will be displayed in the DoneOMeter"),
        Category("Appearance")]
        public MeterImageStyle BackgroundImageStyle
        {
            get { return _backgroundImageStyle; }
            set
            {
                if (_backgroundImageStyle != value)
                {
                    _backgroundImageStyle = value;
                    this.Invalidate();
                }
            }
        }

        [Description("Determines the orientation of the DoneOMeter."), Category("Appearance")]
        public MeterOrientation Orientation
        {
            get { return _orientation; }
            set
            {
                if (_orientation != value)
                {
                    _orientation = value;
                    this.Invalidate();
                }
            }
        }

        [Description("Determines how the descriptive text is displayed in the DoneOMeter."), Category("Appearance")]
        public MeterTextStyle TextStyle
        {
            get { return _textStyle; }
            set
            {
                if (_textStyle != value)
                {
                    _textStyle = value;
                    this.Invalidate();
                }
            }
        }

        /// <summary>
        /// Hidden from the property grid and exposed with a getter only.
        /// </summary>
        [Browsable(false)]
        public override RightToLeft RightToLeft
        {
            get
            {
                return base.RightToLeft;
            }
        }

        /// <summary>
        /// Hidden from the property grid because GetControlImage overwrites Text with the label on
        /// every paint.
        /// </summary>
        [Browsable(false)]
        public override string Text
        {
            get
            {
                return base.Text;
            }
        }

        [Description("The default maximum value of the DoneOMeter."),
        Category("Behavior"),
        DefaultValue(0)]
        public int Maximum
        {
            // If the new maximum drops below the minimum, the minimum is moved 100 below it; for
            // example, Minimum 50 with Maximum set to 20 gives Minimum -80.
            get { return _maxValue; }
            set
            {
                if (_maxValue != value)
                {
                    _maxValue = value;
                    if (value < _minValue)
                        _minValue = value - 100;
                    // Sending the current value back through the Value setter clamps it into the
                    // new range.
                    Value = _value; // if over range, will be reset to retain in range.
                    this.Invalidate();
                }
            }
        }

        [Category("Behavior"),
        DefaultValue(0),
        Description("The minimum value of the DoneOMeter.")]
        public int Minimum
        {
            get { return _minValue; }
            set
            {
                if (_minValue != value)
                {
                    // The mirror rule: a minimum above the maximum pushes the maximum to minimum +
                    // 100; for example, Maximum 100 with Minimum set to 150 gives Maximum 250.
                    _minValue = value;
                    if (value > _maxValue)
                        _maxValue = value + 100;
                    Value = _value; // if over range, will be reset to retain in range.
                    this.Invalidate();
                }
            }
        }

        [Description("The current value of the DoneOMeter."),
        Category("Behavior"),
        DefaultValue(0)]
        public int Value
        {
            get { return _value; }
            set
            {
                // Input outside [Minimum, Maximum] is stored as the nearer bound. A value equal to
                // the stored one, once in range, skips the repaint.
                // retain in range
                if (value > _maxValue)
                    value = _maxValue;
                else if (value < _minValue)
                    value = _minValue;

                // The clamped value is stored and repainted only if it differs from the current
                // one.
                if (_value != value)
                {
                    _value = value;
                    this.Invalidate();
                }
            }
        }


        /// <summary>
        /// Builds the full control picture in a new bitmap in five steps: back colour, border,
        /// filled area, then label, and the caller must dispose it. The Graphics argument is used
        /// only in OnPaint's call; all drawing goes to the bitmap's own Graphics.
        /// </summary>
        public Image GetControlImage(Graphics g)
        {

            Rectangle controlRect;
            // Groove and ridge borders get a rectangle two pixels smaller instead of one; for
            // example, a 100 by 23 control gives 98 by 21 here instead of 99 by 22.
            if (BorderStyle == BriviNix.ElementsEx.BorderStyle.Groove || BorderStyle == BriviNix.ElementsEx.BorderStyle.Ridge)
                controlRect = new Rectangle(0, 0, Width - 2, Height - 2);
            else
                controlRect = new Rectangle(0, 0, Width - 1, Height - 1);

            // The buffer is the rectangle plus 2 in each direction, so for Sunken at 100 by 23 it
            // is 101 by 24.
            Bitmap buffer = new Bitmap(controlRect.Width + 2, controlRect.Height + 2);
            Graphics bg = Graphics.FromImage(buffer);

            // paint back color
            bg.FillRectangle(new SolidBrush(this.BackColor),
                new Rectangle(0, 0, Width, Height));

            // draw border
            BriviNix.ElementsEx.CanvasUtilities.DrawBorder(bg, ref controlRect, _borderStyle);

            // calc completed rectangle
            float donePercentage = _GetDonePercentage();
            // controlRect went to DrawBorder by reference, so the fill uses whatever rectangle
            // that call left in it.
            Rectangle bgRect;
            int borderSize;
            if (_orientation == MeterOrientation.Horizontal)
            {
                // Horizontal fills grow from the left; Convert.ToInt32 rounds, so a width of 96 at
                // 0.25 gives 24 pixels.
                borderSize = System.Convert.ToInt32(controlRect.Width * donePercentage);
                bgRect = new Rectangle(controlRect.X, controlRect.Y, borderSize, controlRect.Height);
            }
            else
            {
                // Vertical fills grow upward from the bottom, so the fill's top edge sits at the
                // bottom minus the filled height.
                borderSize = System.Convert.ToInt32(controlRect.Height * donePercentage);
                bgRect = new Rectangle(controlRect.X, controlRect.Y + controlRect.Height - borderSize, controlRect.Width, borderSize);
            }

            // draw background
            if (this.BackgroundImage != null)
            {
                // The background image is first scaled to the inner rectangle, so the cuts below
                // come from an image the size of the control.
                Bitmap imgPiece = new Bitmap(controlRect.Width, controlRect.Height);
                Graphics gp = Graphics.FromImage(imgPiece);

                // render image (minus border)
                gp.DrawImage(BackgroundImage,
                    new Rectangle(0, 0, imgPiece.Width, imgPiece.Height),
                    0, 0, BackgroundImage.Width, BackgroundImage.Height,
                    GraphicsUnit.Pixel);

                // Stretch copies the part of the scaled image that matches the fill (the left
                // part, or the bottom part for vertical), so the image is revealed rather than
                // squashed.
                if (_backgroundImageStyle == MeterImageStyle.Stretch)
                {
                    if (_orientation == MeterOrientation.Horizontal)
                        bg.DrawImage(imgPiece, bgRect,
                            0, 0, bgRect.Width, bgRect.Height,
                            GraphicsUnit.Pixel);
                    else
                        bg.DrawImage(imgPiece, bgRect,
                            0, imgPiece.Height - bgRect.Height, bgRect.Width, bgRect.Height,
                            GraphicsUnit.Pixel);
                }
                else if (_backgroundImageStyle == MeterImageStyle.HorizontalSlice)
                {
                    // HorizontalSlice stretches the top one-pixel row of the scaled image down
                    // over the whole fill.
                    bg.DrawImage(imgPiece, bgRect,
                        0, 0, bgRect.Width, 1,
                        GraphicsUnit.Pixel);
                }
                else if (_backgroundImageStyle == MeterImageStyle.VerticalSlice)
                {
                    // VerticalSlice stretches the leftmost one-pixel column across the whole fill.
                    bg.DrawImage(imgPiece, bgRect,
                        0, 0, 1, bgRect.Height,
                        GraphicsUnit.Pixel);
                }
                gp.Dispose();
                imgPiece.Dispose();
            }
            else
            {
                // Without a background image the fill is a solid DoneColor rectangle.
                bg.FillRectangle(new SolidBrush(_doneColor), bgRect);
            }

            // draw the text
            if (this._textStyle != MeterTextStyle.None)
            {
                // figure out text
                if (this._textStyle == MeterTextStyle.Percentage)
                    Text = ((int)(donePercentage * 100)).ToString() + "%";
                else if (_textStyle == MeterTextStyle.Value)
                    Text = Value.ToString();

                // calc text rect
                int textHeight = BriviNix.ElementsEx.CanvasUtilities.TextHeight(Text, this.Font, bg);
                // The label is measured with the buffer's Graphics and centred in the inner
                // rectangle; the extra pixel on each side gives DrawString room.
                int textWidth = BriviNix.ElementsEx.CanvasUtilities.TextWidth(Text, this.Font, bg);
                Rectangle textRect = new Rectangle(
                    (controlRect.Width - textWidth) / 2,
                    (controlRect.Height - textHeight) / 2,
                    textWidth + 1,
                    textHeight + 1);

                // adjust for border
                if (this._orientation == MeterOrientation.Horizontal)
                    textRect.Y += 2;
                else
                    textRect.X += 2;

                // build text with background
                Bitmap textPart = new Bitmap(textRect.Width, textRect.Height);
                Graphics gText = Graphics.FromImage(textPart);

                // The boundary starts with zero size and gets an area only in the mixed cases
                // below; that area is the part of the label that lies over the fill.
                Rectangle boundary = new Rectangle(
                    textRect.X,
                    textRect.Y, 0, 0);

                // Horizontal: if the fill ends at or before the label's left edge the label is all
                // ForeColor, if it reaches the label's right edge it is all contrasting colour,
                // and otherwise it is split.
                if (_orientation == MeterOrientation.Horizontal)
                {
                    // output text below bgRect? easy
                    if (bgRect.Width <= textRect.X)
                        gText.DrawString(Text, Font,
                            new SolidBrush(this.ForeColor),
                            new Rectangle(0, 0, textRect.Width, textRect.Height));
                    else if (bgRect.Width >= textRect.X + textRect.Width)
                        gText.DrawString(Text, Font,
                            new SolidBrush(_foreContrast),
                            new Rectangle(0, 0, textRect.Width, textRect.Height));
                    else
                    {
                        // output mixed foreground colors
                        gText.DrawString(Text, Font,
                            new SolidBrush(this.ForeColor),
                            new Rectangle(0, 0, textRect.Width, textRect.Height));
                        // The covered width runs from the label's left edge to the fill's end; for
                        // example, a label at X 40 and a fill 50 wide give 11.
                        boundary.Width = bgRect.Width - textRect.X + 1;
                        boundary.Height = textRect.Height;
                    }
                }
                else
                {
                    // Vertical: a fill top at or below the label's bottom leaves the label
                    // uncovered, a fill top at or above the label's top covers it, and anything
                    // between splits it.
                    if (bgRect.Y >= textRect.Y + textRect.Height)
                        gText.DrawString(Text, Font,
                            new SolidBrush(this.ForeColor),
                            new Rectangle(0, 0, textRect.Width, textRect.Height));
                    else if (bgRect.Y <= textRect.Y)
                        gText.DrawString(Text, Font,
                            new SolidBrush(_foreContrast),
                            new Rectangle(0, 0, textRect.Width, textRect.Height));
                    else
                    {
                        // output mixed foreground colors
                        gText.DrawString(Text, Font,
                            new SolidBrush(this.ForeColor),
                            new Rectangle(0, 0, textRect.Width, textRect.Height));
                        boundary.Y = bgRect.Y;
                        boundary.X = textRect.X;
                        boundary.Width = textRect.Width;
                        // Covered height runs from the fill's top to the label's bottom; for
                        // example, a label at Y 5 with height 15 and a fill top at 12 give 8.
                        boundary.Height = textRect.Height - (bgRect.Y - textRect.Y);
                    }
                }

                // draw it
                if (boundary.Height * boundary.Width > 0)
                {
                    // Only split labels reach here: area is the buffer under the label, fill
                    // included, overdrawn with the label in the contrasting colour.
                    Bitmap area = new Bitmap(textRect.Width, textRect.Height);
                    Graphics gArea = Graphics.FromImage(area);
                    gArea.DrawImage(buffer,
                        new Rectangle(0, 0, textRect.Width, textRect.Height),
                        textRect.X, textRect.Y, textRect.Width, textRect.Height,
                        GraphicsUnit.Pixel);
                    gArea.DrawString(Text, Font,
                        new SolidBrush(ForeContrastingColor),
                        new Rectangle(0, 0, textRect.Width, textRect.Height));

                    // The ForeColor label goes down first on its otherwise empty bitmap, and the
                    // contrasting piece is laid over it next.
                    bg.DrawImage(textPart,
                        textRect,
                        0, 0,
                        textRect.Width, textRect.Height,
                        GraphicsUnit.Pixel);

                    // Horizontal coverage starts at the label's left, so the source is taken from
                    // the left edge of area.
                    if (_orientation == MeterOrientation.Horizontal)
                    {
                        bg.DrawImage(area,
                            boundary,
                            0, 0,
                            boundary.Width, boundary.Height,
                            GraphicsUnit.Pixel);
                    }
                    else
                    {
                        // Vertical coverage is the lower part of the label, so the source starts
                        // boundary.Y - textRect.Y rows down in area (7 rows in the example above).
                        bg.DrawImage(area,
                            boundary,
                            0, boundary.Y - textRect.Y,
                            boundary.Width, boundary.Height,
                            GraphicsUnit.Pixel);
                    }
                    gArea.Dispose();
                    area.Dispose();
                }
                else
                {
                    // A label that is wholly over or wholly beside the fill is drawn in the single
                    // colour chosen above.
                    bg.DrawImage(textPart,
                        textRect,
                        0, 0,
                        textRect.Width, textRect.Height,
                        GraphicsUnit.Pixel);
                }
                gText.Dispose();
                textPart.Dispose();
            }

            // A new bitmap is built on every call; the caller disposes it.
            bg.Dispose();
            // The Graphics over the buffer is released before the bitmap is returned to the
            // caller.
            return buffer;
        }
    }

    /// <summary>
    /// Chooses how GetControlImage cuts the scaled background image into the filled area.
    /// </summary>
    public enum MeterImageStyle
    {
        Stretch,
        HorizontalSlice,
        VerticalSlice
    }

    /// <summary>
    /// Chooses the label: none, the truncated percentage such as "25%", or the raw Value.
    /// </summary>
    public enum MeterTextStyle
    {
        None,
        Percentage,
        Value
    }

    /// <summary>
    /// Chooses the fill direction: from the left for Horizontal, from the bottom for Vertical.
    /// </summary>
    public enum MeterOrientation
    {
        Horizontal,
        Vertical
    }
}
