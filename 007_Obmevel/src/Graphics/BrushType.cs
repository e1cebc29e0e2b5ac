/*
 * Names brush kinds: solid color, linear and radial gradients, and textures.
 */
namespace Obmevel.Graphics
{
	internal enum BrushType
	{
		SolidColor,
		LinearGradient,
		LinearGradientDirect,
		RadialGradient,
		RadialGradientDirect,
		Texture,
		TextureDirect
	}
}
