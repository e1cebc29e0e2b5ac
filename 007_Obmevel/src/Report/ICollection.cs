/*
 * A block that is also an element and holds child blocks with horizontal and vertical alignment;
 * each Add method returns one child kind. Inside Obmevel.Report this name takes precedence over
 * the imported System.Collections.ICollection.
 */
using System;
using System.Collections;

using Obmevel.Report.Text;
using Obmevel.Report.Shape;

namespace Obmevel.Report
{
	// public
	public interface ICollection : IBlock, IElement
	{
		IBlockCollection Content { get; }

		HorizontalAlignment HorizontalAlignment { set; get; }
		VerticalAlignment VerticalAlignment { set; get; }

		ICanvas AddCanvas();
		IText AddText();
		IImage AddImage();
		IGroup AddGroup();
		Band.IBand AddBand();
		Flow.IFlow AddFlow();
		Table.ITable AddTable();
		Grid.IGrid AddGrid();
		List.IList AddList();
		Tree.ITree AddTree();
		IShape AddShape();
		IRule AddRule();
		IStretcher AddStretcher();
		IPageBreak AddPageBreak();
		TOC.ITOC AddTOC();
		Index.IIndex AddIndex();
	}
}
