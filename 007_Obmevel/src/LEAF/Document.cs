/*
 * Collects pages, bookmarks and document info and writes them into a single binary output. Fonts,
 * brushes, pens and images from the graphics layer are mapped to output records through one
 * dictionary per kind. Each new record takes the next number from a shared counter array, so a
 * mapped graphics object keeps resolving to the same record. Generate builds the header, info,
 * bookmark tree and every page in a memory buffer, adds a terminator and copies the buffer to the
 * target. It then drops its collections, so a Document can be generated only once.
 */
using System;
using System.Collections.Generic;
using System.IO;
using Obmevel.Utils;
using Obmevel.Utils.Deflater;
using Obmevel.TTF;
using Graphics = Obmevel.Graphics;

namespace Obmevel.LEAF
{
    internal class Document
    {
        #region Fields

        #region Managers

        private FontManager _ttfm;

        #endregion

        #region Indexes

        /// <summary>
        /// One running counter per resource kind, in the order the constructor comment lists.
        /// Counters are pre-incremented, so the first resource of each kind gets index 1 and 0 is
        /// never handed out.
        /// </summary>
        private int[] _indexes;

        #endregion

        #region Font

        private List<Font> _fonts;
        private Dictionary<Obmevel.Graphics.Font, Font> _fontHash;

        #endregion

        #region Brush

        private Dictionary<Obmevel.Graphics.Brush, Brush> _brushHash;

        #endregion

        #region Pen

        private Dictionary<Obmevel.Graphics.Pen, Pen> _penHash;

        #endregion

        #region Image

        private Dictionary<Obmevel.Graphics.Image, Image> _imageHash;

        #endregion

        #region Common

        private Info _info;
        /// <summary>
        /// Root node whose own fields are never written; only its children are written as the
        /// document's bookmarks.
        /// </summary>
        private Bookmark _bookmarks;
        private PageCollection _pages;
        private Engine _compressor;

        private bool _partial;
        private bool _allowToEmbedRestrictedFonts;

        #endregion

        #endregion

        #region Constructor

        public Document(FontManager ttfm)
        {
            _ttfm = ttfm;

            _indexes = new int[4]; // Font, Brush, Pen, Image

            _fonts = new List<Font>(25);
            _fontHash = new Dictionary<Obmevel.Graphics.Font, Font>(100);
            _brushHash = new Dictionary<Obmevel.Graphics.Brush, Brush>(100);
            _penHash = new Dictionary<Obmevel.Graphics.Pen, Pen>(100);
            _imageHash = new Dictionary<Obmevel.Graphics.Image, Image>(100);

            _info = new Info();
            _bookmarks = new Bookmark();
            _pages = new PageCollection();
        }

        #endregion

        #region Properties

        public Info Info
        {
            get { return _info; }
        }

        public PageCollection Pages
        {
            get { return _pages; }
        }

        /// <summary>
        /// Created on first use, then shared by every caller for the document's lifetime.
        /// </summary>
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

        public bool Partial
        {
            get { return _partial; }
            set { _partial = value; }
        }

        public bool AllowToEmbedRestrictedFonts
        {
            get { return _allowToEmbedRestrictedFonts; }
            set { _allowToEmbedRestrictedFonts = value; }
        }

        #endregion

        #region Methods

        public Page AddPage()
        {
            return AddPage(612, 792);
        }
        public Page AddPage(float width, float height)
        {
            Page page = new Page(this, width, height);
            _pages.Add(page);
            return page;
        }

        public Bookmark AddBookmark(int pageIndex, float x, float y, string title, bool opened)
        {
            return _bookmarks.AddBookmark(pageIndex, x, y, title, opened);
        }

        #endregion

        #region Unique ids

