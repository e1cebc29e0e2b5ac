/*
 * Maps lowercase colour names to Color values through a dictionary that the static constructor
 * fills once, and answers lookups by name with null for anything it does not hold.
 * StartTag.GetAttribute lowercases an attribute value before calling GetColor and falls back to
 * Color.Parse on null, so the table only needs lowercase keys.
 */
using System.Collections.Generic;

using Obmevel.Graphics;

namespace Obmevel.Readers.HTML {
	internal static class Colors {

		/// <summary>
		/// Filled only in the static constructor and never changed afterwards; keys are compared
		/// with the default ordinal comparer, so "Red" does not match "red".
		/// </summary>
		private static Dictionary<string, Color> _colors;

		static Colors() {
			// Capacity 100 leaves room above the 50 entries added below. Dictionary.Add throws on
			// a repeated key, and inside a static constructor that surfaces as a
			// TypeInitializationException on first use of the class, so each new name must be
			// unique.
			_colors = new Dictionary<string, Color>(100);
			_colors.Add("aqua", new Color(255, 0, 255, 255));
			_colors.Add("azure", new Color(255, 240, 255, 255));
			_colors.Add("beige", new Color(255, 245, 245, 220));
			_colors.Add("bisque", new Color(255, 255, 228, 196));
			_colors.Add("black", new Color(255, 0, 0, 0));
			_colors.Add("blue", new Color(255, 0, 0, 255));
			_colors.Add("brown", new Color(255, 165, 42, 42));
			_colors.Add("coral", new Color(255, 255, 127, 80));
			_colors.Add("cornsilk", new Color(255, 255, 248, 220));
			_colors.Add("crimson", new Color(255, 220, 20, 60));
			_colors.Add("cyan", new Color(255, 0, 255, 255));
			_colors.Add("firebrick", new Color(255, 178, 34, 34));
			_colors.Add("fuchsia", new Color(255, 255, 0, 255));
			_colors.Add("gainsboro", new Color(255, 220, 220, 220));
			_colors.Add("gold", new Color(255, 255, 215, 0));
			_colors.Add("goldenrod", new Color(255, 218, 165, 32));
			_colors.Add("gray", new Color(255, 128, 128, 128));
			_colors.Add("green", new Color(255, 0, 128, 0));
			_colors.Add("honeydew", new Color(255, 240, 255, 240));
			_colors.Add("indigo", new Color(255, 75, 0, 130));
			_colors.Add("ivory", new Color(255, 255, 255, 240));
			_colors.Add("khaki", new Color(255, 240, 230, 140));
			_colors.Add("lavender", new Color(255, 230, 230, 250));
			_colors.Add("lime", new Color(255, 0, 255, 0));
			_colors.Add("linen", new Color(255, 250, 240, 230));
			_colors.Add("magenta", new Color(255, 255, 0, 255));
			_colors.Add("maroon", new Color(255, 128, 0, 0));
			_colors.Add("moccasin", new Color(255, 255, 228, 181));
			_colors.Add("navy", new Color(255, 0, 0, 128));
			_colors.Add("olive", new Color(255, 128, 128, 0));
			_colors.Add("orange", new Color(255, 255, 165, 0));
			_colors.Add("orchid", new Color(255, 218, 112, 214));
			_colors.Add("peru", new Color(255, 205, 133, 63));
			_colors.Add("pink", new Color(255, 255, 192, 203));
			_colors.Add("plum", new Color(255, 221, 160, 221));
			_colors.Add("purple", new Color(255, 128, 0, 128));
			_colors.Add("red", new Color(255, 255, 0, 0));
			_colors.Add("salmon", new Color(255, 250, 128, 114));
			_colors.Add("sienna", new Color(255, 160, 82, 45));
			_colors.Add("silver", new Color(255, 192, 192, 192));
			_colors.Add("snow", new Color(255, 255, 250, 250));
			_colors.Add("tan", new Color(255, 210, 180, 140));
			_colors.Add("teal", new Color(255, 0, 128, 128));
			_colors.Add("thistle", new Color(255, 216, 191, 216));
			_colors.Add("tomato", new Color(255, 255, 99, 71));
			_colors.Add("turquoise", new Color(255, 64, 224, 208));
			_colors.Add("violet", new Color(255, 238, 130, 238));
			_colors.Add("wheat", new Color(255, 245, 222, 179));
			_colors.Add("white", new Color(255, 255, 255, 255));
			_colors.Add("yellow", new Color(255, 255, 255, 0));
		}

		/// <summary>
		/// Returns null for a null or empty name and for any name not in the table, letting callers
		/// try another parser; the name is not lowercased here.
		/// </summary>
		public static Color GetColor(string name) {
			if (string.IsNullOrEmpty(name)) {
				return null;
			}
			if (_colors.ContainsKey(name)) {
				return _colors[name];
			}
			return null;
		}

	}

}
