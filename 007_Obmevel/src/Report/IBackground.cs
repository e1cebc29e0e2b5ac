/*
 * Base background contract: a read-only kind, a color, and Reset.
 */
using System;
using System.Drawing;

namespace Obmevel.Report
{
	// public
	public interface IBackground
	{
		void Reset();

		BackgroundType Type { get; }
		Color Color { set; get; }
	}
}
