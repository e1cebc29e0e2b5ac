/*
 * Base for PDF patterns. It holds an index that builds the resource name, for example index 3
 * gives P3, and a transform matrix that starts as new Matrix().
 */
using System;
using Obmevel.Sparkle.PDF.Atoms;
using Obmevel.Sparkle.PDF.Operators;
using Obmevel.Sparkle.Graphics;

namespace Obmevel.Sparkle.PDF
{
	internal class Pattern: Object
	{
		protected int _index;
		protected Matrix _matrix;

		public Pattern(int index)
		{
			_index = index;
			_matrix = new Matrix();
		}

		public Matrix Matrix
		{
			set { _matrix = value; }
		}

		public string ResourceName()
		{
			return "P" + _index.ToString();
		}
	}
}
