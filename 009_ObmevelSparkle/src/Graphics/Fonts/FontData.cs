/*
 * Lazily turns a family name and style into cached TrueType bytes, read from a temporary 12-point
 * GDI+ font that is disposed right after.
 */
using System.IO;
using System.Drawing;
using Obmevel.Sparkle.TTF;

namespace Obmevel.Sparkle.Graphics.Fonts
{
	class FontData
	{
		public FontData(string name, FontStyle style)
		{
			_name = name;
			_style = style;
		}
		public MemoryStream Stream
		{
			get
			{
				if (_stream == null)
				{
					System.Drawing.Font font = new System.Drawing.Font(_name, 12, _style);
					_stream = TTF.FontData.GetData(font);
					font.Dispose();
				}
				return _stream;
			}
		}
		private string _name;
		private FontStyle _style;
		private MemoryStream _stream;
	}
}
