using Obmevel.Graphics;
using Obmevel.PDF.Atoms;
using Rectangle = Obmevel.Graphics.Rectangle;
using String = System.String;
using Obmevel.Utils.Deflater;
using System;
using System.Collections.Generic;
using System.IO;
using System.Security.Cryptography.X509Certificates;
using Obmevel.TTF;

namespace Obmevel.PDF
{
    internal class Document
    {
        #region Fields
        #region Non-serialized fields
        private Obmevel.TTF.FontManager _ttfm;
        private ObjectCollection _content;
        private int[] _indexes;
        private List<Font> _fonts;
        private Dictionary<Obmevel.Graphics.Font, Font> _fontHash;
        private Dictionary<Obmevel.Graphics.Image, Image> _imageHash;
        private Dictionary<ExtGState, ExtGState> _egStateHash;
        private Dictionary<Tuple<Brush, Matrix>, Pattern> _patternHash;
        private Dictionary<string, URIAction> _uriHash;
        private Bookmark _bookmarks;
        private Catalog _catalog;
        private Signature _signature;
        private Engine _compressor;
        #endregion Non-serialized fields

        #region Serialized fields
        #region Document properties
        #region From manual: 'Table 2.3 : Document open options'
        /// <summary>
        /// The option which a conforming reader should adopt when document is opened.
        /// </summary>
        public DisplayMode DisplayMode { get; set; }
        #endregion From manual: 'Table 2.3 : Document open options'

        /// <summary>
        /// Color space in which images and colors are rendered.
        /// </summary>
        public ColorSpace ColorSpace { get; set; }

        /// <summary>
        /// Collection of permissions which PDF reader must implement.
        /// These permissions are valid only when encryption is enabled.
        /// </summary>
        public Permissions Permissions { get; private set; }

        /// <summary>
        /// Owner password is used when non-conforming PDF reader ignores 'Permissions'.
        /// </summary>
        public string Owner { get; set; }

        /// <summary>
        /// User password is used when you want to share document with selected user only.
        /// </summary>
        public string User { get; set; }

        /// <summary>
        /// The collection of metadata that describes the document.
        /// </summary>
        public Info Info { get; private set; }

        /// <summary>
        /// The collection of pages distributed by parent node.
        /// </summary>
        public PageCollection Pages { get; private set; }

        /// <summary>
        /// Viewer preferences
        /// </summary>
        public ViewerPreferences ViewerPreferences { get; private set; }

        public Engine Compressor
        {
            get
            {
                if (_compressor == null)
                {
                    _compressor = new Engine();
                }
                return _compressor;
            }
        }
        #endregion Document properties

        /// <summary>
        /// Used forward compatibility with old version of PDF.
        /// </summary>
        public bool Partial { get; set; }

        /// <summary>
        /// Indicates whether restricted fonts may be embedded.
        /// This parameter is false as default.
        /// </summary>
        public bool AllowToEmbedRestrictedFonts { get; set; }
        #endregion Serialized fields
        #endregion Fields

        #region Constructor
        /// <summary>
        /// Constructs document with fonts.
        /// </summary>
        /// <param name="ttfm">Font manager</param>
        public Document(Obmevel.TTF.FontManager ttfm)
        {
            _ttfm = ttfm;

            DisplayMode = DisplayMode.Default;

            ColorSpace = ColorSpace.RGB;

            Permissions = new Permissions();

            // Collections
            _content = new ObjectCollection();
            // One running counter per resource kind: 0 fonts, 1 images, 2 graphics states, 3
            // patterns.
            _indexes = new int[5];

            _fonts = new List<Font>(25);
            _fontHash = new Dictionary<Obmevel.Graphics.Font, Font>(100);
            _imageHash = new Dictionary<Obmevel.Graphics.Image, Image>(100);
            _egStateHash = new Dictionary<ExtGState, ExtGState>(100);
            _patternHash = new Dictionary<Tuple<Brush, Matrix>, Pattern>(100);
            _uriHash = new Dictionary<string, URIAction>(100);

            // Initialize standard properties
            Info = new Info();
            Pages = new PageCollection();
            _bookmarks = new Bookmark();
            ViewerPreferences = new ViewerPreferences();
            // The catalog keeps references to these objects. They must be created before it and
            // must not be replaced later.
            _catalog = new Catalog(Pages, _bookmarks, ViewerPreferences);

            // Add main objects to collection
            Add(_catalog);
            Add(Info);
            Add(Pages);
            Add(_bookmarks);
            Add(ViewerPreferences);
        }
        #endregion Constructor

