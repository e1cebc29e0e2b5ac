/*
 * Extends the shared graphics interface with read access to a Page.
 */
using Obmevel.Graphics;

namespace Obmevel.LEAF
{
	internal interface IGraphics : Obmevel.Graphics.IGraphics
	{
		Page Page { get; }
	}
}
