namespace Obmevel.Report.Text.Blocks
{
	/// <summary>
	/// Empty box of a given size inside a line. A zero height takes the height of its font.
	/// </summary>
	internal class Spacer : Block, ISpacer
	{
		private float _width;
		private float _height;

		public Spacer(Text text, float width, float height, Style style, Hyperlink hyperlink)
			: base(text, style, hyperlink)
		{
			_width = width;
			_height = height;
		}

		public override BlockType Type
		{
			get { return BlockType.Spacer; }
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

		public override void Process(IVisitor visitor)
		{
			visitor.Process((ISpacer)this);
			visitor.Exit((ISpacer)this);
		}
	}
}
