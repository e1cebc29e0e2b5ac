namespace Obmevel.Report.Grid
{
	/// <summary>
	/// Grid footer: rows under the body, measured like the header's.
	/// </summary>
	internal class Footer : Header, IFooter
	{
		public Footer(Report report, IElement parent)
			: base(report, parent)
		{
		}

		public override ElementType Type
		{
			get { return ElementType.GridFooter; }
		}

        public override void Process(IVisitor visitor)
        {
            visitor.Process((IFooter)this);
            foreach (Row row in Rows)
            {
                row.Process(visitor);
            }
            visitor.Exit((IFooter)this);
        }
	}
}
