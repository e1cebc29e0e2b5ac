using System;

using Obmevel.Graphics;

namespace Obmevel.Report
{
	/// <summary>
	/// Corners of Frame.
	/// </summary>
	public class Corners
	{
		/**
		 * @private
		 */
		private static Corner	_defaultCorner;
		private Corner			_topLeft;
		private Corner			_topRight;
		private Corner			_bottomLeft;
		private Corner			_bottomRight;

		/**
		 * @public
		 */

		/// <summary>
		/// Static constructor.
		/// </summary>
		static Corners()
		{
			_defaultCorner = new Corner();
		}

		/// <summary>
		/// Default corner values.
		/// </summary>
		public static Corner DefaultCorner { get { return _defaultCorner; } }

		/// <summary>
		/// Initialize a new instance of the Corners class.
		/// </summary>
		public Corners()
		{
			_topLeft		= _defaultCorner;
			_topRight	= _defaultCorner;
			_bottomLeft	= _defaultCorner;
			_bottomRight= _defaultCorner;
		}

		/// <summary>
		/// Initialize a new instance of the Corners class.
		/// </summary>
		/// <param name="pen">Border pen</param>
		/// <param name="radius">Corner radius</param>
		public Corners(Pen pen, float radius)
		{
			_topLeft		= new Corner(pen, radius);
			_topRight	= new Corner(pen, radius);
			_bottomLeft	= new Corner(pen, radius);
			_bottomRight= new Corner(pen, radius);
		}

		/// <summary>
		/// Set all corners.
		/// </summary>
		public Corner All
		{
			set
			{
				if (value != null) {
					_topLeft		= value;
					_topRight	= value;
					_bottomLeft	= value;
					_bottomRight= value;
				}
				else {
					_topLeft		= _defaultCorner;
					_topRight	= _defaultCorner;
					_bottomLeft	= _defaultCorner;
					_bottomRight= _defaultCorner;
				}
			}
		}

		/// <summary>
		/// Get/set top-left corner.
		/// </summary>
		public Corner TopLeft
		{
			get { return
				_topLeft == _defaultCorner ? _topLeft = new Corner() : _topLeft; }
			set { _topLeft = value != null ? value : _defaultCorner; }
		}

		/// <summary>
		/// Get/set top-right corner.
		/// </summary>
		public Corner TopRight
		{
			get { return
				_topRight == _defaultCorner ? _topRight = new Corner() : _topRight; }
			set { _topRight = value != null ? value : _defaultCorner; }
		}

		/// <summary>
		/// Get/set bottom-left corner.
		/// </summary>
		public Corner BottomLeft
		{
			get { return
				_bottomLeft == _defaultCorner ? _bottomLeft = new Corner() : _bottomLeft; }
			set { _bottomLeft = value != null ? value : _defaultCorner; }
		}

		/// <summary>
		/// Get/set bottom-right corner.
		/// </summary>
		public Corner BottomRight
		{
			get { return
				_bottomRight == _defaultCorner ? _bottomRight = new Corner() : _bottomRight; }
			set { _bottomRight = value != null ? value : _defaultCorner; }
		}

		/// <summary>
		/// Get top-left corner.
		/// </summary>
		/// <returns>Corner</returns>
		internal Corner GetTopLeft()
		{
			return _topLeft;
		}

		/// <summary>
		/// Get top-right corner.
		/// </summary>
		/// <returns>Corner</returns>
		internal Corner GetTopRight()
		{
			return _topRight;
		}

		/// <summary>
		/// Get bottom-left corner.
		/// </summary>
		/// <returns>Corner</returns>
		internal Corner GetBottomLeft()
		{
			return _bottomLeft;
		}

		/// <summary>
		/// Get bottom-right corner.
		/// </summary>
		/// <returns>Corner</returns>
		internal Corner GetBottomRight()
		{
			return _bottomRight;
		}

		/// <summary>
		/// Convert string to Corners object.
		/// </summary>
		/// <param name="s">String to convert</param>
		/// <returns>Corners object</returns>
		public static Corners Parse(string s)
		{
			if (String.IsNullOrEmpty(s))
				throw new ArgumentException("s");

			string[]	corners = Obmevel.Utils.Converter.Split(s, ';');

			Pen	pen = Pen.Parse(corners[0]);
			if (corners.Length == 1)
				return new Corners(pen, 0.0f);

			float		radius = Obmevel.Utils.Converter.ToPoints(corners[1]);

			return new Corners(pen, radius);
		}
	}
}
