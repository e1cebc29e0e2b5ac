/*
 * Represents one page. It holds the page's content stream, an IGraphics surface bound to the page,
 * its link annotations, and sets of the document-level fonts, images, graphics states and patterns
 * it uses. The Get methods ask the document for a shared object and record it on this page, so
 * Write lists only what the page actually used in its Resources dictionary. Fonts and images also
 * switch on ProcSet flags. AddNotify registers the content stream with the document. Write drops
 * the page's hold on that stream, so all drawing has to be finished before the page is written.
 */
using System;
using Obmevel.Graphics;
using Obmevel.PDF.Atoms;
using Obmevel.Utils;

namespace Obmevel.PDF
{
    internal class Page : Object
    {
        private PageCollection _parent;
        private float _width;
        private float _height;
        private Stream _stream;
        private Procset _procset;
        private AnnotCollection _annots;
        private Graphics _graphics;
        private HashSet<Font> _fonts;
        private HashSet<Image> _images;
        private HashSet<ExtGState> _egStates;
        private HashSet<Pattern> _patterns;

        /// <summary>
        /// The annotation made most recently. Only this one is tried for merging, so a new
        /// rectangle can join only the annotation directly before it.
        /// </summary>
        private Annot _annot;

        public Page(Document document, PageCollection parent, float width, float height)
        {
            _document = document;
            _parent = parent;
            _width = width;
            _height = height;
            _stream = new Stream();
            _procset = new Procset();
            _annots = new AnnotCollection();
            _fonts = new HashSet<Font>();
            _images = new HashSet<Image>();
            _egStates = new HashSet<ExtGState>();
            _patterns = new HashSet<Pattern>();
            // The graphics object is given this page so that its drawing calls can reach the
            // stream and the Get methods here.
            _graphics = new Graphics(this);
        }

        public float Width
        {
            get { return _width; }
        }

        public float Height
        {
            get { return _height; }
        }

        public Stream Stream
        {
            get { return _stream; }
        }

        public IGraphics Graphics
        {
            get { return _graphics; }
        }

        /// <summary>
        /// The content stream is a separate indirect object, so it is added to the document at the
        /// point the page itself is added.
        /// </summary>
        public override void AddNotify()
        {
            _document.Add(_stream);
        }

        public void AddAnnot(Obmevel.Graphics.Rectangle rectangle, Action action)
        {
            // If the last annotation can take this rectangle and action through TryMerge, nothing
            // new is created. Otherwise a fresh annotation becomes the merge target and is
            // registered both here and in the document.
            if (_annot == null || !_annot.TryMerge(rectangle, action))
            {
                _annot = new Annot(rectangle, action);
                _annots.Add(_annot);
                _document.Add(_annot);
            }
        }

        public Font GetFont(Obmevel.Graphics.Font font)
        {
            var result = _document.GetFont(font);
            // The document returns one shared object for each font. The set keeps the page's Font
            // resources free of duplicates, and the first use turns on the Text procedure set.
            if (!_fonts.Contains(result))
            {
                _fonts.Add(result);
                _procset.Text = true;
            }
            return result;
        }

        public Image GetImage(Obmevel.Graphics.Image image)
        {
            var result = _document.GetImage(image);
            if (!_images.Contains(result))
            {
                _images.Add(result);
                // The first image drawn on this page turns on the ImageC procedure set.
                _procset.ImageC = true;
            }
            return result;
        }

        public ExtGState GetExtGState(float strokeOpacity, float fillOpacity)
        {
            var result = _document.GetExtGState(strokeOpacity, fillOpacity);
            if (!_egStates.Contains(result))
            {
                _egStates.Add(result);
            }
            return result;
        }

        public Pattern GetPattern(Obmevel.Graphics.Brush brush)
        {
            var result = _document.GetPattern(brush, this);
            if (!_patterns.Contains(result))
            {
                _patterns.Add(result);
            }
            return result;
        }

