namespace Obmevel.Report
{
	// public
	/// <summary>
	///	Обработчик события «рисование контейнера»
	/// </summary>
	public delegate IBlock ContainerEventHandler(string name);
}
