namespace Obmevel.Report
{
	// public
	/// <summary>
	/// Обработчик события «вставка пользовательского кода»
	/// </summary>
	public delegate string MergeCodeEventHandler(string name);
}
