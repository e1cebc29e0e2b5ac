/*
 * Builds a PDF file from pages, fonts, images, graphics states, patterns and links, then writes it
 * to a stream in one pass. Every indirect object goes through Add, which numbers it by its
 * position in the content list. The Get methods reuse one object per distinct input, so shared
 * resources are written once. Generate flushes page graphics and embeds font data. It sets up
 * encryption when passwords or restrictions call for it, writes each object while recording its
 * byte offset, and ends with the cross-reference table and trailer. Afterwards the collections are
 * released.
 */
using System.IO;
using System.Collections.Generic;
using Obmevel.Sparkle.Graphics;
using Obmevel.Sparkle.Utils.Deflater;

namespace Obmevel.Sparkle.PDF
{
    public class Document
    {
        private DisplayMode _displayMode;
        private ColorSpace _colorSpace;
        private Permissions _permissions;
        private string _owner;
        private string _user;

        /// <summary>
        /// Every indirect object in write order; an object's position plus one is its Id, and the
        /// cross-reference table depends on that.
        /// </summary>
        private ObjectCollection _content;

        /// <summary>
        /// Running counters that number resources by kind: slot 0 for fonts, 1 for images, 2 for
        /// ExtGStates and 3 for patterns.
        /// </summary>
        private int[] _indexes;
        private List<Font> _fonts;
        /// <summary>
        /// These maps hand back one PDF object per distinct input; lookups use the keys' own
        /// equality, so inputs that compare equal share an object.
        /// </summary>
        private Dictionary<Graphics.Font, Font> _fontHash;
        private Dictionary<Graphics.Image, Image> _imageHash;
        private Dictionary<ExtGState, ExtGState> _egStateHash;
        private Dictionary<System.Tuple<Brush, Graphics.Matrix>, Pattern> _patternHash;
        private Dictionary<string, URIAction> _uriHash;

        private Info _info;
        private PageCollection _pages;
        private Bookmark _bookmarks;
        private ViewerPreferences _vp;
        private Catalog _catalog;

        private Engine _compressor;

        private bool _allowToEmbedRestrictedFonts;

        public Document()
        {
            _displayMode = PDF.DisplayMode.Default;
            _colorSpace = PDF.ColorSpace.RGB;
            _permissions = new Permissions();
            _content = new ObjectCollection();

            _indexes = new int[5];
            _fonts = new List<Font>(25);
            _fontHash = new Dictionary<Graphics.Font, Font>(100);
            _imageHash = new Dictionary<Graphics.Image, Image>(100);
            _egStateHash = new Dictionary<ExtGState, ExtGState>(100);
            _patternHash = new Dictionary<System.Tuple<Brush, Graphics.Matrix>, Pattern>(100);
            _uriHash = new Dictionary<string, URIAction>(100);

            _info = new Info();
            _pages = new PageCollection();
            _bookmarks = new Bookmark();
            _vp = new ViewerPreferences();

            _catalog = new Catalog(_pages, _bookmarks, _vp);

            // Added first so the catalog gets Id 1, then info 2, pages 3, bookmarks 4 and viewer
            // preferences 5; pages and resources follow in the order they are requested.
            Add(_catalog);
            Add(_info);
            Add(_pages);
            Add(_bookmarks);
            Add(_vp);
        }

        public DisplayMode DisplayMode
        {
            get
            {
                return _displayMode;
            }
            set
            {
                _displayMode = value;
            }
        }

        public ColorSpace ColorSpace
        {
            get
            {
                return _colorSpace;
            }
            set
            {
                _colorSpace = value;
            }
        }

        public IPermissions Permissions
        {
            get
            {
                return _permissions;
            }
        }

        public string Owner
        {
            get
            {
                return _owner;
            }
            set
            {
                _owner = value;
            }
        }

        public string User
        {
            get
            {
                return _user;
            }
            set
            {
                _user = value;
            }
        }

        public IInfo Info
        {
            get
            {
                return _info;
            }
        }

        public IPageCollection Pages
        {
            get
            {
                return _pages;
            }
        }

        public IViewerPreferences ViewerPreferences
        {
            get
            {
                return _vp;
            }
        }

