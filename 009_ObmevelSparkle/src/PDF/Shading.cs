/*
 * Abstract base for shading objects, adding only an anti-alias flag.
 */
using System;

namespace Obmevel.Sparkle.PDF
{
	internal abstract class Shading: Object
	{
		protected bool _antiAlias;

		public bool AntiAlias
		{
			set { _antiAlias = value; }
			get { return _antiAlias; }
		}
	}
}
