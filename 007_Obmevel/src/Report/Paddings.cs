/*
 * Stores left, right, top and bottom paddings that are kept non-negative by every constructor and
 * setter, and converts them to and from a shorthand text form of one, two or four values. Setters
 * can change one edge, a pair of edges (Horizontal, Vertical) or all four at once (All). ToString
 * emits the shortest form that still describes all four edges and returns null when every edge is
 * zero. Parse maps one, two or four parts onto the matching constructor, so both directions use
 * the same orders: one value for all edges, then horizontal-then-vertical, then left, right, top,
 * bottom.
 */
using System;

namespace Obmevel.Report
{
    public class Paddings
    {
        #region Properties

        private float _left;
        private float _right;
        private float _top;
        private float _bottom;

        /// <summary>
        /// All four edges start at zero, which ToString renders as null.
        /// </summary>
        public Paddings()
        {
        }

        public Paddings(float value)
        {
            if (value < 0)
            {
                throw new ArgumentOutOfRangeException("value", "[0.0, ...]");
            }

            _left = value;
            _right = value;
            _top = value;
            _bottom = value;
        }

        /// <summary>
        /// h fills left and right, v fills top and bottom, matching the two-value text form.
        /// </summary>
        public Paddings(float h, float v)
        {
            if (h < 0)
            {
                throw new ArgumentOutOfRangeException("h", "[0.0, ...]");
            }

            if (v < 0)
            {
                throw new ArgumentOutOfRangeException("v", "[0.0, ...]");
            }

            _left = h;
            _right = h;

            _top = v;
            _bottom = v;
        }

        /// <summary>
        /// Arguments are checked in order, so the first negative one is the one named in the
        /// exception and no field is changed.
        /// </summary>
        public Paddings(float left, float right, float top, float bottom)
        {
            if (left < 0)
            {
                throw new ArgumentOutOfRangeException("left", "[0.0, ...]");
            }

            if (right < 0)
            {
                throw new ArgumentOutOfRangeException("right", "[0.0, ...]");
            }

            if (top < 0)
            {
                throw new ArgumentOutOfRangeException("top", "[0.0, ...]");
            }

            if (bottom < 0)
            {
                throw new ArgumentOutOfRangeException("bottom", "[0.0, ...]");
            }

            _left = left;
            _right = right;
            _top = top;
            _bottom = bottom;
        }

        /// <summary>
        /// All, Horizontal and Vertical have no getters; read the individual edges through Left,
        /// Right, Top and Bottom.
        /// </summary>
        public float All
        {
            set
            {
                if (value < 0)
                {
                    throw new ArgumentOutOfRangeException(null, "[0.0, ...]");
                }

                _left = value;
                _right = value;
                _top = value;
                _bottom = value;
            }
        }

        public float Horizontal
        {
            set
            {
                if (value < 0)
                {
                    throw new ArgumentOutOfRangeException(null, "[0.0, ...]");
                }

                _left = value;
                _right = value;
            }
        }

        public float Vertical
        {
            set
            {
                if (value < 0)
                {
                    throw new ArgumentOutOfRangeException(null, "[0.0, ...]");
                }

                _top = value;
                _bottom = value;
            }
        }

        public float Left
        {
            get
            {
                return _left;
            }

            set
            {
                if (value < 0)
                {
                    throw new ArgumentOutOfRangeException(null, "[0.0, ...]");
                }

                _left = value;
            }
        }

        public float Right
        {
            get
            {
                return _right;
            }

            set
            {
                if (value < 0)
                {
                    throw new ArgumentOutOfRangeException(null, "[0.0, ...]");
                }

                _right = value;
            }
        }

        public float Top
        {
            get
            {
                return _top;
            }

            set
            {
                if (value < 0)
                {
                    throw new ArgumentOutOfRangeException(null, "[0.0, ...]");
                }

                _top = value;
            }
        }

        public float Bottom
        {
            get
            {
                return _bottom;
            }

            set
            {
                if (value < 0)
                {
                    throw new ArgumentOutOfRangeException(null, "[0.0, ...]");
                }

                _bottom = value;
            }
        }
        #endregion

        #region ToString() & FromString()

        public override string ToString()
        {
            // All-zero paddings give null rather than a "0" string, so callers must handle a null
            // result.
            if (_left == 0 && _right == 0 && _top == 0 && _bottom == 0)
            {
                return null;
            }

            string prop;

            // Two values suffice when the edges pair up: left = right = 2 and top = bottom = 5
            // give "2, 5", and if also left equals top, for example every edge 3, only "3" is
            // written.
            if (_left == _right && _top == _bottom)
            {
                if (_left == _top)
                {
                    prop = Obmevel.Utils.Converter.ToString(_left, 3);
                }
                else
                {
                    prop = Obmevel.Utils.Converter.ToString(_left, 3) + ", " + Obmevel.Utils.Converter.ToString(_top, 3);
                }
            }
            else
            {
                // Any unmatched pair falls back to all four values in left, right, top, bottom
                // order, the order Parse expects for four parts.
                prop = Obmevel.Utils.Converter.ToString(_left, 3) + ", " +
                       Obmevel.Utils.Converter.ToString(_right, 3) + ", " +
                       Obmevel.Utils.Converter.ToString(_top, 3) + ", " +
                       Obmevel.Utils.Converter.ToString(_bottom, 3);
            }

            return prop;
        }

        public static Paddings Parse(string s)
        {
            if (string.IsNullOrEmpty(s))
            {
                throw new ArgumentException("s");
            }

            // The separator is whatever Converter.Split uses by default, unlike Corner.Parse,
            // which passes ';' explicitly.
            string[] values = Obmevel.Utils.Converter.Split(s);

            // Each part is converted with ToPoints, and the chosen constructor then rejects
            // negative results.
            switch (values.Length)
            {
                case 1: return new Paddings(Obmevel.Utils.Converter.ToPoints(values[0]));
                case 2: return new Paddings(Obmevel.Utils.Converter.ToPoints(values[0]), Obmevel.Utils.Converter.ToPoints(values[1]));
                case 4: return new Paddings(Obmevel.Utils.Converter.ToPoints(values[0]), Obmevel.Utils.Converter.ToPoints(values[1]), Obmevel.Utils.Converter.ToPoints(values[2]), Obmevel.Utils.Converter.ToPoints(values[3]));
            }

            // Three parts, or five or more, do not throw; they silently give all-zero paddings.
            return new Paddings();
        }
        #endregion
    }
}
