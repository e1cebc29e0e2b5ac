using System;
using System.Drawing;
using System.IO;
using Obmevel.TTF;

namespace Obmevel.Graphics.Fonts
{
	/// <summary>
	/// Pulls a font's data from the system by family and style on first use and keeps the stream
	/// for later requests.
	/// </summary>
	internal class FontData
	{
		private string _name;
		private FontStyle _style;
		private MemoryStream _stream;

		public FontData(string name, FontStyle style)
		{
			_name = name;
			_style = style;
		}

		public MemoryStream Stream
		{
			get
			{
				// No locking around this, so concurrent first access can build the stream more
				// than once.
				if (_stream == null)
				{
					// The size 12 only matters for creating the system font; the size used for
					// drawing comes from the NamedFont.
					var font = new System.Drawing.Font(_name, 12, _style);
					_stream = Obmevel.TTF.FontData.GetData(font);
					// The system font is disposed once its data is copied; the stream is kept.
					font.Dispose();
				}
				return _stream;
			}
		}
	}

	/// <summary>
	/// Represents Garamond font
	/// </summary>
	public class Garamond : NamedFont
	{
		private static FontData _fontData = new FontData("Garamond", FontStyle.Regular);
		/// <summary>
		/// Initializes a new instance of the Garamond class
		/// </summary>
		/// <param name="size">Font size</param>
		public Garamond(float size) : base(_fontData.Stream, size, "Garamond")
		{
		}
	}

	/// <summary>
	/// Represents Garamond bold font
	/// </summary>
	public class GaramondBold : NamedFont
	{
		private static FontData _fontData = new FontData("Garamond", FontStyle.Bold);

		/// <summary>
		/// Initializes a new instance of the GaramondBold class
		/// </summary>
		/// <param name="size">Font size</param>
		public GaramondBold(float size) : base(_fontData.Stream, size, "GaramondBold")
		{
		}
	}

	/// <summary>
	/// Represents Garamond italic font
	/// </summary>
	public class GaramondItalic : NamedFont
	{
		private static FontData _fontData = new FontData("Garamond", FontStyle.Italic);

		/// <summary>
		/// Initializes a new instance of the GaramondItalic class
		/// </summary>
		/// <param name="size">Font size</param>
		public GaramondItalic(float size) : base(_fontData.Stream, size, "GaramondItalic")
		{
		}
	}

	/// <summary>
	/// Represents Impact font
	/// </summary>
	public class Impact : NamedFont
	{
		private static FontData _fontData = new FontData("Impact", FontStyle.Regular);
		/// <summary>
		/// Initializes a new instance of the Impact class
		/// </summary>
		/// <param name="size">Font size</param>
		public Impact(float size) : base(_fontData.Stream, size, "Impact")
		{
		}
	}

	/// <summary>
	/// Represents MonotypeCorsiva font
	/// </summary>
	public class MonotypeCorsiva : NamedFont
	{
		private static FontData _fontData = new FontData("Monotype Corsiva", FontStyle.Regular);
		/// <summary>
		/// Initializes a new instance of the MonotypeCorsiva class
		/// </summary>
		/// <param name="size">Font size</param>
		public MonotypeCorsiva(float size) : base(_fontData.Stream, size, "MonotypeCorsiva")
		{
		}
	}

    /// <summary>
    /// Represents a named font
    /// </summary>
    public class NamedFont : Font
    {
        /// <summary>
        /// Gets font name
        /// </summary>
        public string Name
        {
            get;
            // Sets font name
            private set;
        }

        /// <summary>
        /// Initializes a new instance of the NamedFont class
        /// </summary>
        /// <param name="stream">Stream that contains the font data</param>
        /// <param name="size">Font size</param>
        /// <param name="name">Font name</param>
        public NamedFont(Stream stream, float size, string name)
            : base(stream, size)
        {
            // An empty or null name is rejected only after the base constructor has already taken
            // the stream.
            if (String.IsNullOrEmpty(name))
            {
                throw new ArgumentException("name");
            }
            Name = name;
        }
    }

    /// <summary>
    /// Represents SansSerif font
    /// </summary>
    public class SansSerif : NamedFont
    {
        /// <summary>
        /// Maps to the MS Sans Serif system font under the name SansSerif.
        /// </summary>
        private static FontData _fontData = new FontData("MS Sans Serif", FontStyle.Regular);

        /// <summary>
        /// Initializes a new instance of the SansSerif class
        /// </summary>
        /// <param name="size">Font size</param>
        public SansSerif(float size) : base(_fontData.Stream, size, "SansSerif")
        {
        }
    }

	/// <summary>
	/// Represents Symbol font
	/// </summary>
	public class Symbol : NamedFont
	{
		private static FontData _fontData = new FontData("Symbol", FontStyle.Regular);

		/// <summary>
		/// Initializes a new instance of the Symbol class
		/// </summary>
		/// <param name="size">Font size</param>
		public Symbol(float size) : base(_fontData.Stream, size, "Symbol")
		{
		}
	}

    /// <summary>
    /// Represents Tahoma font
    /// </summary>
    public class Tahoma : NamedFont
    {
        private static FontData _fontData = new FontData("Tahoma", FontStyle.Regular);

        /// <summary>
        /// Initializes a new instance of the Tahoma class
        /// </summary>
        /// <param name="size">Font size</param>
        public Tahoma(float size) : base(_fontData.Stream, size, "Tahoma")
        {
        }
    }

