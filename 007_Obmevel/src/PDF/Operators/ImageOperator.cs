namespace Obmevel.PDF.Operators
{
	/// <summary>
	/// Paints an image XObject into a box given by its top-left corner and size, in the page's
	/// downward y space: the unit image square is scaled and flipped onto the box.
	/// </summary>
	internal class ImageOperator: Operator
	{
		private float _x;
		private float _y;
		private float _width;
		private float _height;

		public ImageOperator(Document document): base(document)
		{
		}

		public void SetPosition(float x, float y)
		{
			_x = x;
			_y = y;
		}

		public void SetSize(float width, float height)
		{
			_width = width;
			_height = height;
		}

		public void OutImage(Image image)
		{
			if(_active)
			{
				_writer.Write(_width);
				_writer.Write(" 0 0 ");
				_writer.Write(-_height);
				_writer.Write(" ");
				_writer.Write(_x);
				_writer.Write(" ");
				_writer.Write(_y + _height);
				_writer.Write(" cm");
				_writer.Write((byte)10);
				_writer.Write("/");
				_writer.Write(image.ResourceName());
				_writer.Write(" Do");
				_writer.Write((byte)10);
				_empty = false;
			}
		}
	}
}
