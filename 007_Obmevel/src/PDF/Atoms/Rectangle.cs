/*
 * Writes a rectangle as a PDF array of its two opposite corners, not as an origin and a size.
 */
namespace Obmevel.PDF.Atoms
{
    internal class Rectangle : IAtom
    {
        private Obmevel.Graphics.Rectangle _bounds;

        public Rectangle(float x, float y, float width, float height)
        {
            _bounds = new Obmevel.Graphics.Rectangle(x, y, width, height);
        }

        public Rectangle(Obmevel.Graphics.Rectangle bounds)
        {
            _bounds = bounds;
        }

        public void Write(Writer writer)
        {
            writer.Write("[ ");
            writer.Write(_bounds.X);
            writer.Write(" ");
            writer.Write(_bounds.Y);
            writer.Write(" ");
            // For x 10, y 20, width 100 and height 50, this writes the values 10 20 110 70.
            writer.Write(_bounds.X + _bounds.Width);
            writer.Write(" ");
            writer.Write(_bounds.Y + _bounds.Height);
            writer.Write(" ]");
        }
    }
}
