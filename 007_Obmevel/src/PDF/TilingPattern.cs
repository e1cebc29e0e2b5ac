/*
 * Writes an image tiling pattern in which one copy of the image fills a cell as large as the
 * image, repeated every width across and every height up. AddNotify gets the document's shared
 * image object, and Write depends on that step having run. Write builds a one-off content stream
 * that saves the state, draws the image at the origin at its full size, and restores the state.
 * That stream's bytes are then written into this pattern's own object, along with the pattern
 * dictionary.
 */
using System;
using Obmevel.PDF.Atoms;
using Obmevel.PDF.Operators;

namespace Obmevel.PDF
{
    internal class TilingPattern : Pattern
    {
        private Obmevel.Graphics.Image _internalImage;
        private Image _image;

        public TilingPattern(int index, Obmevel.Graphics.Image image) : base(index)
        {
            _internalImage = image;
        }

        public override void AddNotify()
        {
            // Write reads _image, so this must run before Write.
            _image = _document.GetImage(_internalImage);
        }

        public override void Write(Writer writer)
        {
            writer.Write(_id);
            writer.Write(" 0 obj");
            writer.Write((byte)0x0A);

            var dictionary = new PDF.Atoms.Dictionary { WrapBound = 0x01 };
            dictionary.Add(new Name("Type"), new Name("Pattern"));
            dictionary.Add(new Name("PatternType"), new PDF.Atoms.Integer(1));
            // Under the PDF standard, PaintType 1 means the tile carries its own colours, and
            // TilingType 1 means the tiles are spaced evenly.
            dictionary.Add(new Name("PaintType"), new PDF.Atoms.Integer(1));
            dictionary.Add(new Name("TilingType"), new PDF.Atoms.Integer(1));
            dictionary.Add(new Name("BBox"), new Obmevel.PDF.Atoms.Rectangle(0f, 0f, _internalImage.Width, _internalImage.Height));
            dictionary.Add(new Name("XStep"), new Obmevel.PDF.Atoms.Real(_internalImage.Width));
            dictionary.Add(new Name("YStep"), new Obmevel.PDF.Atoms.Real(_internalImage.Height));

            var list = new PDF.Atoms.Array();
            list.Add(new Obmevel.PDF.Atoms.Real(_matrix.M11));
            list.Add(new Obmevel.PDF.Atoms.Real(_matrix.M12));
            list.Add(new Obmevel.PDF.Atoms.Real(_matrix.M21));
            list.Add(new Obmevel.PDF.Atoms.Real(_matrix.M22));
            list.Add(new Obmevel.PDF.Atoms.Real(_matrix.OffsetX));
            list.Add(new Obmevel.PDF.Atoms.Real(_matrix.OffsetY));
            dictionary.Add(new Name("Matrix"), list);

            var resources = new Obmevel.PDF.Atoms.Dictionary { WrapBound = 0x01 };
            var procset = new PDF.Atoms.Array();
            procset.Add(new Name("PDF"));
            procset.Add(new Name("ImageC"));
            resources.Add(new Name("ProcSet"), procset);
            // The only resource the cell uses is the image, listed under its own resource name.
            var xobjects = new Obmevel.PDF.Atoms.Dictionary();
            xobjects.Add(new Name(_image.ResourceName()), new Reference(_image));
            resources.Add(new Name("XObject"), xobjects);
            dictionary.Add(new Name("Resources"), resources);

            // The Document is set so that Stream.Write can reach the document's compressor.
            var stream = new Stream {Document = _document};
            var state = new StateOperator(_document);
            var image = new ImageOperator(_document);
            // Each operator is selected before it is used, and the selection is cleared to null
            // before the stream is written.
            var semaphore = new Semaphore(stream);
            semaphore.Select(state);
            state.Save();
            semaphore.Select(image);
            image.SetPosition(0, 0);
            image.SetSize(_internalImage.Width, _internalImage.Height);
            image.OutImage(_image);
            semaphore.Select(state);
            state.Restore();
            semaphore.Select(null);

            // This writes the pattern dictionary as the stream's dictionary, adding Length and
            // Filter, and then writes the stream body.
            stream.Write(writer, dictionary);

            writer.Write((byte)0x0A);
            writer.Write("endobj");
            writer.Write((byte)0x0A);
        }
    }
}
