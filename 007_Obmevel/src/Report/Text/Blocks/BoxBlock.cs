namespace Obmevel.Report.Text.Blocks
{
	/// <summary>
	/// Block that stands in a line as a box (image, metafile, plot): spacings around it and its
	/// alignment to the line's baseline.
	/// </summary>
	internal abstract class BoxBlock : Block
	{
		private Spacings _spacings;
		private BaselineAlignment _alignment;

		public BoxBlock(Text text, Hyperlink hyperlink)
			: base(text, null, hyperlink)
		{
			_spacings = Element.DefaultSpacings;
			_alignment = BaselineAlignment.Baseline;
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
	}
}
