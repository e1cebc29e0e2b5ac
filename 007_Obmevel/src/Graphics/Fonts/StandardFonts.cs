using System.Drawing;

namespace Obmevel.Graphics.Fonts
{
	/// <summary>
	/// Represents Calibri font
	/// </summary>
	public class Calibri : NamedFont
	{
		/// <summary>
		/// Shared by all instances; the font data is pulled from the installed system font on first
		/// use, then reused.
		/// </summary>
		private static FontData _fontData = new FontData("Calibri", FontStyle.Regular);

		/// <summary>
		/// Initializes a new instance of the Calibri class
		/// </summary>
		/// <param name="size">Font size</param>
		public Calibri(float size) : base(_fontData.Stream, size, "Calibri")
		{
		}
	}

	/// <summary>
	/// Represents Calibri bold font
	/// </summary>
	public class CalibriBold : NamedFont
	{
		private static FontData _fontData = new FontData("Calibri", FontStyle.Bold);

		/// <summary>
		/// Initializes a new instance of the CalibriBold class
		/// </summary>
		/// <param name="size">Font size</param>
		public CalibriBold(float size) : base(_fontData.Stream, size, "CalibriBold")
		{
		}
	}

	/// <summary>
	/// Represents Calibri bold italic font
	/// </summary>
	public class CalibriBoldItalic : NamedFont
	{
		/// <summary>
		/// Style flags are combined for bold italic; every style variant keeps its own cached
		/// stream.
		/// </summary>
		private static FontData _fontData = new FontData("Calibri", FontStyle.Bold | FontStyle.Italic);

		/// <summary>
		/// Initializes a new instance of the CalibriBoldItalic class
		/// </summary>
		/// <param name="size">Font size</param>
		public CalibriBoldItalic(float size) : base(_fontData.Stream, size, "CalibriBoldItalic")
		{
		}
	}

	/// <summary>
	/// Represents Calibri italic font
	/// </summary>
	public class CalibriItalic : NamedFont
	{
		private static FontData _fontData = new FontData("Calibri", FontStyle.Italic);

		/// <summary>
		/// Initializes a new instance of the CalibriItalic class
		/// </summary>
		/// <param name="size">Font size</param>
		public CalibriItalic(float size) : base(_fontData.Stream, size, "CalibriItalic")
		{
		}
	}

	/// <summary>
	/// Represents Segoe UI font
	/// </summary>
	public class SegoeUI : NamedFont
	{
		private static FontData _fontData = new FontData("Segoe UI", FontStyle.Regular);

		/// <summary>
		/// Initializes a new instance of the SegoeUI class
		/// </summary>
		/// <param name="size">Font size</param>
		public SegoeUI(float size) : base(_fontData.Stream, size, "SegoeUI")
		{
		}
	}

	/// <summary>
	/// Represents Segoe UI bold font
	/// </summary>
	public class SegoeUIBold : NamedFont
	{
		private static FontData _fontData = new FontData("Segoe UI", FontStyle.Bold);

		/// <summary>
		/// Initializes a new instance of the SegoeUIBold class
		/// </summary>
		/// <param name="size">Font size</param>
		public SegoeUIBold(float size) : base(_fontData.Stream, size, "SegoeUIBold")
		{
		}
	}

	/// <summary>
	/// Represents Segoe UI bold italic font
	/// </summary>
	public class SegoeUIBoldItalic : NamedFont
	{
		private static FontData _fontData = new FontData("Segoe UI", FontStyle.Bold | FontStyle.Italic);

		/// <summary>
		/// Initializes a new instance of the SegoeUIBoldItalic class
		/// </summary>
		/// <param name="size">Font size</param>
		public SegoeUIBoldItalic(float size) : base(_fontData.Stream, size, "SegoeUIBoldItalic")
		{
		}
	}

	/// <summary>
	/// Represents Segoe UI italic font
	/// </summary>
	public class SegoeUIItalic : NamedFont
	{
		private static FontData _fontData = new FontData("Segoe UI", FontStyle.Italic);

		/// <summary>
		/// Initializes a new instance of the SegoeUIItalic class
		/// </summary>
		/// <param name="size">Font size</param>
		public SegoeUIItalic(float size) : base(_fontData.Stream, size, "SegoeUIItalic")
		{
		}
	}

	/// <summary>
	/// Represents Georgia font
	/// </summary>
	public class Georgia : NamedFont
	{
		private static FontData _fontData = new FontData("Georgia", FontStyle.Regular);

		/// <summary>
		/// Initializes a new instance of the Georgia class
		/// </summary>
		/// <param name="size">Font size</param>
		public Georgia(float size) : base(_fontData.Stream, size, "Georgia")
		{
		}
	}

	/// <summary>
	/// Represents Georgia bold font
	/// </summary>
	public class GeorgiaBold : NamedFont
	{
		private static FontData _fontData = new FontData("Georgia", FontStyle.Bold);

