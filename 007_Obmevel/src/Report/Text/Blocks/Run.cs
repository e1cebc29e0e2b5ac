using System;

namespace Obmevel.Report.Text.Blocks
{
	/// <summary>
	/// Plain text. A line feed in it breaks the line, a tab moves to the next tab stop.
	/// </summary>
	internal class Run : Block, IRun
	{
		private string _value;

		public Run(Text text, string value, Style style, Hyperlink hyperlink)
			: base(text, style, hyperlink)
		{
			_value = value;
		}

		public override BlockType Type
		{
			get { return BlockType.Run; }
		}

		public string Text
		{
			get { return _value; }
			set
			{
				if (value == null)
					throw new ArgumentNullException();
				_value = value;
			}
		}

		public override void Process(IVisitor visitor)
		{
			visitor.Process((IRun)this);
			visitor.Exit((IRun)this);
		}
	}
}
