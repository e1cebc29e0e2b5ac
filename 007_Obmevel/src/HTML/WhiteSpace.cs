/*
 * Wraps one whitespace character that Reader returns on its own, so space, tab, CR and LF stay
 * distinct.
 */
using System;

namespace Obmevel.HTML
{
	public class WhiteSpace : Element
	{
		private char _ch;

		/*
		 * construction
		 */
		public WhiteSpace(char ch)
		{
			_ch = ch;
		}

		public override ElementType Type
		{
			get
			{
				return ElementType.WhiteSpace;
			}
		}

		public char Char
		{
			get
			{
				return _ch;
			}
			set
			{
				_ch = value;
			}
		}
	}
}
