namespace Obmevel.Report
{
	// public
	/// <summary>
	/// Обработчик события «чтение метаданных»
	/// </summary>
	public delegate IMetadata MetadataEventHandler(string type, string name);
}
