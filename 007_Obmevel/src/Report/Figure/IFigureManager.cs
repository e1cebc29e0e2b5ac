/*
 * Owns the figure list, with members to add figures, find one by name, and update them.
 */
using Obmevel.Report.Text;
using Obmevel.Report.Shape;

namespace Obmevel.Report.Figure
{
	// public
	/// <summary>
	/// Диспетчер фигур
	/// </summary>
	public interface IFigureManager
	{
		IFigureCollection Figures { get; }
		
		IFigure AddFigure();
		
		IFigure GetFigure(string name);
		void UpdateFigures();
	}
}
