/*
 * Loads a LEAF document from a stream of tagged chunks and serves the shared resources its pages
 * use while rendering. Load reads a version byte and then sends each tag byte to a loader. The
 * loaders fill the info, the bookmark tree, per-index tables of fonts, brushes, pens and images,
 * or the page list. Pages keep a reference back to the document and look up resources by index
 * through the Get methods, which return null for an index no chunk defined. Font data and page
 * content pass through the shared inflater, while images are stored as read.
 */
using System;
using System.Collections.Generic;
using System.IO;

namespace Obmevel.Readers.LEAF
{
    internal class Document : IDocument
    {
        /// <summary>
        /// A cache key that pairs a font index with a size, so one font stream can yield a separate
        /// Font for each size.
        /// </summary>
        private class FontHashKey
        {
            #region Private Fields

            private int _index;
            private float _size;

            #endregion

            #region Constructors

            public FontHashKey(int index, float size)
            {
                _index = index;
                _size = size;
            }

            #endregion

            #region Public Properties

            public int Index
            {
                get { return _index; }
            }

            public float Size
            {
                get { return _size; }
            }

            #endregion

            #region Public Methods

            public override int GetHashCode()
            {
                // Combines both field hashes with XOR. Keys that are equal hash alike, because
                // Equals compares the same two fields.
                return _index.GetHashCode() ^ _size.GetHashCode();
            }

            public override bool Equals(object key)
            {
                if (key == null)
                {
                    return false;
                }

                if (key == this)
                {
                    return true;
                }

                if (key is FontHashKey)
                {
                    FontHashKey a = (FontHashKey)key;

                    // Sizes must match exactly as floats, so 12 and 12.0001 become different cache
                    // entries.
                    if (_index == a.Index && _size == a.Size)
                    {
                        return true;
                    }
                }

                return false;
            }

            #endregion
        }

        #region Private Fields

        /// <summary>
        /// Fonts built so far, keyed by index and size. GetFont fills this table lazily.
        /// </summary>
        private Dictionary<FontHashKey, Graphics.Font> _fonts;

        /// <summary>
        /// Inflated font data by index, filled by LoadFont. GetFont builds Font objects from these
        /// streams.
        /// </summary>
        private Dictionary<int, Stream> _streams;

        private Dictionary<int, Graphics.Brush> _brushes;

        private Dictionary<int, Graphics.Pen> _pens;

        private Dictionary<int, Graphics.Image> _images;

        private Info _info;

        private Bookmark _bookmarks;

        private PageCollection _pages;

        private Utils.Inflater.Engine _compressor;

        #endregion

        #region Constructors

        public Document()
        {
            // The capacities of 100 are only starting sizes; each table grows as chunks are added.
            _fonts = new Dictionary<FontHashKey, Graphics.Font>(100);

            _streams = new Dictionary<int, Stream>(100);

            _brushes = new Dictionary<int, Graphics.Brush>(100);

            _pens = new Dictionary<int, Graphics.Pen>(100);

            _images = new Dictionary<int, Graphics.Image>(100);

            _info = new Info();

            // A root bookmark used only as a container. Load never reads its own fields, and
            // Bookmarks exposes only its children.
            _bookmarks = new Bookmark();

            _pages = new PageCollection();

            // One inflater shared by LoadFont and by every Page.Read.
            _compressor = new Utils.Inflater.Engine();
        }

        #endregion

        #region Public Properties

        public IInfo Info
        {
            get { return _info; }
        }

        public IBookmarkCollection Bookmarks
        {
            get { return _bookmarks.Content; }
        }

        public IPageCollection Pages
        {
            get { return _pages; }
        }

        public Utils.Inflater.Engine Compressor
        {
            get { return _compressor; }
        }

        #endregion

        #region Public Methods

        /// <summary>
        /// Returns the cached Font for this index and size, or builds one from the stored font
        /// stream on the first request. Different sizes of one index are built from the same stored
        /// stream object. An unknown index returns null and is not cached, so a later call with
        /// that key looks it up again.
        /// </summary>
        public Graphics.Font GetFont(int index, float size)
        {
            FontHashKey key = new FontHashKey(index, size);

            if (_fonts.ContainsKey(key))
            {
                return _fonts[key];
            }

            if (_streams.ContainsKey(index))
            {
                Graphics.Font result = new Graphics.Font(_streams[index], size);

                _fonts.Add(key, result);

                return result;
            }

            return null;
        }

