using System;
using Obmevel.Utils;
using Obmevel.Graphics;

namespace Obmevel.HTML
{
    /// <summary>
    /// Contains information about any end tag. End tags may contain any number of attributes.
    /// End tags may not have nested elements or child content.
    /// </summary>
    public class EndTag : Element
    {
        private string _name /* Value of the tag's name; not case sensitive */;

        /// <summary>Creates a new EndTag instance.</summary>
        /// <param name="name">name of the tag</param>
        /// <exception cref="System.ArgumentNullException">name is null</exception>
        public EndTag(string name)
        {
            if (null == name)
                throw new ArgumentNullException("name");
            _name = name;
        }

        /// <summary>The actual content of this element (<code>ElementType.EndTag</code>)</summary>
        public override ElementType Type
        {
            get
            {
                return ElementType.EndTag;
            }
        }

        /// <summary>Gets or sets the name of this tag.</summary>
        /// <exception cref="System.ArgumentNullException">value is null</exception>
        /// <value>Value of the tag's name; not case sensitive.</value>
        public string Name
        {
            get
            {
                return _name;
            }

            set
            {
                if (null == value)
                    throw new ArgumentNullException();
                _name = value;
            }
        }
    }

    public class FontState
    {
        private string _name;
        private float _size;
        private Color _color;

        // Поведение:

        public FontState() : this("Arial", 12, Obmevel.Graphics.Colors.Black)
        {
        }

        public FontState(string name, float size, Color color)
        {
            // Size must be strictly positive; zero and negative sizes are rejected here and in the
            // Size setter.
            if (size <= 0)
                throw new ArgumentOutOfRangeException("size", "(0.0, ...]");
            if (null == color)
                throw new ArgumentNullException("color");

            // Unlike the tag types, a null font name is accepted and stored as is.
            _name = name;
            _size = size;
            _color = color;
        }

        #region Свойства

        public string Name
        {
            set
            {
                _name = value;
            }

            get
            {
                return _name;
            }
        }

        public float Size
        {
            set
            {
                if (value <= 0)
                    throw new ArgumentOutOfRangeException(null, "(0.0, ...]");
                _size = value;
            }

            get
            {
                return _size;
            }
        }

        public Color Color
        {
            set
            {
                if (null == value)
                    throw new ArgumentNullException();
                _color = value;
            }

            get
            {
                return _color;
            }
        }

        #endregion
    }

    /// <summary>
    /// Non case-sensitive string scanner. 
    /// </summary>
    public class NameScanner : Scanner
    {
        private string _name;

        /// <summary>Creates a new NameScanner instance.</summary>
        /// <param name="name">word to be found</param>
        /// <param name="ch">initial character (may be different from name[0])</param>
        /// <exception cref="System.ArgumentNullException">name is null</exception>
        public NameScanner(string name, char ch)
        {
            if (null == name)
                throw new ArgumentNullException("name");
            _name = name;
            _ch = ch;
        }

        public string Name
        {
            get
            {
                return _name;
            }
        }

        /// <summary>Processes one character.</summary>
        /// <param name="ch">character source char including escape sequences</param>
        public override void Process(char ch)
        {
            if (_active)
            {
                // Each character ends the current step: the scanner stays active only while every
                // character so far has matched, and one mismatch stops it until _active is set
                // again.
                _active = false;
                _accepted = false;
                // Reading _name[_position] assumes the scan has not yet run past the end of the
                // name; a match on the last character clears _active, so no further character
                // reads beyond it.
                char c = _name[_position];
                _position++;
                // The comparison ignores case, so callers need not fold the input before
                // Process is called.
                if (char.ToLowerInvariant(ch) == char.ToLowerInvariant(c))
                {
                    // Acceptance happens only when the final character of the name matches. For
                    // the name "br", a 'b' keeps the scanner active and a following 'r' sets
                    // _accepted.
                    if (_position == _name.Length)
                        _accepted = true;
                    else
                        _active = true;
                }
            }
        }
    }

    /// <summary>
    /// Contains information about any start tag. Start tags may contain any number of attributes.
    /// Start tags may have nested tags or content, depending on the element definition. Certain
    /// elements, known as void elements, do not allow content, and must not have a closing tag.
    /// </summary>
    public class StartTag : Element
    {
        private string _name /* Value of the tag's name; not case sensitive */;
        private AttributeCollection _attributes /* Attributes of the tag */;
        /// <summary>
        /// This flag is only stored; no check in this class ties it to the tag name.
        /// </summary>
        private bool _closed /* Defines whether the tag is a void element or not. Void elements do not have a closing tag. */;

