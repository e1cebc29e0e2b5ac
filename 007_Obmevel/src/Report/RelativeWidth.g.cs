using System;

namespace Obmevel.Report
{
	/// <summary>
	/// Width of element relative to size of parant element.
	/// </summary>
	public class RelativeWidth
		:
			Width
	{
		/**
		 * @private
		 */
		private float	_value;

		/**
		 * @public
		 */

		/// <summary>
		/// Initialize a new instance of the RelativeWidth class.
		/// </summary>
		/// <param name="value">Width value</param>
		public RelativeWidth(float value)
		{
			if (value < 0.0f || value > 100.0f)
				throw new ArgumentOutOfRangeException("value", "[0.0, 100.0]");
			_value = value;
		}

		/*!
		 * @see Obmevel.Report.Width#Type
		 */
		internal override WidthType Type { get { return WidthType.Relative; } }

		/// <summary>
		/// Get/set width value.
		/// </summary>
		public float Value
		{
			get { return _value; }
			set
			{
				if (value < 0.0f || value > 100.0f)
					throw new ArgumentOutOfRangeException(null, "[0.0, 100.0]");
				_value = value;
			}
		}
	}
}
