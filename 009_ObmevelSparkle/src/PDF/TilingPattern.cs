/*
 * A colored tiling pattern whose single tile is one image. _internalImage is the graphics image
 * that supplies the tile size. _image is the document's image object that AddNotify obtains, so
 * AddNotify must run before Write. Write builds the pattern dictionary with the image listed as an
 * XObject resource. It then fills a new stream with a content program of save, draw the image over
 * the whole tile, and restore, and writes both as the object.
 */
using System;
using System.IO;
using Obmevel.Sparkle.Graphics;
using Obmevel.Sparkle.PDF.Atoms;
using Obmevel.Sparkle.PDF.Operators;
using Rectangle = Obmevel.Sparkle.PDF.Atoms.Rectangle;

namespace Obmevel.Sparkle.PDF
{
    internal class TilingPattern : Pattern
    {
        private Obmevel.Sparkle.Graphics.Image _internalImage;
        private Image _image;

        public TilingPattern(int index,Obmevel.Sparkle.Graphics.Image image)
            : base(index)
        {
            _internalImage = image;
        }

        public override void AddNotify()
        {
            // Asks the document for its image object for this picture; Write uses its resource
            // name and a reference to it.
            _image = _document.GetImage(_internalImage);
        }

        public override void Write(Writer writer)
        {
            writer.Write(_id);
            writer.Write(" 0 obj");
            writer.Write((byte)'\n');
            Dictionary dict = new Dictionary();
            dict.WrapBound = 1;
            dict.Add(new Name("Type"), new Name("Pattern"));
            dict.Add(new Name("PatternType"), new Integer(1));
            dict.Add(new Name("PaintType"), new Integer(1));
            dict.Add(new Name("TilingType"), new Integer(1));
            // BBox and steps both equal the image size, so tiles abut with no gap or overlap; a 40
            // by 30 image gives BBox 0 0 40 30 with XStep 40 and YStep 30.
            dict.Add(new Name("BBox"), new Rectangle(0.0f,0.0f,_internalImage.Width,_internalImage.Height));
            dict.Add(new Name("XStep"), new Real(_internalImage.Width));
            dict.Add(new Name("YStep"), new Real(_internalImage.Height));
            Obmevel.Sparkle.PDF.Atoms.Array array = new Obmevel.Sparkle.PDF.Atoms.Array();
            array.Add(new Real(_matrix.M11));
            array.Add(new Real(_matrix.M12));
            array.Add(new Real(_matrix.M21));
            array.Add(new Real(_matrix.M22));
            array.Add(new Real(_matrix.OffsetX));
            array.Add(new Real(_matrix.OffsetY));
            dict.Add(new Name("Matrix"), array);
            Dictionary resources = new Dictionary();
            resources.WrapBound = 1;
            Obmevel.Sparkle.PDF.Atoms.Array procSet = new Obmevel.Sparkle.PDF.Atoms.Array();
            procSet.Add(new Name("PDF"));
            procSet.Add(new Name("ImageC"));
            resources.Add(new Name("ProcSet"), procSet);
            Dictionary xobject = new Dictionary();
            xobject.Add(new Name(_image.ResourceName()), new Reference(_image));
            resources.Add(new Name("XObject"), xobject);
            dict.Add(new Name("Resources"), resources);
            Stream stream = new Obmevel.Sparkle.PDF.Stream();
            stream.Document = _document;
            StateOperator state = new StateOperator(_document);
            ImageOperator img = new ImageOperator(_document);
            Semaphore sem = new Semaphore(stream);
            // Selecting each operator in turn through the Semaphore flushes the previous one's
            // buffered bytes into the stream, keeping the order save, image, restore.
            sem.Select(state);
            state.Save();
            sem.Select(img);
            img.SetPosition(0.0f, 0.0f);
            img.SetSize(_internalImage.Width, _internalImage.Height);
            img.OutImage(_image);
            sem.Select(state);
            state.Restore();
            // Selecting null closes and flushes the last operator; without it the restore would
            // stay unwritten in its buffer.
            sem.Select(null);
            stream.Write(writer, dict);
            writer.Write((byte)'\n');
            writer.Write("endobj");
            writer.Write((byte)'\n');
        }
    }
}
