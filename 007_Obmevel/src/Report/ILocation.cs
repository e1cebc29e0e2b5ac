/*
 * Position and size of an element, plus a rotation angle and the point it rotates around.
 */
namespace Obmevel.Report
{
	// public
	public interface ILocation
	{
		float Left { set; get; }
		float Top { set; get; }
		float Width { set; get; }
		float Height { set; get; }
		float RotationAngle { set; get; }
		RotationBase RotationBase { set; get; }
	}
}
