/*
 * Draws its Text as a grid of segmented LED characters in a Windows Forms control. Shared,
 * case-insensitive registries map names to display modes, which supply the text to show, and to
 * segment styles; each instance finds its mode by name. Size moves between the grid (Rows,
 * Columns), the LedSegment's character cell size and the pixel bounds. CalcSize derives the bounds
 * from the grid, ResizeHandler recomputes the segment size or the grid depending on ResizeMode,
 * and _changingSegmentSize makes it skip one resize the control caused itself. PaintHandler fills
 * the background, normalizes punctuation in the mode's text, then draws each cell through a cached
 * LedRenderingArgs that is rebuilt whenever colors or segment size change.
 */
using System;
using System.Collections.Specialized;
using System.ComponentModel;
using System.ComponentModel.Design.Serialization;
using System.Drawing;
using System.Drawing.Design;
using System.Windows.Forms;
namespace BriviNix.ElementsEx
{
    /// <summary>
    /// A LED-like label control.
    /// </summary>
    [ToolboxItem(true), ToolboxBitmap(typeof (Bitmaps.Utilities), "LedLabel.bmp")]
    public class LedLabel : ExBaseControl
    {
        #region Fields

        private const BorderStyle defaultBorderStyle = BriviNix.ElementsEx.BorderStyle.Flat;
        private const int defaultColumns = 10;
        /// <summary>
        /// Must match the ModeName of a registered mode; the constructor and ResetDisplayMode look
        /// it up, and FindDisplayMode throws ArgumentException if it is missing.
        /// </summary>
        private const string defaultModeName = "Normal";
        private const int defaultRows = 1;
        private const int nullCharAsInt = 0;
        /// <summary>
        /// Shared by every LedLabel instance and filled by the static constructor; keys are
        /// ModeName values, compared without regard to case.
        /// </summary>
        private static HybridDictionary _modes;
        private static HybridDictionary _styles;
        /// <summary>
        /// Set before the control resizes itself so that ResizeHandler skips the next Resize and
        /// clears the flag; internal, so other types in this assembly can set it too.
        /// </summary>
        internal bool _changingSegmentSize = false;
        /// <summary>
        /// Pixel height and width of one character cell; RenderCharacter multiplies them by the row
        /// and column to place each character.
        /// </summary>
        private int _charHt;
        private int _charWt;
        private int _columns = defaultColumns;
        private BorderStyle _borderStyle = defaultBorderStyle;
        private Color _darkColor;
        private Color _defaultDarkColor = Color.FromArgb(9, 62, 2);
        /// <summary>
        /// Cached per-paint arguments; set to null whenever the on color, off color or segment size
        /// changes, so PaintHandler builds a fresh one.
        /// </summary>
        private LedRenderingArgs _ledRenderingArgs;
        private LedDisplayMode _mode;
        /// <summary>
        /// Passed as the punctuation of the blank cells that pad the display past the end of the
        /// text.
        /// </summary>
        private char _nullChar;
        private LedResizeMode _resizeMode;
        private int _rows = defaultRows;
        private LedSegment _segment = null;
        /// <summary>
        /// Tells the Segment getter whether the current _segment already has this control's
        /// StyleChanged and SizeChanged handlers, so they are attached only once.
        /// </summary>
        private bool _segmentEventHandlersSet = false;
        private Timer _timer;
        /// <summary>
        /// Invariant-culture upper-case copy of Text, refreshed by TextChangeHandler; internal, so
        /// other types in this assembly can read it.
        /// </summary>
        internal string _upperCaseText = "";

        #endregion

        #region Initialization

