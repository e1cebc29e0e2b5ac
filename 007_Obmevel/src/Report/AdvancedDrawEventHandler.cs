namespace Obmevel.Report
{
	// public
	/// <summary>
	///	Обработчик события «расширенное рисование»
	/// </summary>
	public delegate void AdvancedDrawEventHandler(Obmevel.Report.Projection.IArea area, Obmevel.Drawing.IGraphics graphics);
}
