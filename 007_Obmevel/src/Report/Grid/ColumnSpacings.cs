/*
 * Holds a left and right spacing pair as mutable floats, set per side, set both to one value, or
 * copied from another IColumnSpacings; Reset sets both sides back to 0.
 */
namespace Obmevel.Report.Grid
{
    public class ColumnSpacings: IColumnSpacings
    {
        private float _left;
        private float _right;
        public ColumnSpacings() { Reset(); }
        public ColumnSpacings(float value) { _left=value;_right=value; }
        public ColumnSpacings(float left, float right){ _left=left;_right=right; }
        /// <summary>
        /// A null source falls back to Reset, so the new instance starts with both sides at 0
        /// instead of throwing.
        /// </summary>
        public ColumnSpacings(IColumnSpacings value)
        {
            if (value!=null)
            {
                _left=value.Left;
                _right=value.Right;
            }
            else
            {
                Reset();
            }
        }

        public void Reset()
        {
            _left  = 0f;
            _right  = 0f;
        }

        public float Left { get { return _left; } set {_left=value; } }
        public float Right { get { return _right; } set { _right=value; } }
    }
}
