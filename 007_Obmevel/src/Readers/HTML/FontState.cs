/*
 * Immutable snapshot of font name, size and colour, defaulting to Arial, size 12, black.
 */
using Obmevel.Graphics;

namespace Obmevel.Readers.HTML {
	class FontState {

		private string _name;
		private float _size;
		private Color _color;

		/// <summary>
		/// Qualified because plain Colors resolves to the HTML name table here, which lacks Black.
		/// </summary>
		public FontState() : this("Arial", 12, Obmevel.Graphics.Colors.Black) {
		}

		public FontState(string name, float size, Color color) {
			_name  = name;
			_size  = size;
			_color = color;
		}

		public string Name {
			get { return _name; }
		}

		public float Size {
			get { return _size; }
		}

		public Color Color {
			get { return _color; }
		}

	}

}
