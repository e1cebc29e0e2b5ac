/*
 * A char interval offering inclusive or exclusive membership tests.
 */
using System;

namespace Obmevel.Utils
{
	public class CharRange
	{
		private char _start;
		private char _end;

		public CharRange() : this( '\0', '\0' )
		{
		}

		public CharRange( char start, char end )
		{
			_start = start;
			_end   = end;
		}

		public char Start 
		{
			get { return _start; }
			set { _start = value; }
		}

		public char End 
		{
			get { return _end; }
			set { _end = value; } 
		}

		public bool Contains( char ch )
		{
			return this.Contains( ch, true );
		}

		/// <summary>
		/// strong includes both ends, otherwise both ends are excluded: for 'a'..'c', 'a' matches
		/// only when strong and 'b' matches either way. The default '\0'..'\0' range matches
		/// nothing when not strong.
		/// </summary>
		public bool Contains( char ch, bool strong )
		{
			if ( strong )
			{
				if ( ( ch >= _start ) && ( ch <= _end ) )
				{
					return true;
				}
				return false;
			}
			else
			{
				if ( ( ch > _start ) && ( ch < _end ) )
				{
					return true;
				}
				return false;
			}
		} 
	}
}
