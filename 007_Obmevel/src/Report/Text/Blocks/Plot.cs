using System;

namespace Obmevel.Report.Text.Blocks
{
	/// <summary>
	/// Box inside a line that the caller's drawing paints.
	/// </summary>
	internal class Plot : Block, IPlot
	{
		private IDrawing _drawing;
		private float _width;
		private float _height;
		private Spacings _spacings;
		private BaselineAlignment _alignment;

		public Plot(Text text, IDrawing drawing, float width, float height, Hyperlink hyperlink)
			: base(text, null, hyperlink)
		{
			_drawing = drawing;
			_width = width;
			_height = height;
			_spacings = Element.DefaultSpacings;
			_alignment = BaselineAlignment.Baseline;
		}

		public override BlockType Type
		{
			get { return BlockType.Plot; }
		}

		public IDrawing Drawing
		{
			get { return _drawing; }
			set { _drawing = value; }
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

		public Spacings Spacings
		{
			get
			{
				if (_spacings == Element.DefaultSpacings)
					_spacings = new Spacings();
				return _spacings;
			}
			set
			{
				if (value != null)
					_spacings = value;
				else
					_spacings = Element.DefaultSpacings;
			}
		}

		public BaselineAlignment Alignment
		{
			get { return _alignment; }
			set { _alignment = value; }
		}

		public Spacings GetSpacings()
		{
			return _spacings;
		}

		public override void Process(IVisitor visitor)
		{
			visitor.Process((IPlot)this);
			visitor.Exit((IPlot)this);
		}
	}
}