        #region Public members
        /// <summary>
        /// Adds page with standard dimensions (width: 612, height: 792) to the document.
        /// </summary>
        /// <returns>Added page object</returns>
        public Page AddPage()
        {
            // 612 × 792 points is 8.5 × 11 inches at 72 points per inch.
            return AddPage(612f, 792f);
        }

        /// <summary>
        /// Adds page with custom dimensions.
        /// </summary>
        /// <param name="width">Width of page</param>
        /// <param name="height">Height of page</param>
        /// <returns>Added page object</returns>
        public Page AddPage(float width, float height)
        {
            var page = new Page(this, Pages, width, height);
            Pages.Add(page);
            Add(page);

            return page;
        }

        /// <summary>
        /// Adds bookmar to the page.
        /// </summary>
        /// <param name="pageIndex">Index of bookmark's page</param>
        /// <param name="x">Horizontal coordinate in unit of points</param>
        /// <param name="y">Vertical coordinate in unit of points</param>
        /// <param name="title">Bookmark caption</param>
        /// <param name="opened">If true, the bookmark is expanded</param>
        /// <returns>Added bookmark reference</returns>
        public Bookmark AddBookmark(int pageIndex, float x, float y, string title, bool opened)
        {
            return _bookmarks.AddBookmark(pageIndex, x, y, title, opened);
        }

        /// <summary>
        /// Signs document with certificate.
        /// </summary>
        /// <param name="certificate">X.509 certificate</param>
        /// <param name="reason">Reason of signing</param>
        /// <param name="location">Signing location</param>
        /// <param name="contactInfo">Email of certificate owner</param>
        public void Sign(X509Certificate2 certificate, string reason, string location, string contactInfo)
        {
            if (certificate == null)
            {
                throw new ArgumentNullException("certificate");
            }
            // Only the first call takes effect. Later calls with another certificate are ignored.
            if (_signature == null)
            {
                _signature = new Signature(certificate, reason, location, contactInfo);
            }
        }

        /// <summary>
        /// Returns the font.
        /// </summary>
        /// <param name="font">Current reference</param>
        /// <returns>If font is found, this function returns requested object, else it returns new PDF font</returns>
        public Font GetFont(Obmevel.Graphics.Font font)
        {
            if (_fontHash.ContainsKey(font))
            {
                return _fontHash[font];
            }
            Obmevel.TTF.Font f = _ttfm.GetFont(font.Stream);
            // The index is taken before the duplicate check. If a font with the same base name
            // already exists, the index is given back so the numbering stays contiguous.
            var newFont = new Font(++_indexes[0], f);
            newFont.Document = this;
            string basename = newFont.BaseName;
            // Different Graphics fonts that resolve to the same base name share one PDF font. That
            // match is not stored in _fontHash, so later calls repeat this search.
            foreach (Font qfont in _fonts)
            {
                if (basename == qfont.BaseName)
                {
                    _indexes[0]--;
                    return qfont;
                }
            }
            _fonts.Add(newFont);
            _fontHash.Add(font, newFont);
            return newFont;
        }

        /// <summary>
        /// Returns the image.
        /// </summary>
        /// <param name="image">Current reference</param>
        /// <returns>If image source is found, this function returns requested object, else it returns new PDF image</returns>
        public Image GetImage(Obmevel.Graphics.Image image)
        {
            if (_imageHash.ContainsKey(image))
            {
                return _imageHash[image];
            }

            var newImage = new Image(++_indexes[1], image);
            _imageHash.Add(image, newImage);
            Add(newImage);

            return newImage;
        }

