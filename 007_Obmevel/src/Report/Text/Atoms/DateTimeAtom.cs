using System;
using Obmevel.Drawing;

namespace Obmevel.Report.Text.Atoms
{
	/// <summary>
	/// Implements atom description for <c>Text</c> object.
	/// </summary>
	public class DateTimeAtom : Atom, IDateTimeAtom
	{
		private string _format;
		private Obmevel.Report.Style.IStyle _style;

		/// <summary>
		/// Creates instance of <c>DateTimeAtom</c>.
		/// </summary>
		public DateTimeAtom() : this( null, null, null )
		{
		}

		/// <summary>
		/// Parameterized class constructor.
		/// </summary>
		public DateTimeAtom( string format, Obmevel.Report.Style.IStyle style ) : this( format, style, null )
		{
		}

		/// <summary>
		/// Constructor with parameters.
		/// </summary>
		public DateTimeAtom( string format, Obmevel.Report.Style.IStyle style, IHyperlink hyperlink )
		{
			// Format and style may both be null. The parameterless constructor passes null for
			// each.
			_type  = AtomType.DateTime;
			_format= format;
			_style = style;
			// Stored in the base Atom field shared by all atom types.
			_hyperlink = hyperlink;
		}

		public string Format
		{ get { return _format; }
			set { _format = value; }
		}

		public Obmevel.Report.Style.IStyle Style
		{ get { return _style; }
			set { _style = value; }
		}
	}
}
