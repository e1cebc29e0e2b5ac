/*
 * Holds the text Reader collects between '<?' and '?>'. Both the constructor and the setter reject
 * null, so Content is never null.
 */
using System;

namespace Obmevel.HTML
{
	public class Instruction : Element
	{
		private string _content;

		public Instruction(string content)
		{
			if (content == null) throw new ArgumentNullException("content");
			_content = content;
		}

		public override ElementType Type
		{
			get
			{
				return ElementType.Instruction;
			}
		}

		public string Content
		{
			get
			{
				return _content;
			}
			set
			{
				if (value == null) throw new ArgumentNullException();
				_content = value;
			}
		}
	}
}