        /// <summary>
        /// Gets the graphics status.
        /// </summary>
        /// <param name="strokeOpacity">Stroke opacity</param>
        /// <param name="fillOpacity">Fill opacity</param>
        /// <returns>Stored value or new</returns>
        public ExtGState GetExtGState(float strokeOpacity, float fillOpacity)
        {
            // The state is built with the next index first so it can serve as the lookup key. On a
            // hit the index is returned and the stored instance is reused.
            ExtGState state = new ExtGState(++_indexes[2], strokeOpacity, fillOpacity);
            if (_egStateHash.ContainsKey(state))
            {
                _indexes[2]--;
                return _egStateHash[state];
            }
            _egStateHash.Add(state, state);
            Add(state);

            return state;
        }

        /// <summary>
        /// Patterns are cached per brush and page transform. The page transform in effect is baked
        /// into the matrix, so a brush used again under another transform gets its own pattern.
        /// </summary>
        public Pattern GetPattern(Brush brush, Page page)
        {
            var key = Tuple.Create(brush, page.Graphics.Transformation);
            if (_patternHash.ContainsKey(key))
            {
                return _patternHash[key];
            }

            Pattern pattern = null;
            // Brush types not listed here leave pattern null, and that null is still cached and
            // added.
            switch (brush.Type)
            {
                case BrushType.LinearGradientDirect:
                    var lf = (LinearGradientDirectBrush)brush;

                    // The shading runs along a horizontal line at y = 0 across the brush
                    // rectangle's width. Direction and vertical placement come only from the
                    // pattern matrix.
                    AxialShading a_shading = new AxialShading(new Rectangle(lf.Rectangle.X, 0, lf.Rectangle.Width, 0), lf.Blend.Complete());

                    Matrix a_matrix = new Matrix();
                    // Order matters: the brush transform is applied first, then the page
                    // transform, so the pattern follows the page's current coordinate system.
                    a_matrix.Multiply(lf.Transform, MatrixOrder.Append);
                    a_matrix.Multiply(page.Graphics.Transformation, MatrixOrder.Append);

                    pattern = new ShadingPattern(++_indexes[3], a_shading);
                    pattern.Matrix = a_matrix;
                    break;
                case BrushType.RadialGradientDirect:
                    var rf = (RadialGradientDirectBrush)brush;

                    // An elliptical gradient is drawn as a circle of radius norm that the matrix
                    // then squeezes. For radius (4, 2): norm 4, sx 1, sy 0.5.
                    float norm = Math.Max(rf.Radius.X, rf.Radius.Y);

                    float sx = rf.Radius.X / norm;
                    float sy = rf.Radius.Y / norm;

                    float fx = rf.Focus.X;
                    float fy = rf.Focus.Y;
                    // The focus offset is divided by the scale so that it lands back in place once
                    // it is scaled. With sy 0.5, a focus 1 above the center is placed 2 above,
                    // then scaled to 1.
                    fx = rf.Center.X + (fx - rf.Center.X) / sx;
                    fy = rf.Center.Y + (fy - rf.Center.Y) / sy;

                    Point f_focus = new Point(fx, fy);

                    RadialShading r_shading = new RadialShading(rf.Center, norm, f_focus, rf.Blend.Complete());

                    Matrix r_matrix = new Matrix();
                    // The scaling is done about the gradient center: translate to the origin,
                    // scale, translate back. Then the brush transform and the page transform are
                    // applied.
                    r_matrix.Multiply(new Matrix(1, 0, 0, 1, -rf.Center.X, -rf.Center.Y), MatrixOrder.Append);
                    r_matrix.Multiply(new Matrix(sx, 0, 0, sy, 0, 0), MatrixOrder.Append);
                    r_matrix.Multiply(new Matrix(1, 0, 0, 1, rf.Center.X, rf.Center.Y), MatrixOrder.Append);
                    r_matrix.Multiply(rf.Transform, MatrixOrder.Append);
                    r_matrix.Multiply(page.Graphics.Transformation, MatrixOrder.Append);

                    pattern = new ShadingPattern(++_indexes[3], r_shading);
                    pattern.Matrix = r_matrix;
                    break;
                case BrushType.TextureDirect:
                    var tx = (TextureDirectBrush)brush;

                    Matrix t_matrix = new Matrix();
                    t_matrix.Multiply(tx.Transform, MatrixOrder.Append);
                    t_matrix.Multiply(page.Graphics.Transformation, MatrixOrder.Append);

                    pattern = new TilingPattern(++_indexes[3], tx.Image);
                    pattern.Matrix = t_matrix;
                    break;
            }

            // Add to storage
            _patternHash.Add(key, pattern);

            // Add to document
            Add(pattern);

            return pattern;
        }

