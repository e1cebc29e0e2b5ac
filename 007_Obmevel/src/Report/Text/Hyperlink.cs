namespace Obmevel.Report.Text
{
	/// <summary>
	/// Link of report text: an element id, "Page:n[,y]" / "Page:n,x,y", or an outside address.
	/// It is the Express model's hyperlink under the report's name.
	/// </summary>
	public class Hyperlink : Obmevel.Express.Hyperlink
	{
		public Hyperlink(string reference)
			: base(reference)
		{
		}
	}
}
