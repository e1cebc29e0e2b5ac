/*
 * Holds the ascent, descent and line height the caller supplies; the constructor stores them
 * without checks and the getters return them unchanged.
 */
using S3D = System.Drawing;
using S3D2D = System.Drawing.Drawing2D;
using S3DT = System.Drawing.Text;

namespace Obmevel.Graphics
{
/**
 * <summary>Represents a font metrics.</summary>
 */
public class FontMetrics
{
	float _ascent;
	float _descent;
	float _height;
	

	public FontMetrics(float ascent, float descent, float height)
	{
		_ascent = ascent;
		_descent = descent;
		_height = height;
	}

	public float Ascent { get { return _ascent; } }

	public float Descent { get { return _descent; } }

	public float Height { get { return _height; } }
} //FontMetrics class

}//namespace
