/*
 * Writes a PDF explicit destination: an array that names a page and the point on it that a reader
 * scrolls to the top-left corner of the window.
 */
namespace Obmevel.PDF.Atoms
{
    internal class Destination : IAtom
    {
        private Page _page;
        private float _left;
        private float _top;

        public Destination(Page page, float left, float top)
        {
            _page = page;
            _left = left;
            _top = top;
        }

        public void Write(Writer writer)
        {
            writer.Write("[ ");

            // The page is written as an indirect reference, "id 0 R", with the page's id read at
            // the moment of writing.
            Reference reference = new Reference(_page);
            reference.Write(writer);

            writer.Write(" /XYZ ");
            writer.Write(_left);
            writer.Write(" ");
            writer.Write(_top);
            writer.Write(" ");
            // An /XYZ zoom of 0 leaves the reader's current zoom as it is.
            writer.Write(0);
            writer.Write(" ]");
        }
    }
}
