/*
 * A list of polyline or polygon vertices. It has extra Add overloads for floats and System.Drawing
 * points, a text form of "x, y" pairs, and Parse, which reads numbers back out of such text.
 */
using System;
using System.Collections.Generic;
using System.Globalization;
using SD = System.Drawing;
using SD2D = System.Drawing.Drawing2D;

namespace Obmevel.Graphics
{
/**
 * <summary>Represents an ordered pairs collections, which describe the vertices of polyline or polygon.</summary>
 */
public class PointCollection: List<Point>
{

	public PointCollection()
	{
	}

	public PointCollection(IEnumerable<SD.PointF> aPoints)
	{
		foreach (SD.PointF pt in aPoints)
			Add(new Point(pt.X, pt.Y));
	}

	public void Add(float x, float y)
	{
		Add(new Point(x, y));
	}

	public void Add(SD.PointF pt)
	{
		Add(new Point(pt.X, pt.Y));
	}

	public void Insert(int index, float x, float y)
	{
		Insert(index, new Point(x, y));
	}

	/// <summary>
	/// Each pair is written as "x, y" with three-place formatting through Converter, and pairs are
	/// separated by single spaces with none after the last.
	/// </summary>
	public override string ToString()
	{
		Utils.CharBuffer sb = new Utils.CharBuffer();

		int k = Count;
		foreach (Point pt in this)
		{
			sb.Add(Utils.Converter.ToString(pt.X, 3));
			sb.Add(", ");
			sb.Add(Utils.Converter.ToString(pt.Y, 3));
			if (--k > 0)
				sb.Add(' ');
		}

		return sb.ToString();
	}

	/// <summary>
	/// Only digits and '.' form numbers, and every other character, including a sign, ends the
	/// current one. For example, "1,2 3,4 5" yields 1,2,3,4,5; the odd fifth value is dropped,
	/// giving points (1,2) and (3,4).
	/// </summary>
	public static PointCollection Parse(string s)
	{
		if (string.IsNullOrEmpty(s))
			throw new ArgumentException("s");

		Utils.CharBuffer sb = new Utils.CharBuffer();
		List<float> v = new List<float>();

		foreach (char c in s)
		{
			if (char.IsDigit(c) || c == '.')
				sb.Add(c);
			else
				if (sb.Count > 0)
				{
					v.Add(Convert.ToSingle(sb.ToString(), Utils.Converter.NumberFormatInfo));
					sb.Clear();
				}
		}

		// Flushes a number that runs to the end of the text.
		if (sb.Count > 0)
			v.Add(Convert.ToSingle(sb.ToString(), Utils.Converter.NumberFormatInfo));

		int k = (v.Count / 2) * 2;

		PointCollection pc = new PointCollection();

		int i = 0;
		// Arguments are evaluated left to right, so v[i] becomes X and v[i+1] becomes Y.
		while (i < k)
			pc.Add(new Point(v[i++], v[i++]));

		return pc;
	}
}//PointCollection class

}//namespace
