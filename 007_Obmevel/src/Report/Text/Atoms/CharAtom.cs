using System;
using Obmevel.Drawing;

namespace Obmevel.Report.Text.Atoms
{
	/// <summary>
	/// Implements atom description for <c>Text</c> object.
	/// </summary>
	public class CharAtom : Atom, ICharAtom
	{
		private char _ch;
		private Obmevel.Report.Style.IStyle _style;

		/// <summary>
		/// Creates instance of <c>CharAtom</c>.
		/// </summary>
		public CharAtom() : this( ' ', null, null )
		{
		}

		/// <summary>
		/// Parameterized class constructor.
		/// </summary>
		public CharAtom( char ch, Obmevel.Report.Style.IStyle style ) : this( ch, style, null )
		{
		}

		/// <summary>
		/// Constructor with parameters.
		/// </summary>
		public CharAtom( char ch, Obmevel.Report.Style.IStyle style, IHyperlink hyperlink )
		{
			// The hyperlink may be null, which means the atom is not a reference.
			_type  = AtomType.Char;
			_ch    = ch;
			_style = style;
			// Stored in the base Atom field shared by all atom types.
			_hyperlink = hyperlink;
		}

		public char Char
		{ get { return _ch; }
			set { _ch = value; }
		}

		public Obmevel.Report.Style.IStyle Style
		{ get { return _style; }
			set { _style = value; }
		}
	}
}
