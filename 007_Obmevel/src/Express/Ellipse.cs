using System;
using Obmevel.Graphics;

namespace Obmevel.Express
{
	/// <summary>
	/// This class represents a concrete ellipse element.
	/// </summary>
	internal class Ellipse : Element, IEllipse
	{
		#region Fields

        private Pen _pen;
        private Brush _brush;
		private float _x;
		private float _y;
		private float _width;
		private float _height;
        private float _angle;   

		#endregion

		#region Construction

		/// <summary>
		/// Initializes a new instance of the Ellipse class.
		/// </summary>
		/// <param name="page">Reference to the page.</param>
		public Ellipse(Page page)
			: base(page)
		{
		}

		#endregion

		#region Properties

        /// <summary>
		/// Gets or sets the pen.
		/// </summary>
		public Pen Pen
		{
			get { return _pen; }
			set { _pen = value; }
		}


        /// <summary>
		/// Gets or sets the brush.
		/// </summary>
		public Brush Brush
		{
			get { return _brush; }
			set { _brush = value; }
		}


		/// <summary>
		/// Gets or sets the left coordinate.
		/// </summary>
		public float X
		{
			get { return _x; }
			set { _x = value; }
		}
		
		
		/// <summary>
		/// Gets or sets the top coordinate.
		/// </summary>
		public float Y
		{
			get { return _y; }
			set { _y = value; }
		}


		/// <summary>
		/// Gets or sets the width.
		/// </summary>
		public float Width
		{
			get { return _width; }
			set
			{
                // Negative widths are rejected, but zero is allowed; the exception carries no
                // parameter name, only the allowed range.
                if (value < 0.0f)
                {
                    throw new ArgumentOutOfRangeException(null, "[0.0, ...]");
                }
                _width = value;
			}
		}
		
		
		/// <summary>
		/// Gets or sets the height.
		/// </summary>
		public float Height
		{
			get
			{
				return _height;
			}
			set
			{
                // Same rule as Width: zero is allowed, negative values throw.
                if (value < 0.0f)
                {
                    throw new ArgumentOutOfRangeException(null, "[0.0, ...]");
                }
				_height = value;
			}
		}


		/// <summary>
		/// Gets or sets the rotation angle.
		/// </summary>
		public float Angle
		{
			get { return _angle; }
			set { _angle = value;	}
        }


		#endregion

		#region Methods

		/// <summary>
		/// Gets center point of the ellipse.
		/// </summary>
		/// <returns>Center point.</returns>
		public Point GetCenter()
		{
			// The center is the middle of the bounding box, e.g. X 0 and Width 100 give a center X
			// of 50.
			float x = _x + _width / 2.0f;
			float y = _y + _height / 2.0f;
			return new Point(x, y);
		}


		/// <summary>
		/// Draws the ellipse element.
		/// </summary>
		/// <param name="graphics">Interface to graphics.</param>
		public override void Draw(IGraphics graphics)
		{
			graphics.Pen = _pen;
			// Both pen and brush are set because FillStroke fills the ellipse and outlines it.
			graphics.Brush = _brush;
			// An unrotated ellipse is drawn directly, skipping the save and restore of graphics
			// state.
			if (_angle == 0.0f)
			{
             	graphics.DrawEllipse(_x, _y, _width, _height, PaintMode.FillStroke);
            }
            else
            {
                Point center = GetCenter();
                // State is saved first so the rotation about the center applies only to this
                // ellipse and is undone afterwards.
                graphics.SaveState();
                graphics.Rotate(center.X, center.Y, _angle);
             	graphics.DrawEllipse(_x, _y, _width, _height, PaintMode.FillStroke);
                graphics.RestoreState();
			}
		}


        /// <summary>
        /// Walks the report tree processing elements according to the visitor pattern.
        /// </summary>
        /// <param name="visitor">Reference to the visitor.</param>
        public override void Process(Visitor visitor)
        {
            // Exit follows Process at once because an ellipse has no children to walk.
            visitor.Process(this);
            visitor.Exit(this);
        }


		#endregion
	}
}