        /// <summary>
        /// Class constructor.
        /// </summary>
        static LedLabel()
        {
            // The true argument makes keys case-insensitive, so "normal" finds the same mode as
            // "Normal", and two names differing only in case cannot both be registered.
            _modes = new HybridDictionary(true);
            LedLabel.RegisterDisplayMode(new LedNormalMode());
            LedLabel.RegisterDisplayMode(new LedClockMode());
            LedLabel.RegisterDisplayMode(new Led24HourClockMode());

            _styles = new HybridDictionary(true);
            LedLabel.RegisterSegmentStyle(new FourteenSegmentStyle());
            LedLabel.RegisterSegmentStyle(new SevenSegmentStyle());
        }

        /// <summary>
        /// Class constructor.
        /// </summary>
        public LedLabel()
        {
            // Throws ArgumentException if no registered mode has the default name. The timer is
            // not started here; only the DisplayMode setter enables it.
            _mode = LedLabel.FindDisplayMode(defaultModeName);
            _columns = defaultColumns;
            _rows = defaultRows;
            _darkColor = _defaultDarkColor;
            _nullChar = '\0';
            _resizeMode = LedResizeMode.RetainSegmentSize;
            _changingSegmentSize = false;

            // A Windows Forms timer raises Tick on the UI thread, so TimerTick can call Invalidate
            // directly.
            _timer = new Timer();
            _timer.Tick += new System.EventHandler(this.TimerTick);

            this.BackColor = Color.Black;
            this.ForeColor = Color.GreenYellow;

            // Sizes the control for the default 10 columns by 1 row. The Resize handler is
            // attached only afterwards, so this first size change is not passed to ResizeHandler.
            CalcSize();

            this.DockChanged += new EventHandler(DockChangeHandler);
            this.ForeColorChanged += new EventHandler(ForeColorChangeHandler);
            this.Paint += new PaintEventHandler(this.PaintHandler);
            this.Resize += new System.EventHandler(this.ResizeHandler);
            this.TextChanged += new EventHandler(this.TextChangeHandler);
        }

        #endregion

        #region Mode and style registration

        /// <summary>
        /// Returns a reference to the display mode registered with the specified name.
        /// </summary>
        /// <param name="modeName">Name of a registered mode.</param>
        /// <returns>Mode registered with the specified name.</returns>
        /// <exception cref="System.ArgumentException">The specified name is not registered.</exception>
        public static LedDisplayMode FindDisplayMode(string modeName)
        {
            if (_modes.Contains(modeName))
            {
                return (LedDisplayMode) _modes[modeName];
            }

            throw new ArgumentException(string.Format("LedDisplayMode '{0}' has not been registered.", modeName));
        }

        /// <summary>
        /// Returns a reference to the segment style registered with the specified name.
        /// </summary>
        /// <param name="styleName">Name of a registered segment style.</param>
        /// <returns>Style registered with the specified name.</returns>
        /// <exception cref="System.ArgumentException">The specified name is not registered.</exception>
        public static LedSegmentStyle FindSegmentStyle(string styleName)
        {
            if (_styles.Contains(styleName))
            {
                return (LedSegmentStyle) _styles[styleName];
            }

            throw new ArgumentException(string.Format("LedSegmentStyle '{0}' has not been registered.", styleName));
        }


        /// <summary>
        /// Returns the live shared dictionary, not a copy; entries added through it skip the
        /// duplicate-name check in RegisterDisplayMode.
        /// </summary>
        public static HybridDictionary DisplayModes
        {
            get { return _modes; }
        }

        public static HybridDictionary SegmentStyles
        {
            get { return _styles; }
        }

        /// <summary>
        /// Registers a handler class that processes display for a particular display mode.
        /// </summary>
        /// <param name="mode">Display mode handler instance.</param>
        /// <exception cref="System.ArgumentException">A mode with the same name is already registered.</exception>
        public static void RegisterDisplayMode(LedDisplayMode mode)
        {
            // The check is case-insensitive; it throws with a message naming the mode before Add
            // would reject the key.
            if (_modes.Contains(mode.ModeName))
            {
                throw new ArgumentException(
                    string.Format("LedDisplayMode '{0}' has already been registered.", mode.ModeName));
            }

            _modes.Add(mode.ModeName, mode);
        }

