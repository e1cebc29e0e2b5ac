/*
 * Caches Font objects by name, size and style, and keeps registered font streams by name and style
 * with the size fixed at 0. RegisterFont stores or replaces a stream. GetFont returns a cached
 * font if there is one; otherwise it builds and caches a font from a registered stream, or falls
 * back to Arial and records Arial's stream under the requested name and style. ContainsFont checks
 * the same two dictionaries, so it is true for any size once a stream exists.
 */
using System;
using System.Collections.Generic;

using Obmevel.Graphics.Fonts;


namespace Obmevel.Graphics
{
    /// <summary>
    /// Font management. Caching.
    /// </summary>
    public class FontManager
    {
        /// <summary>
        /// Fonts that have been built, keyed by name, size, bold and italic.
        /// </summary>
        private Dictionary<HashKey, Font> _fonts;
        /// <summary>
        /// Font streams keyed with size 0, so one entry serves every size of that name and style.
        /// </summary>
        private Dictionary<HashKey, System.IO.Stream> _streams;

        /// <summary>
        /// Default constructor.
        /// </summary>
        public FontManager()
        {
            _fonts = new Dictionary<HashKey, Font>(25);
            _streams = new Dictionary<HashKey, System.IO.Stream>(25);
        }

        #region Public Methods

        /// <summary>
        /// Determine whether the font exists.
        /// </summary>
        /// <param name="name">Font name.</param>
        /// <param name="size">Font size.</param>
        /// <param name="bold">Use bold?</param>
        /// <param name="italic">Use italic?</param>
        public Boolean ContainsFont(String name, Single size, Boolean bold, Boolean italic)
        {
            if (_fonts.ContainsKey(new HashKey(name, size, bold, italic)))
            {
                return true;
            }
            // A registered stream counts as a match because GetFont can build any size from it.
            return _streams.ContainsKey(new HashKey(name, 0, bold, italic));
        }
        public Font GetFont(String name, Single size, Boolean bold, Boolean italic)
        {
            HashKey key = new HashKey(name, size, bold, italic);
            if (_fonts.ContainsKey(key))
            {
                return _fonts[key];
            }
            HashKey bkey = new HashKey(name, 0, bold, italic);
            if (_streams.ContainsKey(bkey))
            {
                Font font = new Font(_streams[bkey], size);
                _fonts.Add(key, font);
                return font;
            }
            // The fallback Arial is not added to _fonts, but its stream now answers later requests
            // for this name and style, which are then built from it and cached.
            Font arial = new Arial(size);
            _streams.Add(bkey, arial.Stream);
            return arial;
        }

        /// <summary>
        /// Add/register font for later use.
        /// </summary>
        /// <param name="name">Font name.</param>
        /// <param name="bold">Use bold?</param>
        /// <param name="italic">Use italic?</param>
        /// <param name="stream">Font stream.</param>
        public void RegisterFont(String name, Boolean bold, Boolean italic, System.IO.Stream stream)
        {
            HashKey key = new HashKey(name, 0, bold, italic);
            if (!_streams.ContainsKey(key))
            {
                _streams.Add(key, stream);
                return;
            }
            // An existing entry is replaced, and fonts already built from the old stream stay in
            // _fonts.
            _streams[key] = stream;
        }
        #endregion Public Methods

        private class HashKey
        {
            private readonly String _name;
            private readonly Single _size;
            private readonly Boolean _bold;
            private readonly Boolean _italic;

            public HashKey(String name, Single size, Boolean bold, Boolean italic)
            {
                this._name = name;
                this._size = size;
                this._bold = bold;
                this._italic = italic;
            }

            public override Int32 GetHashCode()
            {
                // Because >> binds tighter than ^, only the italic hash is shifted before the XOR.
                return _name.GetHashCode() ^ _size.GetHashCode() ^ _bold.GetHashCode() ^ _italic.GetHashCode() >> 1;
            }

            public override Boolean Equals(Object key)
            {
                if (key == null) return false;
                if (key == this) return true;
                if (!(key is HashKey)) return false;
                HashKey b = (HashKey)key;
                // Size is compared exactly as a Single, so 10 and 10.0001 are distinct keys.
                return _name == b._name && _size == b._size && _bold == b._bold && _italic == b._italic;
            }
        }
    }
}
