/*
 * Holds a reference string that can never be null: both the constructor and the Reference setter
 * throw ArgumentNullException on null, though an empty string is accepted.
 */
using System;

namespace Obmevel.Express
{
	public class Hyperlink
	{
		private string _reference;

		//-------------------------------------------------

		public Hyperlink(string reference)
		{
			if (reference == null) {
				throw new ArgumentNullException("reference");
			}

			_reference = reference;
		}

		//-------------------------------------------------

		public string Reference
		{
			get { return _reference; }

			set {
				if (value == null) {
					throw new ArgumentNullException();
				}
				_reference = value;
			}
		}

	}
}