        /// <summary>
        /// Fonts are deduplicated twice, first by the graphics font object and then by name.
        /// Suppose a newly loaded font has the same name as one already kept. The counter is rolled
        /// back, so the next new font reuses the index just taken. The existing font is returned,
        /// but this graphics font is not recorded in the map, so a later call with it repeats the
        /// load and the name scan.
        /// </summary>
        public Font GetFont(Obmevel.Graphics.Font font)
        {
            if (_fontHash.ContainsKey(font))
            {
                return _fontHash[font];
            }

            TTF.Font ttFont = _ttfm.GetFont(font.Stream);
            Font leafFont = new Font(this, ++_indexes[0], ttFont);

            string fontName = leafFont.Name;
            foreach (Font fontItem in _fonts)
            {
                if (fontName == fontItem.Name)
                {
                    _indexes[0]--;
                    return fontItem;
                }
            }

            _fonts.Add(leafFont);
            _fontHash.Add(font, leafFont);

            return leafFont;
        }
        /// <summary>
        /// Brushes, pens and images use only the object map, so the map's key equality decides
        /// whether two graphics objects share one record. For example, the first two distinct
        /// brushes get indexes 1 and 2, and asking for the first again returns index 1.
        /// </summary>
        public Brush GetBrush(Obmevel.Graphics.Brush brush)
        {
            if (_brushHash.ContainsKey(brush))
            {
                return _brushHash[brush];
            }
            else
            {
                Brush leafBrush = new Brush(++_indexes[1], brush);
                _brushHash.Add(brush, leafBrush);
                return leafBrush;
            }
        }
        public Pen GetPen(Obmevel.Graphics.Pen pen)
        {
            if (_penHash.ContainsKey(pen))
            {
                return _penHash[pen];
            }
            else
            {
                Pen leafPen = new Pen(++_indexes[2], pen);
                _penHash.Add(pen, leafPen);
                return leafPen;
            }
        }
        public Image GetImage(Obmevel.Graphics.Image image)
        {
            if (_imageHash.ContainsKey(image))
            {
                return _imageHash[image];
            }
            else
            {
                Image leafImage = new Image(++_indexes[3], image);
                _imageHash.Add(image, leafImage);
                return leafImage;
            }
        }

        #endregion

        #region Generate

        /// <summary>
        /// The returned stream's position is at its end after writing, so callers must rewind it
        /// before reading.
        /// </summary>
        public MemoryStream Generate()
        {
            MemoryStream stream = new MemoryStream();
            Generate(stream);
            return stream;
        }
        public void Generate(string fileName)
        {
            FileStream stream = new FileStream(fileName, FileMode.Create);
            Generate(stream);
            stream.Close();
        }
        /// <summary>
        /// The whole output is built in memory before anything reaches the target stream, so a
        /// failure while writing pages leaves the target untouched.
        /// </summary>
        public void Generate(Stream stream)
        {
            // Prepare memory stream
            MemoryStream memoryStream = new MemoryStream();

            // Header - LEAF(4) + Version(1)
            Writer writer = new Writer(memoryStream);
            byte[] signature = new byte[] { 0x4C, 0x45, 0x41, 0x46 };
            writer.Write(signature);
            byte version = 11; // 1.1
            writer.Write(version);

            // Info
            _info.Write(writer);
            
            // Bookmarks
            if (_bookmarks.Content.Count > 0)
            {
                // Skipped when there are no bookmarks, so the bookmarks tag never appears with a
                // zero count.
                writer.Write(Elements.Bookmarks);
                writer.Write(_bookmarks.Content.Count);
                foreach (Bookmark bookmark in _bookmarks.Content)
                {
                    bookmark.Write(writer);
                }
            }

            // Paper
            foreach (Page page in _pages)
            {
                page.Write(writer);
            }

            // Finish - EOF(3)
            writer.Write(Elements.EOF);
            byte[] endOfFile = new byte[] { 0x45, 0x4F, 0x46 };
            writer.Write(endOfFile);

            // To stream
            stream.Write(memoryStream.ToArray(), 0, (int)memoryStream.Length);

            // Clear
            _fonts = null;
            // Once these are null, a second call to Generate fails at the info write, and the Get
            // lookup methods fail as well. The font manager and compressor are kept.
            _fontHash = null;
            _brushHash = null;
            _penHash = null;
            _imageHash = null;
            _info = null;
            _bookmarks = null;
            _pages = null;
        }

        #endregion
    }
}
