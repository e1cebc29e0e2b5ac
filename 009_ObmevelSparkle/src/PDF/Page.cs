/*
 * Represents one page of a PDF document and writes it as a page object. The page owns its content
 * stream, its annotation list and sets of the fonts, images, graphics states and patterns it uses.
 * Each Get* method obtains the resource from the owning document, which shares it across pages,
 * and records it in the page's own set. Write then builds the page dictionary from those sets, the
 * parent collection, the media box, the content stream and any annotations.
 */
using System;
using Obmevel.Sparkle.Graphics;
using Obmevel.Sparkle.PDF.Atoms;
using Obmevel.Sparkle.Utils;

namespace Obmevel.Sparkle.PDF
{
    internal class Page : Object, IPage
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
        /// Most recently created annotation; AddAnnot only ever tries to merge into this one, never
        /// into earlier entries of _annots.
        /// </summary>
        private Annot _annot;

        /// <summary>
        /// The document goes into the inherited _document field, which every resource lookup and
        /// AddNotify rely on. Graphics is created last, so the stream, sets and procset flags
        /// already exist when it receives this page.
        /// </summary>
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
        /// Registers the content stream with the document as a separate object, so the Contents
        /// reference written by Write points at an object the document holds.
        /// </summary>
        public override void AddNotify()
        {
            _document.Add(_stream);
        }

        /// <summary>
        /// If the last annotation accepts the rectangle and action through TryMerge, nothing new is
        /// made. Otherwise a new Annot becomes the merge target and is added both to this page's
        /// list and to the document. For example, three calls where only the second merges yield
        /// two Annots.
        /// </summary>
        public void AddAnnot(Obmevel.Sparkle.Graphics.Rectangle rectangle, Action action)
        {
            if (_annot == null || !_annot.TryMerge(rectangle, action))
            {
                _annot = new Annot(rectangle, action);
                _annots.Add(_annot);
                _document.Add(_annot);
            }
        }

        #region Resources

        /// <summary>
        /// The document returns its shared font object. The page adds it to its own set only on
        /// first use and marks the Text procedure set then, so repeated calls for the same font
        /// change nothing here.
        /// </summary>
        public Font GetFont(Obmevel.Sparkle.Graphics.Font font)
        {
            Font fnt = _document.GetFont(font);

            if (!_fonts.Contains(fnt))
            {
                _fonts.Add(fnt);
                _procset.Text = true;
            }

            return fnt;
        }

        /// <summary>
        /// Same as GetFont, but marks the ImageC procedure set on first use of an image.
        /// </summary>
        public Image GetImage(Obmevel.Sparkle.Graphics.Image image)
        {
            Image img = _document.GetImage(image);

            if (!_images.Contains(img))
            {
                _images.Add(img);
                _procset.ImageC = true;
            }

            return img;
        }

        public ExtGState GetExtGState(float strokeOpacity, float fillOpacity)
        {
            ExtGState egs = _document.GetExtGState(strokeOpacity, fillOpacity);

            if (!_egStates.Contains(egs))
            {
                _egStates.Add(egs);
            }

            return egs;
        }

        /// <summary>
        /// Unlike the other lookups, this one passes the page itself to the document along with the
        /// brush.
        /// </summary>
        public Pattern GetPattern(Obmevel.Sparkle.Graphics.Brush brush)
        {
            Pattern p = _document.GetPattern(brush, this);

            if (!_patterns.Contains(p))
            {
                _patterns.Add(p);
            }

            return p;
        }

        #endregion

        /// <summary>
        /// Emits the page as an indirect object: id, ' 0 obj', line feed, the dictionary, line
        /// feed, 'endobj', line feed.
        /// </summary>
        public override void Write(Writer writer)
        {
            writer.Write(_id);
            writer.Write(" 0 obj");
            writer.Write((byte)0x0A);
            {
                Dictionary page = new Dictionary();
                page.WrapBound = 0x01;
                page.Add(new Name("Type"), new Name("Page"));
                page.Add(new Name("Parent"), new Atoms.Reference(_parent));
                page.Add(new Name("MediaBox"), new Atoms.Rectangle(0.0F, 0.0F, _width, _height));

                // Resources is left out when the page uses no font, image, graphics state or
                // pattern. When only graphics states or patterns are used, ProcSet is written as
                // an empty array.
                if (_fonts.Count > 0 || _images.Count > 0 || _egStates.Count > 0 || _patterns.Count > 0)
                {
                    Dictionary resources = new Dictionary();
                    resources.WrapBound = 0x01;

                    Atoms.Array procset = new Atoms.Array();
                    
                    if (_procset.Text)
                    {
                        procset.Add(new Name("Text"));
                    }

                    if (_procset.ImageC)
                    {
                        procset.Add(new Name("ImageC"));
                    }

                    resources.Add(new Name("ProcSet"), procset);

                    int n;
                    if (_fonts.Count > 0)
                    {
                        Dictionary fonts = new Dictionary();
                        fonts.WrapBound = 0x10;

                        foreach (Font fnt in _fonts.Items)
                        {
                            // n restarts at zero for each font, so a font with several references
                            // gets one resource name per reference: ResourceName(0),
                            // ResourceName(1) and so on.
                            n = 0;
                            foreach (FontReference fr in fnt.References)
                            {
                                fonts.Add(new Name(fnt.ResourceName(n)), new Atoms.Reference(fr));

                                n++;
                            }
                        }

                        resources.Add(new Name("Font"), fonts);
                    }

                    if (_images.Count > 0)
                    {
                        Dictionary imgs = new Dictionary();
                        imgs.WrapBound = 0x10;

                        foreach (Image img in _images.Items)
                        {
                            imgs.Add(new Name(img.ResourceName()), new Atoms.Reference(img));
                        }

                        resources.Add(new Name("XObject"), imgs);
                    }

                    if (_egStates.Count > 0)
                    {
                        Dictionary egss = new Dictionary();
                        egss.WrapBound = 0x10;

                        foreach (ExtGState egs in _egStates.Items)
                        {
                            egss.Add(new Name(egs.ResourceName()), new Atoms.Reference(egs));
                        }

                        resources.Add(new Name("ExtGState"), egss);
                    }

                    if (_patterns.Count > 0)
                    {
                        Dictionary patterns = new Dictionary();
                        patterns.WrapBound = 0x10;

                        foreach (Pattern pattern in _patterns.Items)
                        {
                            patterns.Add(new Name(pattern.ResourceName()), new Atoms.Reference(pattern));
                        }

                        resources.Add(new Name("Pattern"), patterns);
                    }

                    page.Add(new Name("Resources"), resources);
                }

                page.Add(new Name("Contents"), new Atoms.Reference(_stream));
                // After referencing the content stream, the page drops its handle to it, so the
                // Stream property returns null from here on.
                _stream = null;

                if (_annots.Count > 0)
                {
                    Atoms.Array annots = new Atoms.Array();

                    foreach (Annot annot in _annots)
                    {
                        annots.Add(new Atoms.Reference(annot));
                    }

                    page.Add(new Name("Annots"), annots);
                }

                page.Write(writer);
                writer.Write((byte)0x0A);
            }
            writer.Write("endobj");
            writer.Write((byte)0x0A);
        }

        /************************************************/

        private struct Procset
        {
            /// <summary>
            /// Flags set by GetFont and GetImage and read by Write to decide which names go into
            /// ProcSet.
            /// </summary>
            public bool Text;
            public bool ImageC;
        }
    }
}
