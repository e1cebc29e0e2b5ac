/*
 * Box block of a fixed size given by the caller, whose content is painted by a supplied drawing
 * rather than sized from a picture.
 */
using System;

namespace Obmevel.Report.Text.Blocks
{
	/// <summary>
	/// Box inside a line that the caller's drawing paints.
	/// </summary>
	internal class Plot : BoxBlock, IPlot
	{
		private IDrawing _drawing;
		private float _width;
		private float _height;

		/// <summary>
		/// Width and height are stored as given, without checks, and BoxBlock gives the plot no
		/// style of its own.
		/// </summary>
		public Plot(Text text, IDrawing drawing, float width, float height, Hyperlink hyperlink)
			: base(text, hyperlink)
		{
			_drawing = drawing;
			_width = width;
			_height = height;
		}

		public override BlockType Type
		{
			get { return BlockType.Plot; }
		}

		public IDrawing Drawing
		{
			get { return _drawing; }
			set { _drawing = value; }
		}

		public float Width
		{
			get { return _width; }
			set { _width = value; }
		}

		public float Height
		{
			get { return _height; }
			set { _height = value; }
		}

		public override void Process(IVisitor visitor)
		{
			// The visitor gets the plot, then its exit call.
			visitor.Process((IPlot)this);
			visitor.Exit((IPlot)this);
		}
	}
}
