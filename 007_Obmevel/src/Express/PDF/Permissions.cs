/*
 * Four PDF permission flags, all granted by default, copied one by one into the PDF document on
 * publish.
 */
namespace Obmevel.Express.PDF
{
	internal class Permissions : IPermissions
	{
		private bool _add;
		private bool _copy;
		private bool _modify;
		private bool _print;

		public Permissions()
		{
			_add = true;
			_copy = true;
			_modify = true;
			_print = true;
		}

		//-------------------------------------------------

		public bool Add
		{
			get { return _add; }

			set { _add = value; }
		}

		public bool Copy
		{
			get { return _copy; }

			set { _copy = value; }
		}

		public bool Modify
		{
			get { return _modify; }

			set { _modify = value; }
		}

		public bool Print
		{
			get { return _print; }

			set { _print = value; }
		}

		public bool Restricted()
		{
			// Reports a restriction as soon as any one flag is cleared; only all four granted
			// gives false.
			if (!_add || !_copy || !_modify || !_print) {
				return true;
			}
			return false;
		}

	}
}
