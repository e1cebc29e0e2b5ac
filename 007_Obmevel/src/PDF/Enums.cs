namespace Obmevel.PDF
{
	/// <summary>
	///  Represents a color space
	/// </summary>
	internal enum ColorSpace
	{
		/// <summary>
		/// Color space with one component, a gray value
		/// </summary>
		Gray,
		/// <summary>
		/// Color space with three components, a red-green-blue value.
		/// </summary>
		RGB,
		/// <summary>
		/// Color space with four components, a cyan-magenta-yellow-key [black] value.
		/// </summary>
		CMYK
	}

	/// <summary>
	/// Describes how to display the document when opened.
	/// </summary>
	internal enum DisplayMode
	{
		/// <summary>
		/// Both outline and thumbnail panes are hidden
		/// </summary>
		Default,
		/// <summary>
		/// Document outline is visible
		/// </summary>
		Bookmarks,
		/// <summary>
		/// Thumbnails are visible
		/// </summary>
		Thumbnails,
		/// <summary>
		/// Document is shown in full-screen mode, with no menu bar, 
		/// window controls, or any other window visible
		/// </summary>
		FullScreen
	}

	/// <summary>
	/// Describes how the data will be formatted
	/// </summary>
	internal enum StreamFormat
	{
		/// <summary>
		/// Data will be formatted by default Base85 ASCII encoding
		/// </summary>
		Default,
		/// <summary>
		/// Data will be formatted by Hexademical (Base16) ASCII encoding
		/// </summary>
		Hex,
		/// <summary>
		/// Data will be formatted by Binary Escape (BinEscape, Base256) ASCII encoding
		/// </summary>
		Escape
	}
}
