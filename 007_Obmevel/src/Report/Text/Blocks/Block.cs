using System;

namespace Obmevel.Report.Text.Blocks
{
	/// <summary>
	/// Inline piece of a text element. Style and hyperlink, when null, fall back to the text's
	/// own.
	/// </summary>
	internal abstract class Block : IBlock
	{
		protected Text _text;
		private string _id;
		private Style _style;
		private Hyperlink _hyperlink;

		public Block(Text text, Style style, Hyperlink hyperlink)
		{
			_text = text;
			_style = style;
			_hyperlink = hyperlink;
		}

		public string Id
		{
			get { return _id; }
			set { _id = value; }
		}

		public abstract BlockType Type { get; }

		public Style Style
		{
			get { return _style; }
			set { _style = value; }
		}

		public Hyperlink Hyperlink
		{
			get { return _hyperlink; }
			set { _hyperlink = value; }
		}

		public abstract void Process(IVisitor visitor);
	}
}
