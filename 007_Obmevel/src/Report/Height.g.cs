using System;
using System.Globalization;

namespace Obmevel.Report
{
	/// <summary>
	/// Default height of element.
	/// </summary>
	public class Height
	{
		/**
		 * @public
		 */

		/// <summary>
		/// Get height type.
		/// </summary>
		internal virtual HeightType Type { get { return HeightType.Default; } }

		/// <summary>
		/// Convert string to Height object.
		/// </summary>
		/// <param name="s">String to convert</param>
		/// <returns>Height object</returns>
		public static Height Parse(string s)
		{
			if (String.IsNullOrEmpty(s))
				throw new ArgumentException("s");

			// Relative Height
			if (s.EndsWith("%")) {
				s = s.Substring(0, s.Length - 1).Trim();
				return new RelativeHeight(
					Convert.ToSingle(s, Obmevel.Utils.Converter.NumberFormatInfo));
			}

			// Direct Height
			return new DirectHeight(
				Obmevel.Utils.Converter.ToPoints(s));
		}
	}
}
