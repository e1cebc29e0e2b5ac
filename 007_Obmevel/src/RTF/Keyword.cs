/*
 * Base for RTF keywords: pairs a byte symbol with a Target, both changeable after construction
 * through the properties and visible to subclasses.
 */
using System;

namespace Obmevel.RTF
{
	public class Keyword
	{
		[CLSCompliant(false)]
		protected byte _symbol; 
		[CLSCompliant(false)]
		protected Target _target;

		public Keyword( byte symbol, Target target )
		{
			_symbol = symbol;
			_target = target;
		}

		public byte Symbol 
		{
			get { return _symbol; }
			set { _symbol = value; }
		}
		

		public Target Target
		{
			get { return _target; }
			set { _target = value; }
		}

	}
}
