/*
 * Holds an optional brush and an optional drawing for an element's background; constructors or
 * read-write properties may set either, both or neither.
 */
using System;
using Obmevel.Graphics;

namespace Obmevel.Report
{
	public class Background
	{
		private Brush _brush;
		private IDrawing _drawing;

		public Background() { }

		public Background(Color color) 
		{
			// Only this constructor rejects null; the others store what they are given, null
			// included.
			if (color == null) throw new ArgumentNullException("color");
			_brush = new SolidColorBrush(color);
		}

		public Background(Brush brush)
		{
			_brush = brush;
		}

		public Background(IDrawing drawing)
		{
			_drawing = drawing;
		}

		public Background(Brush brush, IDrawing drawing)
		{
			_brush = brush;
			_drawing = drawing;
		}

		public Brush Brush { get { return _brush; } set { _brush = value; } }

		public IDrawing Drawing { get { return _drawing; } set { _drawing = value; } }
	}
}
