using System;
using Obmevel.Utils;

namespace Obmevel.Report
{
	/// <summary>
	/// Определяет ширину элемента отчета
	/// </summary>
	public class Width
	{
		#region Properties

		/// <summary>
		/// The base class reports the default kind; the derived relative and direct widths are
		/// built by Parse.
		/// </summary>
		internal virtual WidthType Type { get { return WidthType.Default; } }

		#endregion

		#region Methods

		/// <summary>
		/// Анализирует текстовое описание и создает объект
		/// </summary>
		/// <param name="s">Текстовое описание ширины</param>
		/// <returns>Ширина</returns>
		public static Width Parse(string s)
		{
			if (string.IsNullOrEmpty(s)) throw new ArgumentException("s");

			// A trailing percent sign makes a relative width; the number before it is read as is,
			// with no conversion to points.
			if (s.EndsWith("%"))
			{
				s = s.Substring(0, s.Length - 1).Trim();
				return new RelativeWidth(Convert.ToSingle(s, Converter.NumberFormatInfo));
			}

			// Any other text goes through the points conversion, so unit suffixes are handled
			// there.
			return new DirectWidth(Converter.ToPoints(s));
		}

		#endregion
	}
}
