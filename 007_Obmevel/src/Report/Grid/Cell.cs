namespace Obmevel.Report.Grid
{
    /// <summary>
    /// Grid cell: a slot cell's content and measuring, spanning ColSpan columns and RowSpan rows.
    /// Its width is the spanned columns' width, which the row sets before measuring.
    /// </summary>
	internal class Cell : Slot.Cell, ICell
	{
		private int _colSpan;
		private int _rowSpan;

		public Cell(Report report, IElement parent)
			: base(report, parent)
		{
			_colSpan = 1;
			_rowSpan = 1;
		}

		public override ElementType Type
		{
			get { return ElementType.GridCell; }
		}

		public IRow Row
		{
			get { return (IRow)_parent; }
		}

		public int ColSpan
		{
			get { return _colSpan; }
			set { _colSpan = value; }
		}

		public int RowSpan
		{
			get { return _rowSpan; }
			set { _rowSpan = value; }
		}

        public override void Process(IVisitor visitor)
        {
            visitor.Process((ICell)this);
            foreach (Element element in Content)
            {
                element.Process(visitor);
            }
            visitor.Exit((ICell)this);
        }
	}
}
