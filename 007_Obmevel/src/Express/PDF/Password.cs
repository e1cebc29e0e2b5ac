/*
 * Owner and user passwords copied into the PDF document on publish; both start as null until set.
 */
namespace Obmevel.Express.PDF
{
	internal class Password : IPassword
	{
		private string _owner;
		private string _user;

		//-------------------------------------------------

		public string Owner
		{
			get { return _owner; }
		
			set { _owner = value; }
		}

		//-------------------------------------------------

		public string User
		{
			get { return _user; }
		
			set { _user = value; }
		}

	}
}
