using System;
using System.Drawing;
using System.Collections;
namespace BriviNix.ElementsEx
{
    /// <summary>
    /// Detailed information needed by an LedSegmentStyle when rendering character(s)
    /// in the segmented display.
    /// </summary>
    public class LedRenderingArgs
    {
        private Graphics _graphics;
        private Color _onColor;
        private Color _offColor;
        private int _segmentSize;
        private int _x;
        private int _y;
        /// <summary>
        /// Class constructor.
        /// </summary>
        /// <param name="onColor">Restored (lit) segment color.</param>
        /// <param name="offColor">Darkened (unlit) segment color.</param>
        /// <param name="segmentSize">Segment size.</param>
        public LedRenderingArgs(Color onColor, Color offColor, int segmentSize)
        {
            this._onColor = onColor;
            this._offColor = offColor;
            this._segmentSize = segmentSize;
        }

        /// <summary>
        /// Graphics context onto which the LED segments will be rendered.
        /// </summary>
        public Graphics Graphics
        {
            get { return this._graphics; }
            set { this._graphics = value; }
        }

        /// <summary>
        /// Restored (lit) segment color.
        /// </summary>
        public Color OnColor
        {
            get { return this._onColor; }
        }

        /// <summary>
        /// Darkened (unlit) segment color.
        /// </summary>
        public Color OffColor
        {
            get { return this._offColor; }
        }

        /// <summary>
        /// Segment size.
        /// </summary>
        public int SegmentSize
        {
            get { return this._segmentSize; }
        }

        /// <summary>
        /// X coordinate of left edge of character.
        /// </summary>
        public int X
        {
            get { return this._x; }
            set { this._x = value; }
        }

        /// <summary>
        /// Y coordinate of top edge of character.
        /// </summary>
        public int Y
        {
            get { return this._y; }
            set { this._y = value; }
        }
    }

    /// <summary>
    /// State (on/off) of all segments for a particular character in a particular segment style.
    /// </summary>
    public class LedCharacterSegments
    {
        private BitArray _segmentValues;
        private char _character;

        public LedCharacterSegments(char ch, bool[] values)
        {
            this._character = ch;
            this._segmentValues = new BitArray(values);
        }

        public LedCharacterSegments(char ch, int[] values)
        {
            this._character = ch;
            bool[] bitValues = new bool[values.Length];

            for (int i = 0; i < values.Length; i += 1)
            {
                bitValues[i] = values[i] != 0;
            }

            this._segmentValues = new BitArray(bitValues);
        }

        public char Character
        {
            get { return this._character; }
        }

        /// <summary>
        /// Returns True if the segment is on, False if off.
        /// </summary>
        [System.Runtime.CompilerServices.IndexerName("Element")]
        public bool this[int bitPosition]
        {
            get
            {
                if (bitPosition < 0 || bitPosition >= 19)
                    throw new IndexOutOfRangeException();
                else
                    return this._segmentValues[bitPosition];
            }
            set
            {
                if (bitPosition < 0 || bitPosition >= 19)
                    throw new IndexOutOfRangeException();
                else
                    this._segmentValues[bitPosition] = value;
            }
        }

        public int SegmentCount
        {
            get { return _segmentValues.Length; }
        }
    }

    public abstract class LedSegmentStyle
    {
        public abstract string StyleName { get; }
        public abstract int CharacterHeight(int segmentSize);
        public abstract int CharacterWidth(int segmentSize);
        public abstract bool IsCharacterSupported(char ch);
        public abstract bool RenderChar(char ch, char punctuation, LedRenderingArgs args);
    }
}
