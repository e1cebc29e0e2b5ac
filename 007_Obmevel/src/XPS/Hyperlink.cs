/*
 * Holds a clickable rectangle and its action, and grows the rectangle when another piece of the
 * same link lies on the same line.
 */
using System;

namespace Obmevel.XPS
{
	internal class Hyperlink
	{
		private Obmevel.Graphics.Rectangle _rectangle;
		private Action _action;

		public Hyperlink(Obmevel.Graphics.Rectangle rectangle, Action action)
		{
			_rectangle = rectangle;
			_action = action;
		}

		public Obmevel.Graphics.Rectangle Rectangle
		{
			get { return _rectangle; }
		}

		public Action Action
		{
			get { return _action; }
		}

		/// <summary>
		/// Merges only for the same action instance with identical Y and Height, when the
		/// horizontal spans overlap or touch within a thousandth. For example, an existing span of
		/// 10 to 15 and a new X of 15.0005 with width 3 give c=15000 &lt;= d=15001, so the two
		/// rectangles are unioned.
		/// </summary>
		public bool TryMerge(Obmevel.Graphics.Rectangle rectangle, Action action)
		{
			if (_action == action &&
				_rectangle.Y == rectangle.Y && _rectangle.Height == rectangle.Height)
			{
				int a = (int)((rectangle.X + rectangle.Width) * 1000f) + 1;
				int b = (int)((_rectangle.X * 1000f));
				int c = (int)((rectangle.X * 1000f));
				int d = (int)((_rectangle.X + _rectangle.Width) * 1000f) + 1;

				if (a >= b && c <= d)
				{
					_rectangle = _rectangle.Union(rectangle.X, rectangle.Y, rectangle.Width, rectangle.Height);

					return true;
				}
			}

			return false;
		}
	}
}