        internal Engine Compressor
        {
            get
            {
                // Created on first use and kept until Generate releases it.
                if (_compressor == null)
                {
                    _compressor = new Engine();
                }

                return _compressor;
            }
        }

        public bool AllowToEmbedRestrictedFonts
        {
            get
            {
                return _allowToEmbedRestrictedFonts;
            }
            set
            {
                _allowToEmbedRestrictedFonts = value;
            }
        }

        public IPage AddPage()
        {
            // 612 by 792 points is 8.5 by 11 inches at 72 points per inch.
            return AddPage(612.0f, 792.0f);
        }

        public IPage AddPage(float width, float height)
        {
            Page page = new Page(this, _pages, width, height);
            _pages.Add(page);
            Add(page);
            return page;
        }

        public IBookmark AddBookmark(int pageIndex, float x, float y, string title, bool opened)
        {
            return _bookmarks.AddBookmark(pageIndex, x, y, title, opened);
        }

        internal Font GetFont(Graphics.Font font)
        {
            if (_fontHash.ContainsKey(font))
            {
                return _fontHash[font];
            }
            else
            {
                // The counter advances before the name check. When a font with the same Name is
                // already listed, that listed Font is returned, and this Graphics.Font is not
                // entered in _fontHash, so a later request for it runs the check again. Fonts are
                // kept in _fonts here rather than passed to Add.
                Font res = new Font(++_indexes[0], font.Stream);
                res.Document = this;
                string newName = res.Name;
                foreach (Font f in _fonts)
                {
                    if (newName == f.Name)
                    {
                        return f;
                    }
                }
                _fonts.Add(res);
                _fontHash.Add(font, res);
                return res;
            }
        }

        internal Image GetImage(Graphics.Image image)
        {
            if (_imageHash.ContainsKey(image))
            {
                return _imageHash[image];
            }
            else
            {
                Image res = new Image(++_indexes[1], image);
                _imageHash.Add(image, res);
                Add(res);
                return res;
            }
        }

        internal ExtGState GetExtGState(float strokeOpacity, float fillOpacity)
        {
            // The candidate is built first so its equality can be tested against earlier states.
            // On a hit the counter is stepped back, which keeps numbering consecutive. A first
            // (0.5, 0.5) gets 1, a repeat returns that object and leaves the counter at 1, and the
            // next distinct pair gets 2.
            ExtGState res = new ExtGState(++_indexes[2], strokeOpacity, fillOpacity);
            if (_egStateHash.ContainsKey(res))
            {
                --_indexes[2];
                return _egStateHash[res];
            }
            else
            {
                _egStateHash.Add(res, res);
                Add(res);
                return res;
            }
        }

