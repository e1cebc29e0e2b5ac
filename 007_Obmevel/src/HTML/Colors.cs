/*
 * Maps a fixed set of 50 lowercase color names to Graphics.Color values. The static constructor
 * fills the table once, and afterwards it is only read, through GetColor, which answers null for
 * any name it does not know.
 */
using System.Collections.Generic;

namespace Obmevel.HTML
{
	public static class Colors
	{
		/// <summary>
		/// Created with only a capacity, so keys use the default string comparer and lookups are
		/// case-sensitive: 'Red' is not found. A capacity of 100 leaves room beyond the 50 entries.
		/// </summary>
		private static Dictionary<string, Graphics.Color> _colors;

		static Colors()
		{
			// Add throws on a repeated name. Here that would fail the static constructor, and
			// every later use of Colors would then throw TypeInitializationException.
			_colors = new Dictionary<string, Graphics.Color>(100);
			_colors.Add("aqua", new Graphics.Color(0xff00ffff));
			_colors.Add("azure", new Graphics.Color(0xfff0ffff));
			_colors.Add("beige", new Graphics.Color(0xfff5f5dc));
			_colors.Add("bisque", new Graphics.Color(0xffffe4c4));
			_colors.Add("black", new Graphics.Color(0xff000000));
			_colors.Add("blue", new Graphics.Color(0xff0000ff));
			_colors.Add("brown", new Graphics.Color(0xffa52a2a));
			_colors.Add("coral", new Graphics.Color(0xffff7f50));
			_colors.Add("cornsilk", new Graphics.Color(0xfffff8dc));
			_colors.Add("crimson", new Graphics.Color(0xffdc143c));
			_colors.Add("cyan", new Graphics.Color(0xff00ffff));
			_colors.Add("firebrick", new Graphics.Color(0xffb22222));
			_colors.Add("fuchsia", new Graphics.Color(0xffff00ff));
			_colors.Add("gainsboro", new Graphics.Color(0xffdcdcdc));
			_colors.Add("gold", new Graphics.Color(0xffffd700));
			_colors.Add("goldenrod", new Graphics.Color(0xffdaa520));
			_colors.Add("gray", new Graphics.Color(0xff808080));
			_colors.Add("green", new Graphics.Color(0xff008000));
			_colors.Add("honeydew", new Graphics.Color(0xfff0fff0));
			_colors.Add("indigo", new Graphics.Color(0xff4b0082));
			_colors.Add("ivory", new Graphics.Color(0xfffffff0));
			_colors.Add("khaki", new Graphics.Color(0xfff0e68c));
			_colors.Add("lavender", new Graphics.Color(0xffe6e6fa));
			_colors.Add("lime", new Graphics.Color(0xff00ff00));
			_colors.Add("linen", new Graphics.Color(0xfffaf0e6));
			_colors.Add("magenta", new Graphics.Color(0xffff00ff));
			_colors.Add("maroon", new Graphics.Color(0xff800000));
			_colors.Add("moccasin", new Graphics.Color(0xffffe4b5));
			_colors.Add("navy", new Graphics.Color(0xff000080));
			_colors.Add("olive", new Graphics.Color(0xff808000));
			_colors.Add("orange", new Graphics.Color(0xffffa500));
			_colors.Add("orchid", new Graphics.Color(0xffda70d6));
			_colors.Add("peru", new Graphics.Color(0xffcd853f));
			_colors.Add("pink", new Graphics.Color(0xffffc0cb));
			_colors.Add("plum", new Graphics.Color(0xffdda0dd));
			_colors.Add("purple", new Graphics.Color(0xff800080));
			_colors.Add("red", new Graphics.Color(0xffff0000));
			_colors.Add("salmon", new Graphics.Color(0xfffa8072));
			_colors.Add("sienna", new Graphics.Color(0xffa0522d));
			_colors.Add("silver", new Graphics.Color(0xffc0c0c0));
			_colors.Add("snow", new Graphics.Color(0xfffffafa));
			_colors.Add("tan", new Graphics.Color(0xffd2b48c));
			_colors.Add("teal", new Graphics.Color(0xff008080));
			_colors.Add("thistle", new Graphics.Color(0xffd8bfd8));
			_colors.Add("tomato", new Graphics.Color(0xffff6347));
			_colors.Add("turquoise", new Graphics.Color(0xff40e0d0));
			_colors.Add("violet", new Graphics.Color(0xffee82ee));
			_colors.Add("wheat", new Graphics.Color(0xfff5deb3));
			_colors.Add("white", new Graphics.Color(0xffffffff));
			_colors.Add("yellow", new Graphics.Color(0xffffff00));
		}

		/// <summary>
		/// The null check comes first because ContainsKey throws on a null key. Unknown names also
		/// give null, so callers must lowercase and trim first: both ' blue' and 'Blue' return
		/// null.
		/// </summary>
		public static Graphics.Color GetColor(string name)
		{
			if (name == null) return null;
			else
			{
				if (_colors.ContainsKey(name)) return _colors[name];
				else return null;
			}
		}
	}
}
