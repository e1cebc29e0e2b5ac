using Obmevel.Graphics;

namespace Obmevel.Report.Text
{
	/// <summary>
	/// Character style of report text. It is the Express model's style (font, variant, brush,
	/// highlight, strikeout and underline pens, spacings) under the report's name.
	/// </summary>
	public class Style : Obmevel.Express.Style
	{
		/// <summary>
		/// A copy of the default text style, Arial 12 in black.
		/// </summary>
		public Style()
			: this(Text.DefaultStyle.Font, Text.DefaultStyle.Brush)
		{
		}

		public Style(Font font, Brush brush)
			: base(font, brush)
		{
		}
	}
}
