/*
 * Matches '#', then decimal digits, then ';', one character at a time. For example, '#65;' sets
 * Char to (char)65. Reset also clears the accumulated value.
 */
using System;

namespace Obmevel.HTML
{
	public class NumberScanner : Scanner
	{
		private int _value;

		public override void Process(char ch)
		{
			if (_active)
			{
				_active = false;
				_accepted = false;
				if ((_position == 0) && (ch == '#'))
				{
					_active = true;
				}
				if (Char.IsDigit(ch))
				{
					_value *= 10;
					_value += Utils.Converter.ToDigit(ch, 10);
					_active = true;
				}
				if ((_position > 1) && (ch == ';'))
				{
					_ch = (char)_value;
					_accepted = true;
				}
				_position++;
			}
		}

		public override void Reset()
		{
			_value = 0;
			base.Reset();
		}

	}
}