        /// <summary>
        /// An index that no chunk defined returns null. Page passes that null straight to the
        /// graphics target, just as a reset command would.
        /// </summary>
        public Graphics.Brush GetBrush(int index)
        {
            if (_brushes.ContainsKey(index))
            {
                return _brushes[index];
            }

            return null;
        }

        public Graphics.Pen GetPen(int index)
        {
            if (_pens.ContainsKey(index))
            {
                return _pens[index];
            }

            return null;
        }

        public Graphics.Image GetImage(int index)
        {
            if (_images.ContainsKey(index))
            {
                return _images[index];
            }

            return null;
        }

        #endregion

        #region Private Methods

        /// <summary>
        /// Reads an index and a length-prefixed block, inflates the block and stores it for
        /// GetFont. The position is rewound before inflating because ReadStream leaves it at the
        /// end, and rewound again so the font data reads from its start. A repeated index makes
        /// Dictionary.Add throw.
        /// </summary>
        private void LoadFont(Reader reader)
        {
            int index = reader.ReadInt();

            Stream data = reader.ReadStream();

            data.Position = 0;

            data = _compressor.Inflate(data);

            data.Position = 0;

            _streams.Add(index, data);
        }

        /// <summary>
        /// A pen record holds an index, a color, a width, dash style, cap and join bytes cast to
        /// their enums, and a miter limit. Files whose version is exactly 1.0 stop there, and any
        /// other version appends a dash pattern.
        /// </summary>
        private void LoadPen(Reader reader)
        {
            int index = reader.ReadInt();

            Graphics.Color color = reader.ReadColor();

            float width = reader.ReadFloat();

            Graphics.DashStyle dashStyle = (Graphics.DashStyle)reader.ReadByte();

            Graphics.LineCap lineCap = (Graphics.LineCap)reader.ReadByte();

            Graphics.LineJoin lineJoin = (Graphics.LineJoin)reader.ReadByte();

            float miterLimit = reader.ReadFloat();

            Graphics.Pen result;

            if (_info.Version == 1.0f)
            {
                result = new Graphics.Pen(color, width, dashStyle, lineCap, lineJoin, miterLimit);
            }
            else
            {
                // A pattern length of -1 gives a null pattern.
                float[] dashPattern = reader.ReadFloatArray();

                result = new Graphics.Pen(color, width, dashStyle, dashPattern, lineCap, lineJoin, miterLimit);
            }

            _pens.Add(index, result);
        }

        /// <summary>
        /// Reads an index and a one-byte brush type, then the fields that type needs, in the order
        /// shown in each case. A type that matches no case stores null under the index, so GetBrush
        /// returns null for it.
        /// </summary>
        private void LoadBrush(Reader reader)
        {
            int index = reader.ReadInt();

            Graphics.BrushType type = (Graphics.BrushType)reader.ReadByte();

            Graphics.Brush result = null;

            switch (type)
            {
                case Graphics.BrushType.SolidColor:
                    {
                        Graphics.Color color = reader.ReadColor();

                        result = new Graphics.SolidColorBrush(color);

                        break;
                    }
                case Graphics.BrushType.LinearGradient:
                    {
                        float angle = reader.ReadFloat();

                        Graphics.ColorBlend colorBlend = LoadBlend(reader);

                        result = new Graphics.LinearGradientBrush(colorBlend, angle);

                        break;
                    }
                case Graphics.BrushType.LinearGradientDirect:
                    {
                        Graphics.Rectangle rectangle = reader.ReadRectangle();

                        Graphics.Matrix transform = reader.ReadMatrix();

                        Graphics.ColorBlend colorBlend = LoadBlend(reader);

                        result = new Graphics.LinearGradientDirectBrush(colorBlend, rectangle, transform);

                        break;
                    }
                case Graphics.BrushType.RadialGradient:
                    {
                        float focus = reader.ReadFloat();

                        Graphics.Point startPoint = reader.ReadPoint();

                        Graphics.Point centerPoint = reader.ReadPoint();

                        Graphics.Point endPoint = reader.ReadPoint();

                        Graphics.ColorBlend colorBlend = LoadBlend(reader);

                        result = new Graphics.RadialGradientBrush(colorBlend, focus, startPoint, centerPoint, endPoint);

                        break;
                    }
                case Graphics.BrushType.RadialGradientDirect:
                    {
                        Graphics.Point startPoint = reader.ReadPoint();

                        Graphics.Point centerPoint = reader.ReadPoint();

                        Graphics.Point endPoint = reader.ReadPoint();

                        Graphics.Matrix transform = reader.ReadMatrix();

                        Graphics.ColorBlend colorBlend = LoadBlend(reader);

                        result = new Graphics.RadialGradientDirectBrush(colorBlend, startPoint, centerPoint, endPoint, transform);

                        break;
                    }
                // Texture brushes look up their image while the brush loads. The image chunk must
                // come earlier in the file, or the brush gets a null image.
                case Graphics.BrushType.Texture:
                    {
                        Graphics.Image image = GetImage(reader.ReadInt());

                        float left = reader.ReadFloat();

                        float top = reader.ReadFloat();

                        Graphics.Point scale = reader.ReadPoint();

                        result = new Graphics.TextureBrush(image, left, top, scale);

                        break;
                    }
                case Graphics.BrushType.TextureDirect:
                    {
                        Graphics.Image image = GetImage(reader.ReadInt());

                        Graphics.Matrix transform = reader.ReadMatrix();

                        result = new Graphics.TextureDirectBrush(image, transform);

                        break;
                    }
            }

            _brushes.Add(index, result);
        }

