using Obmevel.Utils;
using Obmevel.Report.Style;


namespace Obmevel.Report.Text.Blocks
{
	/// <summary>
	/// Brick runs (word-fragments)
	/// </summary>
	public class Brick : Block
	{
		private StringBuffer _text;
		private IStyle _style;
		/// <summary>
		/// A separate field kept on this block. A null value means this run is not a reference.
		/// </summary>
		private IHyperlink _hyperlink;


		/// <summary>
		/// Creates instance of <c>Brick</c>.
		/// </summary>
		public Brick()
		{
			// The text buffer starts empty rather than null.
			_text = new StringBuffer();
			_style = null;
			_hyperlink = null;
		}

		/// <summary>
		/// Raw string part of character.
		/// </summary>
		public StringBuffer Text
		{
			get { return _text; }
			set { _text = value; }
		}

		/// <summary>
		/// Style of character.
		/// </summary>
		public IStyle Style
		{
			get { return _style; }
			set { _style = value; }
		}

		/// <summary>
		/// Getter of hyperlink object defined for this atom.
		/// If null, it means that the atom is not a reference.
		/// </summary>
		public IHyperlink Hyperlink
		{
			get { return _hyperlink; }
			set { _hyperlink = value; }
		}
	}
}
