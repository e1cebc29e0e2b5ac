using System;

namespace Obmevel.Report
{
	/// <summary>
	/// Paint layer drawn over an area's content, before its borders.
	/// </summary>
	public class Foreground
	{
		private IDrawing _drawing;

		public Foreground() { }

		public Foreground(IDrawing drawing)
		{
			_drawing = drawing;
		}

		public IDrawing Drawing { get { return _drawing; } set { _drawing = value; } }
	}
}
