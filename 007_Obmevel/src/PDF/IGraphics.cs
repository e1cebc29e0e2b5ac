/*
 * Adds a read-only Page property to the shared graphics interface.
 */
using Obmevel.Graphics;

namespace Obmevel.PDF
{
	internal interface IGraphics : Obmevel.Graphics.IGraphics
	{
		Page Page { get; }
	}
}
