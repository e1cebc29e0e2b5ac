using System;
using Obmevel.Graphics;
using Obmevel.Utils;
using Obmevel;

namespace Obmevel.Report
{
	/// <summary>
	/// Used to specify the border style of an element in a report.
	/// </summary>
	public class Borders
	{
		/// <summary>
		/// One default instance is shared by every Borders object; sides still pointing at it are
		/// told apart by reference comparison in the property getters.
		/// </summary>
		private static readonly Border _defaultBorder;
		private static readonly Corners _defaultCorners;
		
		static Borders()
		{
			_defaultBorder=new Border();
			_defaultCorners=new Corners();
		}

		/// <summary>
		/// Default border style of the element with default values.
		/// </summary>
		public static Border DefaultBorder
		{
			get { return _defaultBorder; }
		}
		/// <summary>
		/// Default border corners style of the element with default values.
		/// </summary>
		public static Corners DefaultCorners
		{
			get { return _defaultCorners; }
		}
		
		
		private Border _left;
		private Border _right;
		private Border _top;
		private Border _bottom;
		private Corners _corners;

		/// <summary>
		/// All sides and corners start on the shared defaults until read through a property or
		/// assigned.
		/// </summary>
		public Borders()
		{
			_left=_defaultBorder;
			_right=_defaultBorder;
			_top=_defaultBorder;
			_bottom=_defaultBorder;
			_corners=_defaultCorners;
		}

		public Borders(Pen pen)
		{
			_left = new Border(pen);
			_right = new Border(pen);
			_top = new Border(pen);
			_bottom = new Border(pen);
			_corners = _defaultCorners;
		}

		public Borders(Pen pen, float radius)
		{
			_left = new Border(pen);
			_right = new Border(pen);
			_top = new Border(pen);
			_bottom = new Border(pen);
			// Corners take the same pen as the sides, with the given radius.
			_corners = new Corners(pen, radius);
		}

		public Borders(Pen h, Pen v)
		{
			_left = _right = _top = _bottom = _defaultBorder;
			if (h != null)
			{
				_top = new Border(h);
				_bottom = new Border(h);
			}
			if (v != null)
			{
				_left = new Border(v);
				_right = new Border(v);
			}
			_corners = _defaultCorners;
		}

		public Borders(Pen left, Pen right, Pen top, Pen bottom)
		{
			_left = new Border(left);
			_right = new Border(right);
			_top = new Border(top);
			_bottom = new Border(bottom);
			_corners = _defaultCorners;
		}


		#region properties

		/// <summary>
		/// Style of all borders of the element.
		/// </summary>
		public Border All
		{
			// Null puts all four sides back on the shared default; otherwise all four sides share
			// the one given instance.
			set
			{
				if (value != null)
				{
					_left = value;
					_right = value;
					_top = value;
					_bottom = value;
				}
				else
				{
					_left = _defaultBorder;
					_right = _defaultBorder;
					_top = _defaultBorder;
					_bottom = _defaultBorder;
				}
			}
		}


		/// <summary>
		/// Style of Top and Bottom borders of the element.
		/// </summary>
		public Border Horizontal
		{
			// Null resets top and bottom to the shared default.
			set
			{
				if (value != null)
				{
					_top = value;
					_bottom = value;
				}
				else
				{
					_top = _defaultBorder;
					_bottom = _defaultBorder;
				}
			}
		}

		/// <summary>
		/// Style of Left and Right borders of the element.
		/// </summary>
		public Border Vertical
		{
			// Null resets left and right to the shared default.
			set
			{
				if (value != null)
				{
					_left = value;
					_right = value;
				}
				else
				{
					_left = _defaultBorder;
					_right = _defaultBorder;
				}
			}
		}

		/// <summary>
		/// Style of the Left border of the element.
		/// </summary>
		public Border Left { get { if ((object)_left == (object)_defaultBorder) _left = new Border(); return _left; } set { if (value != null) _left = value; else _left = _defaultBorder; } }

		/// <summary>
		/// Style of the Right border of the element.
		/// </summary>
		public Border Right { get { if ((object)_right == (object)_defaultBorder) _right = new Border(); return _right; } set { if (value != null) _right = value; else _right = _defaultBorder; } }

		/// <summary>
		/// Style of the Top border of the element.
		/// </summary>
		public Border Top { get { if ((object)_top == (object)_defaultBorder) _top = new Border(); return _top; } set { if (value != null) _top = value; else _top = _defaultBorder; } }

		/// <summary>
		/// Style of the Bottom border of the element.
		/// </summary>
		public Border Bottom { get { if ((object)_bottom == (object)_defaultBorder) _bottom = new Border(); return _bottom; } set { if (value != null) _bottom = value; else _bottom = _defaultBorder; } }

		/// <summary>
		/// Style of Corners of the element.
		/// </summary>
		public Corners Corners { get { if ((object)_corners == (object)_defaultCorners) _corners = new Corners(); return _corners; } set { if (value != null) _corners = value; else _corners = _defaultCorners; } }
		#endregion
		#region public methods

		/// <summary>
		/// Returns the stored reference as is, which may be the shared default; callers must not
		/// modify it.
		/// </summary>
		internal Border GetLeft() { return _left; }
		
		internal Border GetRight() { return _right; }

		internal Border GetTop() { return _top; }

		internal Border GetBottom() { return _bottom; }

		internal Corners GetCorners() { return _corners; }

		#endregion


		/// <summary>
		/// Text is a pen, optionally followed by ';' and a corner radius converted to points; parts
		/// after the second are ignored. Null or empty text throws.
		/// </summary>
		public static Borders Parse(string s)
		{
			if (String.IsNullOrEmpty(s))
				throw new ArgumentException("s");

			string[] ss = Converter.Split(s, ';');
			Pen p = Pen.Parse(ss[0]);

			// With no radius the corners stay on the shared default.
			if (ss.Length == 1)
			{
				return new Borders(p);
			}
			else
			{
				float r = Converter.ToPoints(ss[1]);
				return new Borders(p, r);
			}
		}

	}


}
