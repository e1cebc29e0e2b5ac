/*
 * Borders with rounded corners: alongside the side borders from the Borders base, it keeps a
 * Corners object and marks its kind as Round.
 */
using System.Drawing;
using System.Drawing.Printing;
using System.Drawing.Drawing2D;
using System.Xml.Serialization;

namespace Obmevel.Report
{
	// public
	public class RoundBorders : Borders, IRoundBorders
	{
		private ICorners _corners;
		
		// public
		public RoundBorders() {}

		/// <summary>
		/// These convenience constructors build one Border and one Corner from the same width,
		/// color and pattern, defaulting to a solid pattern and radius 0.
		/// </summary>
		public RoundBorders(float width, Color color)
			: this(new Border(width, color, DashStyle.Solid), new Corner(width, color, DashStyle.Solid, 0.0f))
		{
		}

		public RoundBorders(float width, Color color, float radius)
			: this(new Border(width, color, DashStyle.Solid), new Corner(width, color, DashStyle.Solid, radius))
		{
		}

		public RoundBorders(float width, Color color, DashStyle pattern)
			: this(new Border(width, color, pattern), new Corner(width, color, pattern, 0.0f))
		{
		}

		public RoundBorders(float width, Color color, DashStyle pattern, float radius)
			: this(new Border(width, color, pattern), new Corner(width, color, pattern, radius))
		{
		}

		/// <summary>
		/// The border goes to the Borders base, and the corner is wrapped in a new Corners object.
		/// </summary>
		public RoundBorders(IBorder border, ICorner corner) : base(border)
		{
			_type = BordersType.Round;
			_corners = new Corners(corner);
		}

		public RoundBorders(IRoundBorders value) : base((IBorders)value)
		{
			if (value != null)
			{
				_type = BordersType.Round;
				_corners = new Corners(value.Corners);
			}
		}
		
		// Методы
		// public
		public override void Reset()
		{
			// Replaces the corners with a fresh Corners rather than resetting the old one, so a
			// Corners object obtained earlier is left unchanged.
			base.Reset();

			_type = BordersType.Round;
			_corners = new Corners();
		}

		// Свойства
		// public
		public ICorners Corners
		{
			set { _corners = value; }
			get { return _corners; }
		}
	}
}
