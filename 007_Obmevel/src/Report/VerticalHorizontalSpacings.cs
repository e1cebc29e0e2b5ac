/*
 * Two small holders for one-axis spacings: a top/bottom pair and a left/right pair. Every
 * constructor and setter rejects negative values. ToString and Parse share a compact text form:
 * null when both sides are zero, one value when they match, otherwise two values joined by ", ".
 * Parse reads one or two parts through Converter.ToPoints and returns an all-zero instance for any
 * other part count.
 */
namespace Obmevel.Report
{
    using System;
    using Obmevel.Utils;

    public class VerticalSpacings
    {
        private float _top;
        private float _bottom;

        /// <summary>
        /// Both sides start at zero, which ToString renders as null.
        /// </summary>
        public VerticalSpacings()
        {
        }

        /// <summary>
        /// value &gt;= 0
        /// </summary>
        public VerticalSpacings(float value)
        {
            if (value < 0)
                throw new ArgumentOutOfRangeException("value", "[0.0, ...]");
            _top = value;
            _bottom = value;
        }

        /// <summary>
        /// top &gt;= 0, bottom &gt;= 0
        /// </summary>
        public VerticalSpacings(float top, float bottom)
        {
            if (top < 0)
                throw new ArgumentOutOfRangeException("top", "[0.0, ...]");
            if (bottom < 0)
                throw new ArgumentOutOfRangeException("bottom", "[0.0, ...]");
            _top = top;
            _bottom = bottom;
        }

        /// <summary>
        /// value &gt;= 0
        /// </summary>
        public float All
        {
            set
            {
                // Write-only. One check guards both sides, so a negative value changes neither.
                if (value < 0)
                    throw new ArgumentOutOfRangeException(null, "[0.0, ...]");
                _top = value;
                _bottom = value;
            }
        }

        /// <summary>
        /// value &gt;= 0
        /// </summary>
        public float Top
        {
            get { return _top; }
            set
            {
                // Setters throw with a null parameter name, while the constructors name the
                // argument.
                if (value < 0)
                    throw new ArgumentOutOfRangeException(null, "[0.0, ...]");
                _top = value;
            }
        }

        /// <summary>
        /// value &gt;= 0
        /// </summary>
        public float Bottom
        {
            get { return _bottom; }
            set
            {
                if (value < 0)
                    throw new ArgumentOutOfRangeException(null, "[0.0, ...]");
                _bottom = value;
            }
        }

        public override string ToString()
        {
            // Example: top 2 and bottom 2 give a single value, while top 2 and bottom 4 give both
            // values separated by ", ".
            if (_top == 0 && _bottom == 0)
                return null;
            else if (_top == _bottom)
                return Converter.ToString(_top, 3);
            else
                return Converter.ToString(_top, 3) + ", " + Converter.ToString(_bottom, 3);
        }
        public static VerticalSpacings Parse(string s)
        {
            // Null or empty input throws. The null that ToString returns for zero spacings
            // therefore cannot be fed back here, and callers must treat it as the zero default.
            if (string.IsNullOrEmpty(s))
                throw new ArgumentException("s");
            string[] parts = Converter.Split(s);
            switch (parts.Length)
            {
                case 1:
                    return new VerticalSpacings(Converter.ToPoints(parts[0]));
                case 2:
                    // A negative parsed value throws from the constructor rather than being
                    // clamped.
                    return new VerticalSpacings(Converter.ToPoints(parts[0]), Converter.ToPoints(parts[1]));
                default:
                    // Any other part count, such as three, returns zero spacings instead of an
                    // error.
                    return new VerticalSpacings();
            }
        }
    }

    public class HorizontalSpacings
    {
        private float _left;
        private float _right;

        /// <summary>
        /// Both sides start at zero, matching the vertical counterpart.
        /// </summary>
        public HorizontalSpacings()
        {
        }

        /// <summary>
        /// value &gt;= 0
        /// </summary>
        public HorizontalSpacings(float value)
        {
            if (value < 0)
                throw new ArgumentOutOfRangeException("value", "[0.0, ...]");
            _left = value;
            _right = value;
        }

        /// <summary>
        /// left &gt;= 0, right &gt;= 0
        /// </summary>
        public HorizontalSpacings(float left, float right)
        {
            if (left < 0)
                throw new ArgumentOutOfRangeException("left", "[0.0, ...]");
            if (right < 0)
                throw new ArgumentOutOfRangeException("right", "[0.0, ...]");
            _left = left;
            _right = right;
        }

        public float All
        {
            set
            {
                // As in VerticalSpacings.All, a negative value throws before either side changes.
                if (value < 0)
                    throw new ArgumentOutOfRangeException(null, "[0.0, ...]");
                _left = value;
                _right = value;
            }
        }

        public float Left
        {
            get { return _left; }
            set 
            {
                if (value < 0)
                    throw new ArgumentOutOfRangeException(null, "[0.0, ...]");
                _left = value; 
            }
        }

        public float Right
        {
            get { return _right; }
            set 
            {
                if (value < 0)
                    throw new ArgumentOutOfRangeException(null, "[0.0, ...]");
                _right = value;
            }
        }

        public override string ToString()
        {
            // Uses the same three-way form as VerticalSpacings, so a left/right pair of 3 and 3
            // prints as one value.
            if (_left == 0 && _right == 0)
                return null;
            else if (_left == _right)
                return Converter.ToString(_left, 3);
            else
                return Converter.ToString(_left, 3) + ", " + Converter.ToString(_right, 3);
        }

        public static HorizontalSpacings Parse(string s)
        {
            // Like the vertical Parse, this throws on null or empty input, which includes the null
            // produced for zero spacings.
            if (string.IsNullOrEmpty(s))
                throw new ArgumentException("s");
            string[] parts = Converter.Split(s);
            switch (parts.Length)
            {
                case 1:
                    return new HorizontalSpacings(Converter.ToPoints(parts[0]));
                case 2:
                    return new HorizontalSpacings(Converter.ToPoints(parts[0]), Converter.ToPoints(parts[1]));
                default:
                    // Unsupported part counts fall back to zero spacings, so malformed input with
                    // extra parts is silently ignored.
                    return new HorizontalSpacings();
            }
        }
    }
}