		/// <summary>
		/// Initializes a new instance of the GeorgiaBold class
		/// </summary>
		/// <param name="size">Font size</param>
		public GeorgiaBold(float size) : base(_fontData.Stream, size, "GeorgiaBold")
		{
		}
	}

	/// <summary>
	/// Represents Georgia bold italic font
	/// </summary>
	public class GeorgiaBoldItalic : NamedFont
	{
		private static FontData _fontData = new FontData("Georgia", FontStyle.Bold | FontStyle.Italic);

		/// <summary>
		/// Initializes a new instance of the GeorgiaBoldItalic class
		/// </summary>
		/// <param name="size">Font size</param>
		public GeorgiaBoldItalic(float size) : base(_fontData.Stream, size, "GeorgiaBoldItalic")
		{
		}
	}

	/// <summary>
	/// Represents Georgia italic font
	/// </summary>
	public class GeorgiaItalic : NamedFont
	{
		private static FontData _fontData = new FontData("Georgia", FontStyle.Italic);

		/// <summary>
		/// Initializes a new instance of the GeorgiaItalic class
		/// </summary>
		/// <param name="size">Font size</param>
		public GeorgiaItalic(float size) : base(_fontData.Stream, size, "GeorgiaItalic")
		{
		}
	}

	/// <summary>
	/// Represents Arial font
	/// </summary>
	public class Arial : NamedFont
	{
		/// <summary>
		/// Marked readonly here, unlike the other classes; this does not change how the stream is
		/// cached.
		/// </summary>
		private static readonly FontData _fontData = new FontData("Arial", FontStyle.Regular);

		/// <summary>
		/// Initializes a new instance of the Arial class
		/// </summary>
		/// <param name="size">Font size</param>
		public Arial(float size) : base(_fontData.Stream, size, "Arial")
		{
		}
	}

	/// <summary>
	/// Represents Arial bold font
	/// </summary>
	public class ArialBold : NamedFont
	{
		private static FontData _fontData = new FontData("Arial", FontStyle.Bold);

		/// <summary>
		/// Initializes a new instance of the ArialBold class
		/// </summary>
		/// <param name="size">Font size</param>
		public ArialBold(float size) : base(_fontData.Stream, size, "ArialBold")
		{
		}
	}

	/// <summary>
	/// Represents Arial bold italic font
	/// </summary>
	public class ArialBoldItalic : NamedFont
	{
		private static FontData _fontData = new FontData("Arial", FontStyle.Bold | FontStyle.Italic);

		/// <summary>
		/// Initializes a new instance of the ArialBoldItalic class
		/// </summary>
		/// <param name="size">Font size</param>
		public ArialBoldItalic(float size) : base(_fontData.Stream, size, "ArialBoldItalic")
		{
		}
	}

	/// <summary>
	/// Represents Arial italic font
	/// </summary>
	public class ArialItalic : NamedFont
	{
		private static FontData _fontData = new FontData("Arial", FontStyle.Italic);

		/// <summary>
		/// Initializes a new instance of the ArialItalic class
		/// </summary>
		/// <param name="size">Font size</param>
		public ArialItalic(float size) : base(_fontData.Stream, size, "ArialItalic")
		{
		}
	}

	/// <summary>
	/// Represents Courier New font
	/// </summary>
	public class CourierNew : NamedFont
	{
		private static FontData _fontData = new FontData("Courier New", FontStyle.Regular);

		/// <summary>
		/// Initializes a new instance of the CourierNew class
		/// </summary>
		/// <param name="size">Font size</param>
		public CourierNew(float size) : base(_fontData.Stream, size, "CourierNew")
		{
		}
	}

	/// <summary>
	/// Represents Courier New bold font
	/// </summary>
	public class CourierNewBold : NamedFont
	{
		private static FontData _fontData = new FontData("Courier New", FontStyle.Bold);

		/// <summary>
		/// Initializes a new instance of the CourierNewBold class
		/// </summary>
		/// <param name="size">Font size</param>
		public CourierNewBold(float size) : base(_fontData.Stream, size, "CourierNewBold")
		{
		}
	}

	/// <summary>
	/// Represents Courier New bold italic font
	/// </summary>
	public class CourierNewBoldItalic : NamedFont
	{
		private static FontData _fontData = new FontData("Courier New", FontStyle.Bold | FontStyle.Italic);

		/// <summary>
		/// Initializes a new instance of the CourierNewBoldItalic class
		/// </summary>
		/// <param name="size">Font size</param>
		public CourierNewBoldItalic(float size) : base(_fontData.Stream, size, "CourierNewBoldItalic")
		{
		}
	}

	/// <summary>
	/// Represents Courier New italic font
	/// </summary>
	public class CourierNewItalic : NamedFont
	{
		private static FontData _fontData = new FontData("Courier New", FontStyle.Italic);

		/// <summary>
		/// Initializes a new instance of the CourierNewItalic class
		/// </summary>
		/// <param name="size">Font size</param>
		public CourierNewItalic(float size) : base(_fontData.Stream, size, "CourierNewItalic")
		{
		}
	}
}
