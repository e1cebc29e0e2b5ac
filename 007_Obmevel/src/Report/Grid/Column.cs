namespace Obmevel.Report.Grid
{
	/// <summary>
	/// Grid column: a flow column's width, spacings and measured ActiveWidth, which the grid
	/// sets before laying out the rows.
	/// </summary>
	internal class Column : Flow.Column, IColumn
	{
		public Column(Report report, IElement parent)
			: base(report, parent)
		{
		}

		public override ElementType Type
		{
			get { return ElementType.GridColumn; }
		}

		public IGrid Grid
		{
			get { return (IGrid)_parent; }
		}

		public override void Process(IVisitor visitor)
		{
			visitor.Process((IColumn)this);
			visitor.Exit((IColumn)this);
		}
	}
}
