using System;
using S3D = System.Drawing;
using S3D2D = System.Drawing.Drawing2D;

namespace Obmevel.Graphics
{
/**
 * <summary>Represents an abstract brush.</summary>
 */
public abstract class Brush
{

	internal abstract BrushType Type { get; }


	internal virtual object ToNative(Native.Platform platform)
	{
		return null;
	}

} //Brush class

/**
 * <summary>Represents a direct brush.</summary>
 */
public abstract class DirectBrush: Brush
{

	private object[] _nativeBrushes;


	/// <summary>
	/// The first call only allocates the per-platform cache and returns null. That allocation is
	/// what lets SetNativeBrush index the array later.
	/// </summary>
	internal object GetNativeBrush(Native.Platform platform)
	{
		if (_nativeBrushes != null)
			return _nativeBrushes[(int)platform];

		_nativeBrushes = new object[Native.PlatformCount];
		return null;
	}

	/// <summary>
	/// GetNativeBrush must have been called first; otherwise the cache array is still null.
	/// </summary>
	internal void SetNativeBrush(Native.Platform platform, object brush)
	{
		_nativeBrushes[(int)platform] = brush;
	}
}//DirectBrush class

/**
 * <summary>Represents an indirect brush.</summary>
 */
public abstract class IndirectBrush: Brush
{
	
	/// <summary>
	/// Turns the brush into a direct brush fixed to the given box.
	/// </summary>
	public abstract DirectBrush Bound(float x, float y, float width, float height);
	
}//IndirectBrush class

}//namespace
