/*
 * Base of the character-at-a-time matchers that ReadEscape drives. Process consumes one character,
 * Active says more input could still match, and Accepted marks a full match, with the result in
 * Char.
 */
using System;

namespace Obmevel.HTML
{
	public class Scanner
	{
		///Active.
		[CLSCompliant(false)]protected bool _active;
		///Completed.
		[CLSCompliant(false)]protected bool _accepted;
		///Position.
		[CLSCompliant(false)]protected int _position;
		///Char.
		[CLSCompliant(false)]protected char _ch;

		/*
		 * construction
		 */
		public Scanner()
		{
			_active = true;
		}

		public bool Active
		{
			get{ return _active; }
		}

		public bool Accepted
		{
			get{ return _accepted; }
		}

		public char Char
		{
			get{ return _ch; }
		}

		public virtual void Process(char ch)
		{
		}

		public virtual void Reset()
		{
			_active = true;
			_accepted = false;
			_position = 0;
		}
	}
}