        /// <summary>
        /// Returns one pattern per brush instance and page transformation. The page's current
        /// transformation is folded into the pattern matrix, so a brush used again under another
        /// transformation gets its own pattern.
        /// </summary>
        internal Pattern GetPattern(Brush brush, Page page)
        {
            var key = System.Tuple.Create(brush, page.Graphics.Transformation);
            if (_patternHash.ContainsKey(key))
            {
                return _patternHash[key];
            }

            Pattern res = null;
            switch (brush.Type)
            {
                case BrushType.LinearGradientDirect:
                    LinearGradientDirectBrush lgDBrush = (LinearGradientDirectBrush)brush;
                    // Only the X and Width of the brush rectangle are kept, with Y and height
                    // zero, so the shading axis runs along x; the brush transform and then the
                    // page transformation are appended to place it.
                    Rectangle rect = new Rectangle(lgDBrush.Rectangle.X, 0, lgDBrush.Rectangle.Width, 0);
                    AxialShading axial = new AxialShading(rect, lgDBrush.Blend.Complete());
                    Graphics.Matrix matrix = new Graphics.Matrix();
                    matrix.Multiply(lgDBrush.Transform, MatrixOrder.Append);
                    matrix.Multiply(page.Graphics.Transformation, MatrixOrder.Append);
                    res = new ShadingPattern(++_indexes[3], axial);
                    res.Matrix = matrix;
                    break;
                case BrushType.RadialGradientDirect:
                    RadialGradientDirectBrush rgDBrush = (RadialGradientDirectBrush)brush;
                    // The gradient is built as a circle of the larger radius and squeezed into an
                    // ellipse by scaling about the center with dx and dy, both at most 1. The
                    // focus offset is divided by the same factors first, so the scaling puts it
                    // back where the brush has it. For example, radius (50, 25), center (100, 100)
                    // and focus (100, 110) give radius 50, dy 0.5 and fy 120, which the 0.5 scale
                    // maps back to 110.
                    float radius = System.Math.Max(rgDBrush.Radius.X, rgDBrush.Radius.Y);
                    float dx = rgDBrush.Radius.X / radius;
                    float dy = rgDBrush.Radius.Y / radius;
                    float fx = rgDBrush.Focus.X;
                    float fy = rgDBrush.Focus.Y;
                    fx = rgDBrush.Center.X + ((fx - rgDBrush.Center.X) / dx);
                    fy = rgDBrush.Center.Y + ((fy - rgDBrush.Center.Y) / dy);
                    Point focusLoc = new Point(fx, fy);
                    RadialShading radial = new RadialShading(rgDBrush.Center, radius, focusLoc, rgDBrush.Blend.Complete());
                    Graphics.Matrix rgDMatrix = new Graphics.Matrix();
                    // The steps are: translate the center to the origin, scale by dx and dy,
                    // translate back, then append the brush transform and the page transformation.
                    rgDMatrix.Multiply(new Graphics.Matrix(1.0f, 0, 0, 1.0f, -rgDBrush.Center.X, -rgDBrush.Center.Y), MatrixOrder.Append);
                    rgDMatrix.Multiply(new Graphics.Matrix(dx, 0, 0, dy, 0, 0), MatrixOrder.Append);
                    rgDMatrix.Multiply(new Graphics.Matrix(1.0f, 0, 0, 1.0f, rgDBrush.Center.X, rgDBrush.Center.Y), MatrixOrder.Append);
                    rgDMatrix.Multiply(rgDBrush.Transform, MatrixOrder.Append);
                    rgDMatrix.Multiply(page.Graphics.Transformation, MatrixOrder.Append);
                    res = new ShadingPattern(++_indexes[3], radial);
                    res.Matrix = rgDMatrix;
                    break;
                case BrushType.TextureDirect:
                    TextureDirectBrush tDBrush = (TextureDirectBrush)brush;
                    Graphics.Matrix tDMatrix = new Graphics.Matrix();
                    tDMatrix.Multiply(tDBrush.Transform, MatrixOrder.Append);
                    tDMatrix.Multiply(page.Graphics.Transformation, MatrixOrder.Append);
                    // Texture brushes become tiling patterns of the brush image, placed by the
                    // brush transform followed by the page transformation.
                    res = new TilingPattern(++_indexes[3], tDBrush.Image);
                    res.Matrix = tDMatrix;
                    break;
            }
            // Cached under the brush and transformation pair and added as an object, so a later
            // request with an equal key returns this pattern.
            _patternHash.Add(key, res);
            Add(res);
            return res;
        }

        internal URIAction GetURI(string reference)
        {
            // Each distinct reference string yields one URIAction and one object Id, however many
            // links use it.
            if (_uriHash.ContainsKey(reference))
            {
                return _uriHash[reference];
            }
            else
            {
                URIAction res = new URIAction(reference);
                _uriHash.Add(reference, res);
                Add(res);
                return res;
            }
        }

        internal void Add(IObject obj)
        {
            // Ids start at 1 and follow insertion order, matching the object's later slot in the
            // cross-reference table. AddNotify runs only after Id, Document and list membership
            // are all set.
            obj.Id = _content.Count + 1;
            obj.Document = this;
            _content.Add(obj);
            obj.AddNotify();
        }

        public MemoryStream Generate()
        {
            MemoryStream stream = new MemoryStream();
            Generate(stream);
            return stream;
        }

