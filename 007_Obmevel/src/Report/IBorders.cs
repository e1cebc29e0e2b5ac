/*
 * Four side borders plus a read-only kind, which RoundBorders sets to Round.
 */
using System;

namespace Obmevel.Report
{
	// public
	public interface IBorders
	{
		void Reset();

		BordersType Type { get; }
		IBorder Left { set; get; }
		IBorder Top { set; get; }
		IBorder Right { set; get; }
		IBorder Bottom { set; get; }
	}
}
