using System;

namespace Obmevel.Report
{
	/// <summary>
	/// Fixed width of element.
	/// </summary>
	public class DirectWidth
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
		/// Initialize a new instance of the DirectWidth class.
		/// </summary>
		/// <param name="value">Width value</param>
		public DirectWidth(float value)
		{
			if (value < 0.0f)
				throw new ArgumentOutOfRangeException("value", "[0.0, ...]");
			_value = value;
		}

		/*!
		 * @see Obmevel.Report.Width#Type
		 */
		internal override WidthType Type { get { return WidthType.Direct; } }

		/// <summary>
		/// Get/set width value.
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
