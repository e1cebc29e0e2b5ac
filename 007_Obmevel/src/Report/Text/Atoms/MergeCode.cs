/*
 * Merge-code text atom that stores a name and passes its style and hyperlink to the base Atom.
 */
namespace Obmevel.Report.Text.Atoms
{
	/// <summary>
	/// Фрагмент для объединения.
	/// </summary>
	class MergeCode : Atom
	{
		string _name;

		public MergeCode(string name, Style style, Hyperlink hyperlink) : base(style, hyperlink)
		{
			_name = name;
		}

		/// <summary>
		/// Fixed to AtomType.MergeCode for every instance.
		/// </summary>
		public override AtomType Type { get { return AtomType.MergeCode; } }

		public string Name { get { return _name; } }
	}
}
