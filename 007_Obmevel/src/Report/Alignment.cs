/*
 * Stores a mutable pair of horizontal and vertical alignments, defaulting to Left and Top, and
 * formats it as short text that leaves out whichever part is at its default.
 */
namespace Obmevel.Report
{
    /// <summary>
    /// Element alignment
    /// </summary>
    public class Alignment
    {
        /// <summary>
        /// Both fields are set by the constructor and then read and written directly by the
        /// properties, with no validation of the values.
        /// </summary>
        private HorizontalAlignment _h;
        private VerticalAlignment _v;

        /// <summary>
        /// Default constructor
        /// </summary>
        public Alignment()
            : this(HorizontalAlignment.Left, VerticalAlignment.Top)
        {}

        /// <summary>
        /// Public constructor
        /// </summary>
        /// <param name="h">Horizontal alignment</param>
        /// <param name="v">Vercitcal alignment</param>
        public Alignment(HorizontalAlignment h, VerticalAlignment v)
        {
            this._h = h;
            this._v = v;
        }

        /// <summary>
        /// Horizontal alignment
        /// </summary>
        public HorizontalAlignment Horizontal
        {
            get
            {
                return this._h;
            }
            set
            {
                this._h = value;
            }
        }

        /// <summary>
        /// Vertical alignment
        /// </summary>
        public VerticalAlignment Vertical
        {
            get
            {
                return this._v;
            }
            set
            {
                this._v = value;
            }
        }

        /// <summary>
        /// String representation
        /// </summary>
        public override string ToString()
        {
            // The default Left and Top pair yields null rather than an empty string, so callers
            // receive null for an alignment that was never changed.
            if (this._h == HorizontalAlignment.Left && this._v == VerticalAlignment.Top)
                return null;

            string result;
            // Only the parts that are not at their default are named. A Top vertical gives just
            // the horizontal name, and a Left horizontal gives just the vertical name. Otherwise
            // both names appear, horizontal first, joined by a comma and a space.
            if (this._v == VerticalAlignment.Top)
                result = this._h.ToString();
            else if (this._h == HorizontalAlignment.Left)
                result = this._v.ToString();
            else
                result = this._h.ToString() + ", " + this._v.ToString();

            return result;
        }
    }
}
