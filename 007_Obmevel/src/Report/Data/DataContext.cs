namespace Obmevel.Report.Data
{
	/// <summary>
	/// Data object handed to an element and its children, such as the current item of a bound
	/// grid or repeater.
	/// </summary>
	public class DataContext : IDataContext
	{
		private readonly string _id;
		private readonly object _data;

		public DataContext(string id, object data)
		{
			_id = id;
			_data = data;
		}

		public string Id
		{
			get { return _id; }
		}

		public object Data
		{
			get { return _data; }
		}
	}
}
