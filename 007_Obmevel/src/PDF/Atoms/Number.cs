/*
 * Abstract base for numeric PDF atoms; each subclass writes its own value through the given
 * Writer.
 */
namespace Obmevel.PDF.Atoms
{
	internal abstract class Number: IAtom
	{
		public abstract void Write(Writer writer);
	}
}