        /// <summary>
        /// Registers a handler class that processes display for a particular LED segment style.
        /// </summary>
        /// <param name="style">Segment style.</param>
        /// <exception cref="System.ArgumentException">A style with the same name is already registered.</exception>
        public static void RegisterSegmentStyle(LedSegmentStyle style)
        {
            if (_styles.Contains(style.StyleName))
            {
                throw new ArgumentException(
                    string.Format("LedSegmentStyle '{0}' has already been registered.", style.StyleName));
            }

            _styles.Add(style.StyleName, style);
        }

        /// <summary>
        /// Background image; hidden from the property browser.
        /// </summary>
        [Browsable(false)]
        public override Image BackgroundImage
        {
            get { return base.BackgroundImage; }
            set { base.BackgroundImage = value; }
        }

        #endregion

        #region Properties

        /// <summary>
        /// Determines the style of the border surrounding the LedLabel.
        /// </summary>
        [Category("Appearance"), Description("Determines the style of the border surrounding the LedLabel."),
         DefaultValue(defaultBorderStyle)]
        public BorderStyle BorderStyle
        {
            get { return _borderStyle; }
            set
            {
                // Only repaints; the border does not change the bounds, which CalcSize sets with a
                // fixed 2 to 4 pixel margin.
                if (_borderStyle != value)
                {
                    _borderStyle = value;
                    Invalidate();
                }
            }
        }

        /// <summary>
        /// Number of character columns to display in the LedLabel.
        /// </summary>
        [Category("Appearance"), Description("The number of character columns in the LedLabel."),
         DefaultValue(defaultColumns)]
        public int Columns
        {
            get { return _columns; }
            set
            {
                if (_columns != value)
                {
                    // Values below 1 are stored as 1. The comparison above uses the raw value, so
                    // setting 0 when Columns is already 1 still runs CalcSize.
                    if (value < 1)
                    {
                        _columns = 1;
                    }
                    else
                    {
                        _columns = value;
                    }

                    // Resizes the control to fit the new grid; _changingSegmentSize is not set
                    // here, so the resulting Resize is handled normally by ResizeHandler.
                    this.CalcSize();
                    Invalidate();
                }
            }
        }

        /// <summary>
        /// Background color of unused (darkened) LED segments.
        /// </summary>
        [Category("Appearance"), Description("Background color of unused (darkened) LED segments.")]
        public Color DarkSegmentColor
        {
            get { return _darkColor; }
            set
            {
                if (_darkColor != value)
                {
                    _darkColor = value;
                    // The off color is stored in the cached rendering args, so they must be
                    // rebuilt on the next paint.
                    _ledRenderingArgs = null;
                    Invalidate();
                }
            }
        }

        /// <summary>
        /// Used by the CF to restore the default value of the DarkSegmentColor property when the designer's
        /// reset method for the property is invoked.
        /// </summary>
        protected void ResetDarkSegmentColor()
        {
            this.DarkSegmentColor = _defaultDarkColor;
        }

        /// <summary>
        /// Used by the CF to determine if the value of the DarkSegmentColor property has changed
        /// from its default value.
        /// </summary>
        /// <returns>True if the DarkSegmentColor property has changed from the default value, False otherwise.</returns>
        protected bool ShouldSerializeDarkSegmentColor()
        {
            return _darkColor != _defaultDarkColor;
        }

        /// <summary>
        /// The manner in which the LedLabel's Text property is displayed.
        /// </summary>
        [Category("Appearance"), Description("The manner in which the LedLabel's Text property is displayed."),
         TypeConverter(typeof (Design.LedDisplayModeConverter))]
        public string DisplayMode
        {
            get { return this._mode.ModeName; }
            set
            {
                // The comparison is case-sensitive while the lookup is not, so "normal" on a
                // "Normal" label looks the mode up again and re-applies it. An unknown name throws
                // before _mode or the timer change.
                if (_mode.ModeName != value)
                {
                    _mode = LedLabel.FindDisplayMode(value);
                    Invalidate();

                    // The timer is stopped first, so a mode whose RefreshRate is 0 or less leaves
                    // it off. A rate of 1000 repaints the control about once a second through
                    // TimerTick.
                    _timer.Enabled = false;

                    if (_mode.RefreshRate > 0)
                    {
                        _timer.Interval = _mode.RefreshRate;
                        _timer.Enabled = true;
                    }
                }
            }
        }

