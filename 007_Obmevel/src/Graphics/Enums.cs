namespace Obmevel.Graphics
{
	/// <summary>
	/// Describes the style of line that is drawn by a Pen
	/// </summary>
	public enum DashStyle
	{
		/// <summary>
		/// A solid line
		/// </summary>
		Solid,
		/// <summary>
		/// A dashed line 
		/// </summary>
		Dash,
		/// <summary>
		/// A dash-dot line
		/// </summary>
		DashDot,
		/// <summary>
		/// A dash-dot-dot line
		/// </summary>
		DashDotDot,
		/// <summary>
		/// A dotted line
		/// </summary>
		Dot,
		/// <summary>
		/// A custom line
		/// </summary>
		Custom
	}

	/// <summary>
	/// Pixel format for raw images
	/// </summary>
	public enum PixelFormat : byte
	{
		/// <summary>
		/// A pixel format using 8 bits per ARGB sample
		/// </summary>
		ARGB,
		/// <summary>
		/// A pixel format using 8 bits per RGB sample
		/// </summary>
		RGB,
		/// <summary>
		/// 8-bit gray pixel format
		/// </summary>
		Gray,
		/// <summary>
		/// 1-bit gray pixel format
		/// </summary>
		BW
	}

	/// <summary>
	/// Line cap
	/// </summary>
	public enum LineCap
	{
		/// <summary>
		/// Does not extend the line
		/// </summary>
		Flat,
		/// <summary>
		/// Extends the line with a half circle having the line width as the diameter
		/// </summary>
		Round,
		/// <summary>
		/// Extends the line with a half square having width of one-half the line width and length of the line width.
		/// </summary>
		Square
	}

	/// <summary>
	/// Specifies how lines are joined
	/// </summary>
	public enum LineJoin
	{
		/// <summary>
		/// Add a sharp corner between the lines
		/// </summary>
		Miter,
		/// <summary>
		/// Add a round corner between two lines
		/// </summary>
		Round,
		/// <summary>
		/// Connect two ends by a straight line
		/// </summary>
		Bevel
	}

	/// <summary>
	/// Specifies the order of a performed transformation
	/// </summary>
	public enum MatrixOrder
	{
		/// <summary>
		/// The new transformation matrix is on left
		/// </summary>
		Append,
		/// <summary>
		/// The new transformation matrix is on the right
		/// </summary>
		Prepend
	}

	/// <summary>
	/// Lists paint mode
	/// </summary>
	public enum PaintMode : byte
	{
		/// <summary>
		/// Fills the interior of the shape
		/// </summary>
		Fill,
		/// <summary>
		/// Strokes the shape's outline
		/// </summary>
		Stroke,
		/// <summary>
		/// Fills and strokes the shape
		/// </summary>
		FillStroke,
		/// <summary>
		/// Uses the path as the current clipping region
		/// </summary>
		Clip
	}
}
