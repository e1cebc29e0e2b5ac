using System;

namespace Obmevel.Report
{
	/// <summary>
	/// Height of element relative to size of parant element.
	/// </summary>
	public class RelativeHeight
		:
			Height
	{
		/**
		 * @private
		 */
		private float	_value;

		/**
		 * @public
		 */

		/// <summary>
		/// Initialize a new instance of the RelativeHeight class.
		/// </summary>
		/// <param name="value">Height value</param>
		public RelativeHeight(float value)
		{
			if (value < 0.0f || value > 100.0f)
				throw new ArgumentOutOfRangeException("value", "[0.0, 100.0]");
			_value = value;
		}

		/*!
		 * @see Obmevel.Report.Height#Type
		 */
		internal override HeightType Type { get { return HeightType.Relative; } }

		/// <summary>
		/// Get/set height value.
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