        /// <summary>
        /// Used by the CF to restore the default value of the DisplayMode property when the designer's
        /// reset method for the property is invoked.
        /// </summary>
        protected void ResetDisplayMode()
        {
            this.DisplayMode = LedLabel.defaultModeName;
        }

        /// <summary>
        /// Used by the CF to determine if the value of the DisplayMode property has changed
        /// from its default value.
        /// </summary>
        /// <returns>True if the DisplayMode property has changed from the default value, False otherwise.</returns>
        protected bool ShouldSerializeDisplayMode()
        {
            // Case-sensitive, so a mode chosen as "normal" is still serialized.
            return !this.DisplayMode.Equals(LedLabel.defaultModeName);
        }

        /// <summary>
        /// Font; hidden from the property browser.
        /// </summary>
        [Browsable(false)]
        public override Font Font
        {
            get { return base.Font; }
            set { base.Font = value; }
        }

        /// <summary>
        /// The resizing behavior of the LedLabel.
        /// </summary>
        [Category("Behavior"), Description("The resizing behavior of the LedLabel."),
         DefaultValue(LedResizeMode.RetainSegmentSize)]
        public LedResizeMode ResizeMode
        {
            get { return this._resizeMode; }
            set
            {
                // Only stored; it takes effect at the next Resize, and PaintHandler forces
                // RetainSegmentSize while the control is docked.
                if (_resizeMode != value)
                {
                    _resizeMode = value;
                }
            }
        }

        /// <summary>
        /// Number of rows to display in the LedLabel.
        /// </summary>
        [Category("Appearance"), Description("The number of rows in the LedLabel."), DefaultValue(defaultRows)]
        public int Rows
        {
            get { return _rows; }
            set
            {
                if (_rows != value)
                {
                    if (value < 1)
                    {
                        _rows = 1;
                    }
                    else
                    {
                        _rows = value;
                    }

                    this.CalcSize();
                    Invalidate();
                }
            }
        }

