/*
 * Represents one output page: a buffer of drawing commands filled through its Graphics object,
 * plus the sets of fonts, brushes, pens and images those commands reference. Each Get method
 * resolves the resource through the document and records it in the page's set. Write emits every
 * referenced resource, then the page size and its deflated command stream, and then drops all of
 * this state, so Write can run only once per page.
 */
using System;
using System.IO;

namespace Obmevel.LEAF
{
    using Utils;

    internal class Page
    {
        private Document _document;
        private float _width;
        private float _height;
        private MemoryStream _stream;
        private Graphics _graphics;

        /// <summary>
        /// Each resource is recorded once per page, however many times it is drawn with.
        /// </summary>
        private HashSet<LEAF.Font> _fonts;
        private HashSet<LEAF.Brush> _brushes;
        private HashSet<LEAF.Pen> _pens;
        private HashSet<LEAF.Image> _images;

        public Page(Document document, float width, float height)
        {
            _document = document;
            _width = width;
            _height = height;
            _stream = new MemoryStream();
            _fonts = new HashSet<LEAF.Font>();
            _brushes = new HashSet<LEAF.Brush>();
            _pens = new HashSet<LEAF.Pen>();
            _images = new HashSet<LEAF.Image>();
            // Created last, because the Graphics constructor binds a writer to the stream created
            // above.
            _graphics = new Graphics(this);
        }

        public Document Document { get { return _document; } }

        public float Width { get { return _width; } }

        public float Height { get { return _height; } }

        public MemoryStream Stream { get { return _stream; } }

        public IGraphics Graphics { get { return _graphics; } }

        public LEAF.Font GetFont(Obmevel.Graphics.Font font)
        {
            // The document returns the shared page-level object, and the page records it only if
            // it is new to its own set.
            LEAF.Font leafFont = _document.GetFont(font);
            if (!_fonts.Contains(leafFont))
            {
                _fonts.Add(leafFont);
            }

            return leafFont;
        }

        public LEAF.Brush GetBrush(Obmevel.Graphics.Brush brush)
        {
            LEAF.Brush leafBrush = _document.GetBrush(brush);
            if (!_brushes.Contains(leafBrush))
            {
                _brushes.Add(leafBrush);
            }

            return leafBrush;
        }

        public LEAF.Pen GetPen(Obmevel.Graphics.Pen pen)
        {
            LEAF.Pen leafPen = _document.GetPen(pen);
            if (!_pens.Contains(leafPen))
            {
                _pens.Add(leafPen);
            }

            return leafPen;
        }

        public LEAF.Image GetImage(Obmevel.Graphics.Image image)
        {
            LEAF.Image leafImage = _document.GetImage(image);
            if (!_images.Contains(leafImage))
            {
                _images.Add(leafImage);
            }

            return leafImage;
        }

        public void Write(Writer writer)
        {
            // Resources are written before the page's own data. Images are written first, and an
            // image already written on an earlier page writes nothing again.
            foreach (LEAF.Image image in _images.Items)
            {
                image.Write(writer);
            }

            foreach (LEAF.Font font in _fonts.Items)
            {
                font.Write(writer, _document.Compressor);
            }

            foreach (LEAF.Brush brush in _brushes.Items)
            {
                brush.Write(writer, _document);
            }

            foreach (LEAF.Pen pen in _pens.Items)
            {
                pen.Write(writer);
            }

            writer.Write((byte)54);
            writer.Write(_width);
            writer.Write(_height);

            // Rewinds so the deflate step starts from the first recorded command. The result
            // replaces the buffer.
            _stream.Position = 0;
            _stream = _document.Compressor.Deflate(_stream);

            // Rewinds the deflated stream so that all of it is copied to the writer.
            _stream.Position = 0;
            writer.Write(_stream);

            // After this the page holds no stream, graphics or resource sets, so drawing through
            // it or calling Write or the Get methods again fails.
            _stream = null;

            _graphics = null;

            _fonts = null;
            _brushes = null;
            _pens = null;
            _images = null;
        }
    }
}