        /// <summary>
        /// Returns an clickable field.
        /// </summary>
        /// <param name="reference">Clickable reference</param>
        /// <returns>If field is found, this function returns requested object, else it returns new action</returns>
        public URIAction GetURI(string reference)
        {
            // Each distinct reference string yields exactly one URI action object, shared by every
            // link that uses it.
            if (_uriHash.ContainsKey(reference))
            {
                return _uriHash[reference];
            }

            var uri = new URIAction(reference);
            _uriHash.Add(reference, uri);

            Add(uri);

            return uri;
        }

        /// <summary>
        /// Adds object to the document.
        /// </summary>
        /// <param name="obj">Added object</param>
        public void Add(IObject obj)
        {
            // The id is the position in the content list plus one, so ids are assigned in the
            // order objects are added and must not be changed afterwards.
            obj.Id = _content.Count + 1;
            obj.Document = this;
            _content.Add(obj);

            // The object is notified only after it has an id and a document, so it can add its own
            // dependent objects through this method.
            obj.AddNotify();
        }

        /// <summary>
        /// Generates document as memory stream.
        /// </summary>
        /// <returns>Memory stream of document in PDF format</returns>
        public MemoryStream Generate()
        {
            var stream = new MemoryStream();
            Generate(stream);
            return stream;
        }

        /// <summary>
        /// Generates document as file.
        /// </summary>
        /// <param name="fileName">Path to file where document is located</param>
        public void Generate(string fileName)
        {
            // FileMode.Create overwrites any existing file at this path.
            FileStream stream = new FileStream(fileName, FileMode.Create);
            Generate(stream);
            stream.Close();
        }

