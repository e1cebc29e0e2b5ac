namespace Obmevel.Report
{
	// public
	/// <summary>
	///	Обработчик события «окончание проекции»
	/// </summary>
	public delegate void ProjectionEventHandler(Obmevel.Report.Projection.IProjection projection);
}