    /// <summary>
    /// Represents Tahoma bold font
    /// </summary>
    public class TahomaBold : NamedFont
    {
        private static FontData _fontData = new FontData("Tahoma", FontStyle.Bold);

        /// <summary>
        /// Initializes a new instance of the TahomaBold class
        /// </summary>
        /// <param name="size">Font size</param>
        public TahomaBold(float size) : base(_fontData.Stream, size, "TahomaBold")
        {
        }
    }

    /// <summary>
    /// Represents TimesNewRoman font
    /// </summary>
    public class TimesNewRoman : NamedFont
    {
        private static FontData _fontData = new FontData("Times New Roman", FontStyle.Regular);

        /// <summary>
        /// Initializes a new instance of the TimesNewRoman class
        /// </summary>
        /// <param name="size">Font size</param>
        public TimesNewRoman(float size) : base(_fontData.Stream, size, "TimesNewRoman")
        {
        }
    }

    /// <summary>
    /// Represents TimesNewRoman bold font
    /// </summary>
    public class TimesNewRomanBold : NamedFont
    {
        private static FontData _fontData = new FontData("Times New Roman", FontStyle.Bold);

        /// <summary>
        /// Initializes a new instance of the TimesNewRomanBold class
        /// </summary>
        /// <param name="size">Font size</param>
        public TimesNewRomanBold(float size) : base(_fontData.Stream, size, "TimesNewRomanBold")
        {
        }
    }

    /// <summary>
    /// Represents TimesNewRoman bold italic font
    /// </summary>
    public class TimesNewRomanBoldItalic : NamedFont
    {
        private static FontData _fontData = new FontData("Times New Roman", FontStyle.Bold | FontStyle.Italic);

        /// <summary>
        /// Initializes a new instance of the TimesNewRomanBoldItalic class
        /// </summary>
        /// <param name="size">Font size</param>
        public TimesNewRomanBoldItalic(float size)
            : base(_fontData.Stream, size, "TimesNewRomanBoldItalic")
        {
        }
    }

    /// <summary>
    /// Represents TimesNewRoman italic font
    /// </summary>
    public class TimesNewRomanItalic : NamedFont
    {
        private static FontData _fontData = new FontData("Times New Roman", FontStyle.Italic);

        /// <summary>
        /// Initializes a new instance of the TimesNewRomanItalic class
        /// </summary>
        /// <param name="size">Font size</param>
        public TimesNewRomanItalic(float size) : base(_fontData.Stream, size, "TimesNewRomanItalic")
        {
        }
    }

    /// <summary>
    /// Represents Verdana font
    /// </summary>
    public class Verdana : NamedFont
    {
        private static FontData _fontData = new FontData("Verdana", FontStyle.Regular);
        /// <summary>
        /// Initializes a new instance of the Verdana class
        /// </summary>
        /// <param name="size">Font size</param>
        public Verdana(float size) : base(_fontData.Stream, size, "Verdana")
        {
        }
    }

    /// <summary>
    /// Represents Verdana bold font
    /// </summary>
    public class VerdanaBold : NamedFont
    {
        private static FontData _fontData = new FontData("Verdana", FontStyle.Bold);
        /// <summary>
        /// Initializes a new instance of the VerdanaBold class
        /// </summary>
        /// <param name="size">Font size</param>
        public VerdanaBold(float size) : base(_fontData.Stream, size, "VerdanaBold")
        {
        }
    }

    /// <summary>
    /// Represents Verdana bold italic font
    /// </summary>
    public class VerdanaBoldItalic : NamedFont
    {
        private static FontData _fontData = new FontData("Verdana", FontStyle.Bold | FontStyle.Italic);
        /// <summary>
        /// Initializes a new instance of the VerdanaBoldItalic class
        /// </summary>
        /// <param name="size">Font size</param>
        public VerdanaBoldItalic(float size) : base(_fontData.Stream, size, "VerdanaBoldItalic")
        {
        }
    }

    /// <summary>
    /// Represents Verdana italic font
    /// </summary>
    public class VerdanaItalic : NamedFont
    {
        private static FontData _fontData = new FontData("Verdana", FontStyle.Italic);

        /// <summary>
        /// Initializes a new instance of the VerdanaItalic class
        /// </summary>
        /// <param name="size">Font size</param>
        public VerdanaItalic(float size) : base(_fontData.Stream, size, "VerdanaItalic")
        {
        }
    }

    /// <summary>
    /// Represents Webdings font
    /// </summary>
    public class Webdings : NamedFont
    {
        private static FontData _fontData = new FontData("Webdings", FontStyle.Regular);

        /// <summary>
        /// Initializes a new instance of the Webdings class
        /// </summary>
        /// <param name="size">Font size</param>
        public Webdings(float size) : base(_fontData.Stream, size, "Webdings")
        {
        }
    }

    /// <summary>
    /// Represents Wingdings font
    /// </summary>
    public class Wingdings : NamedFont
    {
        private static FontData _fontData = new FontData("Wingdings", FontStyle.Regular);

        /// <summary>
        /// Initializes a new instance of the Wingdings class
        /// </summary>
        /// <param name="size">Font size</param>
        public Wingdings(float size) : base(_fontData.Stream, size, "Wingdings")
        {
        }
    }
}
