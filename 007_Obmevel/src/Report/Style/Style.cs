/*
 * Style holds one named set of drawing settings: a font, a local font, a font variant, a brush, a
 * pen and spacings. Each setting is a plain get/set property with no checks. The constructor with
 * parameters sets the font, brush and pen, and the parameterless one passes nulls for all three.
 */
using System.Drawing;
using Obmevel.Drawing;

namespace Obmevel.Report.Style
{
	/// <summary>
	/// Implements <c>IStyle</c>.
	/// </summary>
	public class Style : IStyle
	{
		private string            _name;
		private System.Drawing.Font      _font;
		private Obmevel.Drawing.LocalFont _localFont;
		private FontVariant       _fontVariant;
		private System.Drawing.Brush     _brush;
		private System.Drawing.Pen       _pen;
		private ISpacings         _spacings;

		/// <summary>
		/// Parameterless class constructor.
		/// </summary>
		public Style() : this( null, null, null )
		{
		}

		/// <summary>
		/// Constructor with parameters.
		/// </summary>
		public Style( System.Drawing.Font font, System.Drawing.Brush brush, System.Drawing.Pen pen )
		{
			_name        = null;
			_font        = font;
			_localFont   = null;
			// Every new style starts with the Normal variant.
			_fontVariant = FontVariant.Normal;
			_brush       = brush;
			_pen         = pen;
			// Each style gets its own Spacings object, so Spacings is not null on a new style,
			// unlike the name, the local font and any null font, brush or pen.
			_spacings    = new Spacings();
		}

		/// <summary>
		/// Name is null until it is set. StyleManager.UpdateStyles indexes only named styles, so an
		/// unnamed one can't be found by GetStyle.
		/// </summary>
		public string Name
		{ get { return _name; }
			set { _name = value; }
		}

		public Font Font
		{ get { return _font; }
			set { _font = value; }
		}

		public LocalFont LocalFont
		{ get { return _localFont; }
			set { _localFont = value; }
		}

		public FontVariant FontVariant
		{ get { return _fontVariant; }
			set { _fontVariant = value; }
		}

		public Brush Brush
		{ get { return _brush; }
			set { _brush = value; }
		}

		public Pen Pen
		{ get { return _pen; }
			set { _pen = value; }
		}

		public ISpacings Spacings
		{ get { return _spacings; }
			set { _spacings = value; }
		}
	}
}
