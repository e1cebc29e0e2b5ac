/*
 * Holds a non-null Pen for a tree's line style. The pen defaults to Pens.Black, and both the
 * constructor and the setter reject null with ArgumentNullException.
 */
using System;

using Obmevel.Graphics;

namespace Obmevel.Report.Tree
{
	public class Lines
	{
		Pen _pen;

		public Lines() : this(Pens.Black) {}
		public Lines(Pen pen)
		{
			if (pen == null) throw new ArgumentNullException("pen");
			_pen = pen;
		}

		#region Simple Properties
		public Pen Pen
		{
			get { return _pen; }
			set
			{
				if (value == null) throw new ArgumentNullException();
				_pen = value;
			}
		} // Pen
		#endregion
	} // Lines
} // Obmevel.Report.Tree
