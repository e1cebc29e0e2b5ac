using System;

namespace Obmevel.Report
{
	/// <summary>
	/// Fixed height of element.
	/// </summary>
	public class DirectHeight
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
		/// Initialize a new instance of the DirectHeight class.
		/// </summary>
		/// <param name="value">Height value</param>
		public DirectHeight(float value)
		{
			if (value < 0.0f)
				throw new ArgumentOutOfRangeException("value", "[0.0, ...]");
			_value = value;
		}

		/*!
		 * @see Obmevel.Report.Height#Type
		 */
		internal override HeightType Type { get { return HeightType.Direct; } }

		/// <summary>
		/// Get/set height value.
		/// </summary>
		public float Value
		{
			get { return _value; }
			set
			{
				if (value < 0.0f)
					throw new ArgumentOutOfRangeException(null, "[0.0, ...]");
				_value = value;
			}
		}
	}
}