        public void Generate(System.IO.Stream stream)
        {
            // Page content is flushed and font data embedded before the writer exists and before
            // any object is written, so whatever these steps change is in place when the object
            // loop runs.
            foreach (Page page in _pages)
            {
                page.Graphics.Flush();
            }
            foreach (Font font in _fonts)
            {
                font.EmbedData();
            }

            Writer writer = new Writer(stream);

            Encrypt enc = null;
            Encryptor encryptor = null;
            // Either password, or restricted permissions, switches encryption on. The Encrypt
            // object is added like any other, so it receives the next Id and is written in the
            // loop. CreateKeys runs before the writer is given the encryptor.
            if ((_owner != null) || (_user != null) || _permissions.Restricted())
            {
                enc = new Encrypt(_owner, _user);
                encryptor = new Encryptor(this);
                Add(enc);
                enc.CreateKeys(encryptor);
                writer.Encryptor = encryptor;
            }

            List<XRef> xreftable = new List<XRef>();

            // The second line is a comment holding four bytes above 127, the usual PDF marker that
            // the file contains binary data.
            writer.Write("%PDF-1.7");
            writer.Write((byte)10);
            writer.Write("%");
            writer.Write((byte)226);
            writer.Write((byte)227);
            writer.Write((byte)207);
            writer.Write((byte)211);
            writer.Write((byte)10);

            string comment = "Obmevel PDF Sparkle 2.0.52";
            comment = "% Created with " + comment;
            // Each rule line is a percent sign plus one dash per banner character, so it runs one
            // character past the banner.
            string line = "%" + new string('-', comment.Length);
            writer.Write(line);
            writer.Write((byte)10);
            writer.Write(comment);
            writer.Write((byte)10);
            writer.Write(line);
            writer.Write((byte)10);

            // Offsets are taken from writer.Counter. Each object's entry records where that
            // object's text begins, and after the loop offset holds the position of the xref
            // keyword, which startxref reports.
            int offset = writer.Counter;

            // Entry 0 is the free head, so the table has one entry more than there are objects:
            // five objects give "0 6" and /Size 6.
            xreftable.Add(new XRef(0, 65535));
            foreach (IObject obj in _content)
            {
                if (encryptor != null)
                {
                    // The encryptor's key is updated with each object's Id before that object is
                    // written.
                    encryptor.UpdateKey(obj.Id);
                }
                // Entries are added in _content order, which is Id order because Add numbers
                // objects by position; the table lines up with the Ids only while that holds.
                xreftable.Add(new XRef(offset, 0));
                obj.Write(writer);
                offset = writer.Counter;
            }

            writer.Write("xref");
            writer.Write((byte)10);
            writer.Write("0 ");
            writer.Write(xreftable.Count);
            writer.Write((byte)10);
            foreach (XRef xref in xreftable)
            {
                writer.Write(xref.ResourceName());
                writer.Write((byte)10);
            }

            writer.Write("trailer");
            writer.Write((byte)10);
            writer.Write("<<");
            writer.Write((byte)10);
            writer.Write("/Size ");
            writer.Write(xreftable.Count);
            writer.Write((byte)10);
            writer.Write("/Root ");
            PDF.Atoms.Reference objRef = new PDF.Atoms.Reference(_catalog);
            objRef.Write(writer);
            writer.Write((byte)10);
            writer.Write("/Info ");
            objRef = new PDF.Atoms.Reference(_info);
            objRef.Write(writer);
            writer.Write((byte)10);
            if (enc != null)
            {
                writer.Write("/Encrypt ");
                objRef = new PDF.Atoms.Reference(enc);
                objRef.Write(writer);
                writer.Write((byte)10);
            }
            writer.Write(">>");
            writer.Write((byte)10);
            writer.Write("startxref");
            writer.Write((byte)10);
            writer.Write(offset);
            writer.Write((byte)10);
            writer.Write("%%EOF");

            // The collections are released after writing, so a second Generate, a later AddPage or
            // any Get call fails on the null fields.
            _content = null;
            _fonts = null;
            _fontHash = null;
            _imageHash = null;
            _egStateHash = null;
            _patternHash = null;
            _uriHash = null;
            _catalog = null;
            _info = null;
            _pages = null;
            _bookmarks = null;
            _vp = null;

            _compressor = null;
        }
    }
}
