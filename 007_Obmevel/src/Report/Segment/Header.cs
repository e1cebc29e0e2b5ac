/*
 * A segment header: a content group tied to its owning segment, with a Repeat flag. Process gives
 * a visitor the enter, children, exit sequence: the header itself, then each element of _content,
 * then Exit.
 */
using System;
using System.Collections.Generic;

namespace Obmevel.Report.Segment
{
	internal class Header : Group, IHeader
	{
		private Segment _segment;
		private bool _repeat;

		public Header(Report report, Segment segment)
			: base(report)
		{
			_segment = segment;
			// New headers repeat by default; set Repeat to false to change this.
			_repeat = true;
		}

		public override ElementType Type
		{
			get { return ElementType.SegmentHeader; }
		}

		public Segment Segment
		{
			get { return _segment; }
		}

		public bool Repeat
		{
			get { return _repeat; }
			set { _repeat = value; }
		}

		public override void Process(Visitor visitor)
		{
			visitor.Process(this);
			foreach (Element element in _content)
			{
				element.Process(visitor);
			}
			visitor.Exit(this);
		}
	}

	internal class HeaderCollection : List<Header>
	{
		public HeaderCollection()
			: base()
		{

		}
	}
}