        /// <summary>
        /// Properties governing display of the LedLabel's segments.
        /// </summary>
        [Category("Appearance"), Description("Properties governing display of the LedLabel's segments."),
         DefaultValue(null), TypeConverter(typeof (Design.LedSegmentConverter)),
         DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
        public LedSegment Segment
        {
            get
            {
                // A default LedSegment is created on first access, so code that reads Segment,
                // such as CalcSize or RenderCharacter, never sees null even after the setter
                // assigns null.
                if (_segment == null)
                {
                    _segment = new LedSegment();
                }

                if (!_segmentEventHandlersSet)
                {
                    _segment.StyleChanged += new EventHandler(SegmentStyleChangeHandler);
                    _segment.SizeChanged += new EventHandler(SegmentSizeChangeHandler);
                    _segmentEventHandlersSet = true;
                }

                return _segment;
            }
            set
            {
                if (_segment != value)
                {
                    if (_segment != null)
                    {
                        // Removing a newly created delegate still detaches the old handler,
                        // because delegates with the same target and method compare equal.
                        _segment.StyleChanged -= new EventHandler(SegmentStyleChangeHandler);
                        _segment.SizeChanged -= new EventHandler(SegmentSizeChangeHandler);
                        _segmentEventHandlersSet = false;
                    }

                    _segment = value;

                    if (_segment != null)
                    {
                        _segment.StyleChanged += new EventHandler(SegmentStyleChangeHandler);
                        _segment.SizeChanged += new EventHandler(SegmentSizeChangeHandler);
                        _segmentEventHandlersSet = true;
                    }

                    // CalcSize can raise Resize several times. The flag makes ResizeHandler skip
                    // only the first of them and clear it; it is cleared again here in case no
                    // Resize occurred.
                    this._changingSegmentSize = true;
                    this.CalcSize();
                    this._changingSegmentSize = false;
                    Invalidate();
                }
            }
        }

        #endregion

        #region Private methods

        /// <summary>
        /// Paints the character specified by the arguments, which are derived from the current
        /// DisplayMode text, at the given display position.
        /// </summary>
        /// <param name="character">Character to paint.</param>
        /// <param name="punctuation">Punctuation following the character, or '\0' if none.</param>
        /// <param name="pos">0 .. total number of items being painted, 0 .. _rows*_columns</param>
        /// <returns>True if the entire display area has been painted, False otherwise.</returns>
        protected bool RenderCharacter(char character, char punctuation, int pos)
        {
            int rowPos;

            if (_rows == 1)
            {
                rowPos = 0;
            }
            else
            {
                // pos/_columns is integer division, so rowPos is the whole-row quotient: with 10
                // columns, pos 23 gives row 2 and column 3, drawn at X = 3 * _charWt, Y = 2 *
                // _charHt.
                rowPos = (int) Math.Ceiling((double) (pos/_columns));
            }

            int columnPos;

            if (_rows == 1 || rowPos == 0)
            {
                columnPos = pos;
            }
            else
            {
                columnPos = pos - (rowPos*_columns);
            }

            int pixelX = columnPos*_charWt;
            int pixelY = rowPos*_charHt;
            // Writes into the shared cached args, which PaintHandler creates before it calls this
            // method.
            _ledRenderingArgs.X = pixelX;
            _ledRenderingArgs.Y = pixelY;

            // PaintHandler keeps passing the following characters to the same cell until this
            // returns true, and only then moves to the next cell.
            return Segment.RenderChar(character, punctuation, _ledRenderingArgs);
        }

        #endregion

        #region Internal methods

        /// <summary>
        /// Sets the bounds from the grid plus a border margin of 3 by 2 pixels at segment size 1,
        /// or 4 by 4 otherwise. With 10 columns of 17-pixel cells at size 1, Width becomes 173.
        /// Each change to Width or Height can raise Resize.
        /// </summary>
        protected internal void CalcSize()
        {
            LedSegment seg = this.Segment;
            this._charHt = seg.CharacterHeight;
            this._charWt = seg.CharacterWidth;

            if (seg.Size == 1)
            {
                this.Width = (this._columns*this._charWt) + 3;
                this.Height = (this._rows*this._charHt) + 2;
            }
            else
            {
                this.Width = (this._columns*this._charWt) + 4;
                this.Height = (this._rows*this._charHt) + 4;
            }

            this.SetBounds(this.Left, this.Top, this.Width, this.Height);
        }

        /// <summary>
        /// Gets the cell size from the bounds minus 4 pixels, then counts whole 17-pixel widths
        /// (7*2+3) and 30-pixel heights (7*4+2) in the cell, plus one. Width 204 with 10 columns
        /// gives a 20-pixel cell and segSizeW 2; height 64 with 1 row gives a 60-pixel cell and
        /// segSizeH 3.
        /// </summary>
        protected void RecalculateSegmentSize()
        {
            int segSizeW = 1;
            int segSizeH = 1;
            _charWt = (this.Width - 4)/this._columns;

            if (_charWt >= ((7*2) + 3))
            {
                segSizeW = (_charWt/((7*2) + 3)) + 1;
            }

            _charHt = (this.Height - 4)/this._rows;

            if (_charHt >= ((7*4) + 2))
            {
                segSizeH = (_charHt/((7*4) + 2)) + 1;
            }

            LedSegment s = this.Segment;

            // When both estimates differ from the current size the larger one wins, so the example
            // above sets Size to 3; when only one differs, that one is used; when neither differs,
            // Size is left alone.
            if ((segSizeW != s.Size) && (segSizeH != s.Size))
            {
                s.Size = Math.Max(segSizeW, segSizeH);
            }
            else if (segSizeW != s.Size)
            {
                Segment.Size = segSizeW;
            }
            else if (segSizeH != s.Size)
            {
                s.Size = segSizeH;
            }

            // The segment size is stored in the cached args, so they are dropped for the next
            // paint.
            this._ledRenderingArgs = null;
        }

        /// <summary>
        /// Does the reverse of CalcSize and keeps the bounds the user chose: width 180 at size 1
        /// with 17-pixel cells gives (180-3)/17 = 10 columns. Pixels left over stay blank, and both
        /// counts are clamped to at least 1.
        /// </summary>
        protected void RecalculateRowsAndColumns()
        {
            LedSegment seg = this.Segment;
            this._charHt = seg.CharacterHeight;
            this._charWt = seg.CharacterWidth;

            if (seg.Size == 1)
            {
                this._columns = (this.Width - 3)/this._charWt;
                this._rows = (this.Height - 2)/this._charHt;
            }
            else
            {
                this._columns = (this.Width - 4)/this._charWt;
                this._rows = (this.Height - 4)/this._charHt;
            }

            if (this._columns < 1)
            {
                this._columns = 1;
            }

            if (this._rows < 1)
            {
                this._rows = 1;
            }
        }

        #endregion

        #region Event handlers

        /// <summary>
        /// Switches to segment-size resizing while the control is docked.
        /// </summary>
        private void DockChangeHandler(object sender, EventArgs e)
        {
            // Undocking does not restore the previous ResizeMode.
            if (Dock != DockStyle.None)
            {
                this.ResizeMode = LedResizeMode.RetainSegmentSize;
            }
        }

        private void ForeColorChangeHandler(object sender, EventArgs e)
        {
            // ForeColor is the lit color stored in the cached args, so they must be rebuilt.
            this._ledRenderingArgs = null;
        }

        /// <summary>
        /// Render the segmented characters for the current DisplayMode's text.
        /// </summary>
        private void PaintHandler(object sender, PaintEventArgs e)
        {
            // When undocked in RetainSegmentSize mode, every paint sets the bounds back to the
            // size the grid and current segment need.
            if (Dock == DockStyle.None && _resizeMode == LedResizeMode.RetainSegmentSize)
            {
                CalcSize();
            }

            if (Dock != DockStyle.None)
            {
                this.ResizeMode = LedResizeMode.RetainSegmentSize;
            }

            if (this._ledRenderingArgs == null)
            {
                this._ledRenderingArgs = new LedRenderingArgs(this.ForeColor, this._darkColor, Segment.Size);
            }

            this._ledRenderingArgs.Graphics = e.Graphics;
            // One pixel smaller than the control, so the right and bottom edges fall inside it.
            // Ridge and Groove borders take one more pixel.
            Rectangle r = new Rectangle(0, 0, this.Width - 1, this.Height - 1);

            if (_borderStyle != BorderStyle.None)
            {
                if ((_borderStyle == BorderStyle.Ridge) || (_borderStyle == BorderStyle.Groove))
                {
                    r.Width -= 1;
                    r.Height -= 1;
                }

                // r is passed by ref, so DrawBorder can change it, and the fill below uses the
                // rectangle it leaves.
                CanvasUtilities.DrawBorder(e.Graphics, ref r, _borderStyle);
            }

            using (SolidBrush brush = new SolidBrush(this.BackColor))
                e.Graphics.FillRectangle(brush, r);

            string discreteText = _mode.DisplayText(this);

            if (discreteText.Length > 0)
            {
                // A leading mark has no character to attach to, so a space is put in front of it:
                // ".5" becomes " .5".
                if (discreteText[0] == ',' || discreteText[0] == '.')
                {
                    discreteText = ' ' + discreteText;
                }

                // Splits runs of marks so each one gets its own blank cell. "1.." becomes "1. .":
                // at a = 2 a space is inserted, and a skips past it. Starting at 2 is enough
                // because index 0 is no longer a mark after the step above.
                for (int a = 2; a < discreteText.Length; a += 1)
                {
                    if ((discreteText[a] == '.' || discreteText[a] == ',') &&
                        (discreteText[a - 1] == '.' || discreteText[a - 1] == ','))
                    {
                        discreteText = discreteText.Insert(a, " ");
                        a += 1;
                    }
                }
            }

            {
                int i = 0;
                bool done = false;
                char punctuation;
                // Visits every cell, Rows times Columns. i moves through the text separately
                // because a mark is drawn with the character before it: "1.5" puts '1' with '.' in
                // cell 0 and '5' in cell 1. Cells past the text get spaces, and text beyond the
                // last cell is not drawn.
                for (int charIndex = 0; charIndex < (_columns*_rows); charIndex += 1)
                {
                    done = false;

                    while (!done)
                    {
                        punctuation = '\0';


                        // Looks ahead only when a next character exists, so the last character
                        // never has a mark.
                        if (i < (discreteText.Length - 1))
                        {
                            if ((discreteText[i + 1] == '.') || (discreteText[i + 1] == ','))
                            {
                                punctuation = discreteText[i + 1];
                            }
                        }

                        if (i >= discreteText.Length)
                        {
                            done = RenderCharacter(' ', _nullChar, charIndex);
                        }
                        else
                        {
                            done = RenderCharacter(discreteText[i], punctuation, charIndex);
                        }

                        // A nonzero mark means two text positions were used by this cell, the
                        // character and its mark.
                        if (punctuation > 0)
                        {
                            i += 2;
                        }
                        else
                        {
                            i += 1;
                        }
                    }
                }
            }
        }

        private void ResizeHandler(object sender, EventArgs e)
        {
            // Which recalculation runs depends on ResizeMode: RecalculateSegmentSize for
            // RetainSegmentSize, RecalculateRowsAndColumns for any other value.
            if (!_changingSegmentSize)
            {
                if (_resizeMode == LedResizeMode.RetainSegmentSize)
                {
                    RecalculateSegmentSize();
                }
                else
                {
                    RecalculateRowsAndColumns();
                }

                Invalidate();
            }
            else
            {
                // Clearing the flag means only one Resize is skipped for each time it is set.
                _changingSegmentSize = false;
            }
        }

        private void SegmentSizeChangeHandler(object sender, EventArgs e)
        {
            this._ledRenderingArgs = null;
            // The flag is not cleared here; ResizeHandler clears it, so the first Resize after
            // this point, from CalcSize or later, is skipped.
            this._changingSegmentSize = true;
            this.CalcSize();
            Invalidate();
        }

        private void SegmentStyleChangeHandler(object sender, EventArgs e)
        {
            // A style change only repaints; unlike a size change, it leaves the bounds and the
            // cached args as they are.
            Invalidate();
        }

        private void TextChangeHandler(object sender, EventArgs e)
        {
            // The invariant culture makes the same Text upper-case the same way whatever the
            // machine's culture.
            _upperCaseText = Text.ToUpper(System.Globalization.CultureInfo.InvariantCulture);
            Invalidate();
        }

        private void TimerTick(object sender, EventArgs e)
        {
            // Repaints so that modes with a positive RefreshRate redraw their text, which they get
            // from DisplayText on each paint.
            Invalidate();
        }

        #endregion
    }

    /// <summary>
    /// ResizeHandler calls RecalculateSegmentSize for RetainSegmentSize and
    /// RecalculateRowsAndColumns for RetainRowsAndColumns.
    /// </summary>
    public enum LedResizeMode
    {
        RetainSegmentSize,
        RetainRowsAndColumns
    }
}
