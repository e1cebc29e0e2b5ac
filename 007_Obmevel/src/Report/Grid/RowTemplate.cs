namespace Obmevel.Report.Grid
{
    /// <summary>
    /// Grid row laid out once for each item of the grid's binding.
    /// </summary>
	internal class RowTemplate : Row, IRowTemplate
	{
		public RowTemplate(Report report, IElement parent, Grid grid)
			: base(report, parent, grid)
		{
		}

		public override ElementType Type
		{
			get { return ElementType.GridRowTemplate; }
		}

        public override void Process(IVisitor visitor)
        {
            visitor.Process((IRowTemplate)this);
            foreach (Cell cell in _cells)
            {
                cell.Process(visitor);
            }
            visitor.Exit((IRowTemplate)this);
        }
	}
}