        /// <summary>
        /// Generates document as data stream.
        /// </summary>
        /// <param name="stream">Data stream</param>
        public void Generate(System.IO.Stream stream)
        {
            // Font data is embedded before any object is written, because each font's output
            // depends on the glyphs the pages used.
            foreach (Font qfont in _fonts)
            {
                qfont.EmbedData();
            }

            Writer output = null;
            // With a signature the whole file is first built in memory, because the signature is
            // applied to the finished bytes before they are copied to the caller's stream.
            if (_signature != null)
            {
                // The form is added before writing starts so that it gets an object id, an xref
                // entry and a place in the catalog.
                AcroForm form = new AcroForm(_signature);
                Add(form);
                _catalog.AcroForm = form;

                output = new Writer(new MemoryStream());
            }
            else
            {
                output = new Writer(stream);
            }
            Encrypt encrypt = null;
            Encryptor encryptor = null;
            // Encryption turns on if either password is set, even an empty one, or if any
            // permission is restricted.
            if (Owner != null || User != null || Permissions.Restricted())
            {
                encrypt = new Encrypt(Owner, User);
                encryptor = new Encryptor(this);

                // The encryption dictionary is added to the content like any other object, so it
                // is written in the body and can be referenced from the trailer.
                Add(encrypt);
                encrypt.CreateKeys(encryptor);
                output.Encryptor = encryptor;
            }

            #region Document section
            List<XRef> cross_ref = new List<XRef>();
            // The header is followed by LF only. Offsets in the xref count these bytes exactly.
            output.Write("%PDF-1.7");
            output.Write((byte)10);
            // Comment to telling reader that data is in binary format (raw "binary" data)
            output.Write("%");
            // All four bytes are above 127, which tells transfer tools and readers to treat the
            // file as binary rather than text.
            output.Write((byte)0xE2);
            output.Write((byte)0xE3);
            output.Write((byte)0xCF);
            output.Write((byte)0xD3);
            output.Write((byte)10);
            // Writting comments
            string comments = "% Created with Obmevel Report Writer 10.1.157";
            string line = "%" + new String('-', comments.Length);
            output.Write(line);
            output.Write((byte)10);
            output.Write(comments);
            output.Write((byte)10);
            output.Write(line);
            output.Write((byte)10);

            // Begin writing.

            int offset = output.Counter;
            // Entry 0 is the head of the free list with generation 65535. This is why object ids
            // start at 1 and line up with their index in this list.
            cross_ref.Add(new XRef(0, 65535));
            foreach (IObject obj in _content)
            {
                if (encryptor != null)
                {
                    // The key is recomputed per object id before that object is written, so
                    // strings and streams are encrypted with the key for their own object.
                    encryptor.UpdateKey(obj.Id);
                }

                cross_ref.Add(new XRef(offset, 0));
                obj.Write(output);
                // After the loop this holds the byte position where "xref" begins, which startxref
                // writes at the end.
                offset = output.Counter;
            }
            #endregion Document section

            #region Cross-reference
            output.Write("xref");
            output.Write((byte)10);
            output.Write("0 ");
            // The count includes the free entry 0, so it is the number of objects plus one. /Size
            // below repeats the same value.
            output.Write(cross_ref.Count);
            output.Write((byte)10);
            foreach (XRef reference in cross_ref)
            {
                output.Write(reference.ResourceName());
                output.Write((byte)10);
            }
            #endregion Cross-reference

            #region Trailer
            output.Write("trailer");
            output.Write((byte)10);
            output.Write("<<");
            output.Write((byte)10);

            output.Write("/Size ");
            output.Write(cross_ref.Count);
            output.Write((byte)10);

            output.Write("/Root ");
            Reference root_ref = new Reference(_catalog);
            root_ref.Write(output);
            output.Write((byte)10);

            output.Write("/Info ");
            Reference info_ref = new Reference(Info);
            info_ref.Write(output);
            output.Write((byte)10);

            if (encrypt != null)
            {
                output.Write("/Encrypt ");
                Reference encrpyt_ref = new Reference(encrypt);
                encrpyt_ref.Write(output);
                output.Write((byte)10);
            }

            output.Write(">>");
            output.Write((byte)10);
            #endregion Trailer

            // Finish writing
            output.Write("startxref");
            output.Write((byte)10);
            output.Write(offset);
            output.Write((byte)10);
            output.Write("%%EOF");

            if (_signature != null)
            {
                // Apply works on the complete file in the writer's memory stream, which is why
                // that stream can be cast to MemoryStream here.
                _signature.Apply(output);
                MemoryStream ms = (MemoryStream)output.Stream;
                byte[] buffer = ms.ToArray();
                stream.Write(buffer, 0, buffer.Length);
            }

            // Every collection is released after writing, so a Document can be generated only
            // once.
            _content = null;

            _fonts = null;
            _fontHash = null;
            _imageHash = null;
            _egStateHash = null;
            _patternHash = null;
            _uriHash = null;

            _catalog = null;
            Info = null;
            Pages = null;
            _bookmarks = null;
            ViewerPreferences = null;
            _compressor = null;
            _signature = null;
        }
        #endregion Public members
    }
}
