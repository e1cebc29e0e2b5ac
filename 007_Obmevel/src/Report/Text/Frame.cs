/*
 * A site with a width, a height and left or right alignment; the shorter constructors chain to the
 * full one, defaulting to zero size and Left alignment.
 */
using System.Drawing.Printing;
using System.Xml.Serialization;

namespace Obmevel.Report.Text
{
	// public
	public class Frame : Site, IFrame
	{
		private float _width;
		private float _height;
		private FrameAlignment _alignment;
		
		public Frame() : this(0.0f, 0.0f, FrameAlignment.Left)
		{
		}

		public Frame(float width, float height)
			: this(width, height, FrameAlignment.Left)
		{
		}

		/// <summary>
		/// Stores the values as given, with no checks on the sizes.
		/// </summary>
		public Frame(float width, float height, Obmevel.Report.FrameAlignment alignment)
		{
			_width = width;
			_height = height;
			_alignment = alignment;
		}

		public float Width
		{
			set { _width = value; }
			get { return _width; }
		}

		public float Height
		{
			set { _height = value; }
			get { return _height; }
		}

		public FrameAlignment Alignment
		{
			set { _alignment = value; }
			get { return _alignment; }
		}
	}
}
