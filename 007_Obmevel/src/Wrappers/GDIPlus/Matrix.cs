/*
 * Copies a GDI+ matrix's six elements into the library matrix and keeps the source weakly. For
 * GDI+, ToNative returns the source while it lives and rebuilds from the copied values after it is
 * collected.
 */
using System;

namespace Obmevel.Wrappers.GDIPlus
{
	public class Matrix : Obmevel.Graphics.Matrix
	{
		private WeakReference _matrix;

		public Matrix(System.Drawing.Drawing2D.Matrix matrix) : base(matrix.Elements[0], matrix.Elements[1], matrix.Elements[2], matrix.Elements[3], matrix.Elements[4], matrix.Elements[5])
		{
			_matrix = new WeakReference(matrix);
		}

		public override object ToNative(Obmevel.Graphics.Native.Platform platform)
		{
			switch (platform) {
			case Obmevel.Graphics.Native.Platform.GDIPlus:
				object o = this._matrix.Target;
				if (o == null) {
					o = base.ToNative(platform);
					this._matrix.Target = o;
				}
				return o;
			default:
				return base.ToNative(platform);
			}
		}
	}
}
