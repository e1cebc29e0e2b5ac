/*
 * A mutable rectangle used as an area's inner content box; Area.ResetScene rewrites its fields in
 * place, and subclasses draw relative to its Left and Top.
 */
namespace Obmevel.Report.Projection
{
	internal class Scene
	{
		private float _left;
		private float _top;
		private float _width;
		private float _height;

		public Scene()
		{
		}

		public Scene(float left, float top, float width, float height)
		{
			_left = left;
			_top = top;
			_width = width;
			_height = height;
		}

		public float Left
		{
			get { return _left; }
			set { _left = value; }
		}

		public float Top
		{
			get { return _top; }
			set { _top = value; }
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
	}
}