        /// <summary>Creates a new StartTag instance.</summary>
        /// <param name="name">Name of the tag</param>
        /// <exception cref="System.ArgumentNullException">name is null</exception>
        public StartTag(string name)
        {
            if (null == name)
                throw new ArgumentNullException("name");
            _name = name;
            _attributes = new AttributeCollection();
        }

        /// <summary>The actual content of this element (<code>ElementType.StartTag</code>)</summary>
        public override ElementType Type
        {
            get
            {
                return ElementType.StartTag;
            }
        }

        /// <summary>Gets or sets the name of this tag.</summary>
        /// <value>Name of the tag's name; not case sensitive.</value>
        /// <exception cref="System.ArgumentNullException">value is null</exception>
        public string Name
        {
            get
            {
                return _name;
            }

            set
            {
                if (null == value)
                    throw new ArgumentNullException();
                _name = value;
            }
        }

        /// <summary>Gets list of tag Attributes.</summary>
        public AttributeCollection Attributes
        {
            get
            {
                return _attributes;
            }
        }

        /// <summary>Gets or sets a value that indicates whether the tag can have a closing tag.</summary>
        /// <value>Defines whether the tag is a void element or not. Void elements do not
        /// have a closing tag.</value>
        public bool Closed
        {
            get
            {
                return _closed;
            }

            set
            {
                _closed = value;
            }
        }

        /// <summary>Gets an attribute value</summary>
        /// <param name="name">name of attribute (case insensitive)</param>
        /// <param name="defaultValue">return value if such an attribute doesn't present</param>
        public string GetAttribute(string name, string defaultValue)
        {
            Attribute attribute = _attributes.GetItem(name);
            if (null != attribute)
            {
                string value = attribute.Value;
                // An attribute present without a value is treated like a missing one, so the
                // default is returned.
                if (null != value)
                    return value;
            }
            return defaultValue;
        }

        /// <summary>Gets an attribute value</summary>
        /// <param name="name">name of attribute (case insensitive)</param>
        /// <param name="defaultValue">return value if such an attribute doesn't present</param>
        public int GetAttribute(string name, int defaultValue)
        {
            Attribute attribute = _attributes.GetItem(name);
            if (null != attribute)
            {
                string value = attribute.Value;
                if (null != value)
                    return Convert.ToInt32(value);
            }
            return defaultValue;
        }

        /// <summary>Gets an attribute value</summary>
        /// <param name="name">name of attribute (case insensitive)</param>
        /// <param name="defaultValue">return value if such an attribute doesn't present</param>
        public float GetAttribute(string name, float defaultValue)
        {
            Attribute attribute = _attributes.GetItem(name);
            if (null != attribute)
            {
                string value = attribute.Value;
                if (null != value)
                    return Convert.ToSingle(value, Converter.NumberFormatInfo);
            }
            return defaultValue;
        }

        /// <summary>Gets an attribute value</summary>
        /// <param name="name">name of attribute (case insensitive)</param>
        /// <param name="defaultValue">return value if such an attribute doesn't present</param>
        public bool GetAttribute(string name, bool defaultValue)
        {
            Attribute attribute = _attributes.GetItem(name);
            if (null != attribute)
            {
                string value = attribute.Value;
                if (null != value)
                    return Convert.ToBoolean(value);
            }
            return defaultValue;
        }

        /// <summary>Gets an attribute value</summary>
        /// <param name="name">name of attribute (case insensitive)</param>
        /// <param name="defaultValue">return value if such an attribute doesn't present</param>
        public Color GetAttribute(string name, Color defaultValue)
        {
            Attribute attribute = _attributes.GetItem(name);
            if (null != attribute)
            {
                string value = attribute.Value;
                if (null != value)
                {
                    // Named colors are looked up in lower case first, so "Red" and "red" resolve
                    // alike. Only when no name matches is the raw value parsed as a color literal.
                    Color color = Colors.GetColor(value.ToLower());
                    if (color == null)
                        color = Color.Parse(value);

                    // If neither the lookup nor the parse yields a color, the caller's default is
                    // returned rather than null.
                    if (null != color)
                        return color;
                }
            }
            return defaultValue;
        }
    }
}
