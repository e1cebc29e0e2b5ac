/*
 * Holds a top and bottom spacing pair as mutable floats, built the same ways as the column
 * spacings: per side, one value for both, or copied from an IRowSpacings.
 */
namespace Obmevel.Report.Grid
{
	public class RowSpacings: IRowSpacings
	{
		private float _top;
        private float _bottom;
        public RowSpacings() { Reset(); }
		public RowSpacings(float value) { _top=value;_bottom=value; }
		public RowSpacings(float top, float bottom){ _top=top;_bottom=bottom; }
		/// <summary>
		/// Reads the source's current values once, so later changes to the source do not affect
		/// this instance; a null source gives 0 for both sides.
		/// </summary>
		public RowSpacings(IRowSpacings value)
		{
			if (value!=null) 
			{ 
				_top=value.Top;
				_bottom=value.Bottom;
			}
			else 
			{ 
				Reset(); 
			}
		}

		public void Reset()
		{
            _top = 0f; 
            _bottom = 0f;
		}

		public float Top { get { return _top; } set {_top=value; } }
		public float Bottom { get { return _bottom; } set { _bottom=value; } }
	}
}
