/*
 * Each method writes one operator line ending in byte 10, only while the inherited _active flag is
 * set, and then sets _empty to false. Save and Restore must be called in matched pairs, as q and Q
 * nest in PDF.
 */
using Obmevel.Graphics;

namespace Obmevel.PDF.Operators
{
	/// <summary>
	/// Emits graphics-state operators: save (q), restore (Q), concatenated matrix (cm) and a named
	/// graphics state (gs).
	/// </summary>
	internal class StateOperator: Operator
	{
		public StateOperator(Document document): base(document)
		{
		}

		public void Save()
		{
			if(_active)
			{
				_writer.Write("q");
				_writer.Write((byte)10);
				_empty = false;
			}
		}

		public void Restore()
		{
			if(_active)
			{
				_writer.Write("Q");
				_writer.Write((byte)10);
				_empty = false;
			}
		}

		/// <summary>
		/// Matrix values go out in the a b c d e f order of cm, which multiplies onto the current
		/// matrix and lasts until the next Restore.
		/// </summary>
		public void Transform(Matrix matrix)
		{
			if(_active)
			{
				_writer.Write(matrix.M11);
				_writer.Write(" ");
				_writer.Write(matrix.M12);
				_writer.Write(" ");
				_writer.Write(matrix.M21);
				_writer.Write(" ");
				_writer.Write(matrix.M22);
				_writer.Write(" ");
				_writer.Write(matrix.OffsetX);
				_writer.Write(" ");
				_writer.Write(matrix.OffsetY);
				_writer.Write(" cm");
				_writer.Write((byte)10);
				_empty = false;
			}
		}

		public void Apply(ExtGState state)
		{
			if(_active)
			{
				_writer.Write("/");
				_writer.Write(state.ResourceName());
				_writer.Write(" gs");
				_writer.Write((byte)10);
				_empty = false;
			}
		}
	}
}
