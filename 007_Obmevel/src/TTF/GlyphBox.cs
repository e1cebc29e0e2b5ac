/*
 * A mutable glyph bounding box of four signed 16-bit coordinates, set by the constructor and
 * changeable through the setters. Nothing checks that the minimum values stay below the maximum
 * ones.
 */
namespace Obmevel.TTF
{
	internal class GlyphBox
	{
		private short _minX;
		private short _minY;
		private short _maxX;
		private short _maxY;

		public GlyphBox(short minX, short minY, short maxX, short maxY)
		{
			_minX = minX;
			_minY = minY;
			_maxX = maxX;
			_maxY = maxY;
		}

		public short MinX
		{
			get { return _minX; }
			set { _minX = value; }
		}

		public short MinY
		{
			get { return _minY; }
			set { _minY = value; }
		}

		public short MaxX
		{
			get { return _maxX; }
			set { _maxX = value; }
		}

		public short MaxY
		{
			get { return _maxY; }
			set { _maxY = value; }
		}
	}
}
