namespace Obmevel.Report.Text.Blocks
{
	// public
	/// <summary>
	/// Pseudo-character «end-of-paragraph»
	/// </summary>
	public class EOPSeparator : Separator
	{
		/// <summary>
		/// Marks this separator as the end-of-paragraph subtype.
		/// </summary>
		public EOPSeparator()
		{
			_subtype = SeparatorType.EOP;
		}
	}
}
