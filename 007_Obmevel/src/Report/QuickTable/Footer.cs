using System;
using Obmevel.Report;

namespace Obmevel.Report.QuickTable
{
	/// <summary>
	/// Table footer.
	/// </summary>
	internal class Footer : Row, IFooter
	{
		/// <summary>
		/// When false, the footer is added only to the fragment where the table ends, or to flush
		/// output. When true, every fragment gets it.
		/// </summary>
		private bool _repeat;
		
		/// <summary>
		/// Creates a new instance of Footer.
		/// </summary>
		public Footer(Report report, QuickTable table):base(report, table)
		{
		}
		
		/// <summary>
		/// Gets an element type.
		/// </summary>
		public override ElementType Type
		{
			get
			{
				return ElementType.QuickTableFooter;
			}
		}
		
		/// <summary>
		/// Gets or sets a value indicating whether a footer is repeated automatically.
		/// </summary>
		public bool Repeat
		{
			get
			{
				return _repeat;
			}
			set
			{
				_repeat = value;
			}
		}
		
		/// <summary>
		/// Processes an element by visitor.
		/// </summary>
		/// <param name="visitor"><see cref="Visitor"/> instance.</param>
		public override void Process(Visitor visitor)
		{
			// The row itself is visited before its cells, and Exit comes last.
			visitor.Process(this);
			
			foreach(Cell cell in _cells)
			{
				cell.Process(visitor);
			}
			
			visitor.Exit(this);
		}
	}
}
