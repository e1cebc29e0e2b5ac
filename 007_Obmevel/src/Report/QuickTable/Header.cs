using System;
using Obmevel.Report;

namespace Obmevel.Report.QuickTable
{
	/// <summary>
	/// Table header.
	/// </summary>
	internal class Header : Row, IHeader
	{
		/// <summary>
		/// When false, the header is shown only while the table has not yet added any body
		/// fragment.
		/// </summary>
		private bool _repeat;
		
		/// <summary>
		/// Creates a new instance of Header.
		/// </summary>
		public Header(Report report, QuickTable table):base(report, table)
		{
		}
		
		/// <summary>
		/// Gets an element type.
		/// </summary>
		public override ElementType Type
		{
			get
			{
				return ElementType.QuickTableHeader;
			}
		}
		
		/// <summary>
		/// Gets or sets a value indicating whether a header is repeated automatically.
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
