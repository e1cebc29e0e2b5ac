/*
 * Marks a column break inside a flow; it carries no content or settings, and visitors see it only
 * through Process and Exit.
 */
using System;
using Obmevel.Report.Projection;
using Size=Obmevel.Graphics.Size;

namespace Obmevel.Report.Flow
{
	internal class ColumnBreak:Element,IColumnBreak
	{
		public ColumnBreak(Report report,IElement parent)
			:base(report,parent) {}

		public override ElementType Type
		{
			get{return ElementType.FlowColumnBreak;}
		}

		public override void Process(IVisitor visitor)
		{
			visitor.Process(this);
			visitor.Exit(this);
		}
	}
}