        public override void Write(Writer writer)
        {
            writer.Write(_id);
            writer.Write(" 0 obj");
            writer.Write((byte)0x0A);

            var dictionary = new PDF.Atoms.Dictionary { WrapBound = 0x01 };
            dictionary.Add(new Name("Type"), new Name("Page"));
            dictionary.Add(new Name("Parent"), new Reference(_parent));
            dictionary.Add(new Name("MediaBox"), new Obmevel.PDF.Atoms.Rectangle(0f, 0f, _width, _height));

            // A Resources dictionary is written only if the page used at least one resource. When
            // only graphics states or patterns were used, ProcSet is written as an empty array.
            if (_fonts.Count > 0 || _images.Count > 0 || _egStates.Count > 0 || _patterns.Count > 0)
            {
                var resources = new PDF.Atoms.Dictionary { WrapBound = 0x01 };
                var procset = new PDF.Atoms.Array();
                if (_procset.Text)
                {
                    procset.Add(new Name("Text"));
                }
                if (_procset.ImageC)
                {
                    procset.Add(new Name("ImageC"));
                }
                resources.Add(new Name("ProcSet"), procset);

                if (_fonts.Count > 0)
                {
                    var fonts = new PDF.Atoms.Dictionary { WrapBound = 0x10 };
                    foreach (var font in _fonts.Items)
                    {
                        // One font can have several references. Each is listed under its own name
                        // from ResourceName(fontIndex); for example, two references get indices 0
                        // and 1.
                        var fontIndex = 0;
                        foreach (var reference in font.References)
                        {
                            fonts.Add(new Name(font.ResourceName(fontIndex)), new Reference(reference));
                            fontIndex++;
                        }
                    }
                    resources.Add(new Name("Font"), fonts);
                }

                if (_images.Count > 0)
                {
                    var images = new PDF.Atoms.Dictionary { WrapBound = 0x10 };
                    foreach (var image in _images.Items)
                    {
                        images.Add(new Name(image.ResourceName()), new Reference(image));
                    }
                    resources.Add(new Name("XObject"), images);
                }

                if (_egStates.Count > 0)
                {
                    var egStates = new PDF.Atoms.Dictionary { WrapBound = 0x10 };
                    foreach (var egState in _egStates.Items)
                    {
                        egStates.Add(new Name(egState.ResourceName()), new Reference(egState));
                    }
                    resources.Add(new Name("ExtGState"), egStates);
                }

                if (_patterns.Count > 0)
                {
                    var patterns = new PDF.Atoms.Dictionary { WrapBound = 0x10 };
                    foreach (var pattern in _patterns.Items)
                    {
                        patterns.Add(new Name(pattern.ResourceName()), new Reference(pattern));
                    }
                    resources.Add(new Name("Pattern"), patterns);
                }
                dictionary.Add(new Name("Resources"), resources);
            }
            dictionary.Add(new Name("Contents"), new Reference(_stream));
            // Once the page is written it no longer holds the stream, and the Stream property
            // returns null from then on.
            _stream = null;

            // Every page gets a transparency group in DeviceRGB, whether or not it used any
            // opacity.
            var group = new PDF.Atoms.Dictionary { WrapBound = 0x01 };
            group.Add(new Name("Type"), new Name("Group"));
            group.Add(new Name("S"), new Name("Transparency"));
            group.Add(new Name("CS"), new Name("DeviceRGB"));
            dictionary.Add(new Name("Group"), group);

            // Annotations are listed in the order they were created.
            if (_annots.Count > 0)
            {
                var list = new PDF.Atoms.Array();
                foreach (var annot in _annots)
                {
                    list.Add(new Reference(annot));
                }
                dictionary.Add(new Name("Annots"), list);
            }

            dictionary.Write(writer);
            writer.Write((byte)0x0A);
            writer.Write("endobj");
            writer.Write((byte)0x0A);
        }

        /// <summary>
        /// Procedure-set flags raised by GetFont and GetImage and read by Write.
        /// </summary>
        private struct Procset
        {
            public bool Text;
            public bool ImageC;
        }
    }
}
