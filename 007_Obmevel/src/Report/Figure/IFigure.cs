/*
 * A named figure with a width, a height and a content list of drawing elements; each Add method
 * returns one shape kind, from labels and lines to paths.
 */
using Obmevel.Report.Shape;

namespace Obmevel.Report.Figure
{
	// public
	/// <summary>
	/// Описание фигуры
	/// </summary>
	public interface IFigure
	{
		string Name { set; get; }
		float Width { set; get; }
		float Height { set; get; }
		
		IElementCollection Content { get; }

		ILabel AddLabel();
		ILine AddLine();
		IPolyline AddPolyline();
		IRectangle AddRectangle();
		IRoundRect AddRoundRect();
		IArc AddArc();
		IPie AddPie();
		IChord AddChord();
		IEllipse AddEllipse();
		IPath AddPath();
		
		void ScanStyles(System.Collections.Hashtable hash);
	}
}
