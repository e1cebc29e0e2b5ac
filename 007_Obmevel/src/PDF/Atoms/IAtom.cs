/*
 * An atom has one duty: to write itself to a Writer.
 */
namespace Obmevel.PDF.Atoms
{
	internal interface IAtom
	{
		void Write(Writer writer);
	}
}