        /// <summary>
        /// Reads a count, then that many color and position pairs, and stops early if the stream
        /// ends.
        /// </summary>
        private Graphics.ColorBlend LoadBlend(Reader reader)
        {
            Graphics.ColorBlend result = new Graphics.ColorBlend();

            int numItems = reader.ReadInt();

            for (int i = 0; i < numItems; i++)
            {
                if (reader.Stream.Position >= reader.Stream.Length)
                {
                    break;
                }

                Graphics.Color color = reader.ReadColor();

                float position = reader.ReadFloat();

                result.Add(color, position);
            }

            return result;
        }

        /// <summary>
        /// Images skip the inflater. The rewind lets Image read from the first byte, because
        /// ReadStream leaves the position at the end.
        /// </summary>
        private void LoadImage(Reader reader)
        {
            int index = reader.ReadInt();

            Stream data = reader.ReadStream();

            data.Position = 0;

            Graphics.Image result = new Graphics.Image(data);

            _images.Add(index, result);
        }

        #endregion

        /// <summary>
        /// Skips the first four bytes without reading or checking them, reads the version byte,
        /// then handles chunks until tag 55 or the end of the stream.
        /// </summary>
        public void Load(Stream stream)
        {
            stream.Position = 4;

            Reader reader = new Reader(stream);

            // The version byte counts tenths: 10 gives 1.0 and 11 gives 1.1. LoadPen and
            // Page.Render branch on whether the version equals 1.0.
            _info.Version = reader.ReadByte() / 10f;

            bool loop = true;

            while (loop)
            {
                // Each chunk starts with one tag byte. A tag with no case is skipped on its own,
                // and the next byte is read as a tag.
                int obj = reader.ReadByte();

                if (obj == -1)
                {
                    break;
                }

                switch (obj)
                {
                    case 48:
                        _info.Read(reader);
                        break;
                    case 49:
                        // Top-level bookmarks come as a count followed by one tree per bookmark.
                        // Each bookmark is added to the root before Bookmark.Read fills it and its
                        // children.
                        int count = reader.ReadInt();

                        for (int i = 0; i < count; i++)
                        {
                            if (reader.Stream.Position >= reader.Stream.Length)
                            {
                                break;
                            }

                            Bookmark bookmark = new Bookmark();

                            ((BookmarkCollection)_bookmarks.Content).Add(bookmark);

                            bookmark.Read(reader);
                        }
                        break;
                    case 50:
                        LoadFont(reader);
                        break;
                    case 51:
                        LoadBrush(reader);
                        break;
                    case 52:
                        LoadPen(reader);
                        break;
                    case 53:
                        LoadImage(reader);
                        break;
                    case 54:
                        // Pages keep this document so that Render can look up resources later.
                        // When Render runs after Load, resource chunks that come after a page are
                        // still found.
                        Page page = new Page(this);

                        page.Read(reader);

                        _pages.Add(page);

                        break;
                    case 55:
                        // Tag 55 ends loading even if bytes remain in the stream.
                        loop = false;

                        break;
                }
            }
        }
    }
}
