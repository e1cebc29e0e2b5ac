using System;
using Obmevel.Report;

namespace Obmevel.Report.QuickTable
{
	/// <summary>
	/// Divider.
	/// </summary>
	internal class Divider : Row, IDivider
	{
		/// <summary>
		/// When true, the divider goes before the footer inside a page fragment; when false, it
		/// goes after the footer. It is added only to fragments that end with a content break.
		/// </summary>
		private bool _inner;
		
		/// <summary>
		/// Creates a new instance of Divider.
		/// </summary>
		public Divider(Report report, QuickTable table):base(report, table)
		{
		}
		
		/// <summary>
		/// Gets an element type.
		/// </summary>
		public override ElementType Type
		{
			get
			{
				return ElementType.QuickTableDivider;
			}
		}

		/// <summary>
		/// Gets or sets a value indicating whether the divider is drawn on the last temporary area.
		/// </summary>
		public bool Inner
		{
			get
			{
				return _inner;
			}
			set
			{
				_inner = value;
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
