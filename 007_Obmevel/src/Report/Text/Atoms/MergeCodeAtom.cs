namespace Obmevel.Report.Text.Atoms
{
	/// <summary>
	/// Implements atom description for <c>Text</c> object.
	/// </summary>
	public class MergeCodeAtom : Atom, IMergeCodeAtom
	{
		private string _name;
		private Obmevel.Report.Style.IStyle _style;

		/// <summary>
		/// Creates instance of <c>MergeCodeAtom</c>.
		/// </summary>
		public MergeCodeAtom() : this( null, null, null )
		{
		}

		/// <summary>
		/// Constructor with parameters.
		/// </summary>
		public MergeCodeAtom( string name, Obmevel.Report.Style.IStyle style ) : this( name, style, null )
		{
		}

		/// <summary>
		/// Constructor with parameters.
		/// </summary>
		public MergeCodeAtom( string name, Obmevel.Report.Style.IStyle style, IHyperlink hyperlink )
		{
			// Name and style may both be null. The parameterless constructor passes null for each.
			_type  = AtomType.MergeCode;
			_name  = name;
			_style = style;
			// Stored in the base Atom field shared by all atom types.
			_hyperlink = hyperlink;
		}

		public string Name
		{ get { return _name; }
			set { _name = value; }
		}

		public Obmevel.Report.Style.IStyle Style
		{ get { return _style; }
			set { _style = value; }
		}
	}
}
