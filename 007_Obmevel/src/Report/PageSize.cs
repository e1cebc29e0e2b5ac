/*
 * An immutable width and height pair with a fixed table of eleven named standard sizes. Two static
 * dictionaries map in both directions: name to the shared instance, and formatted "width, height"
 * text back to the name. GetSize hands out the shared instances. Name and GetName look a size up
 * by its ToString text, so any instance whose formatted dimensions match an entry gets that name,
 * not just the shared objects.
 */
namespace Obmevel.Report
{
    using System;
    using System.Collections.Generic;
    using Obmevel.Utils;

    public class PageSize
    {
        /// <summary>
        /// Uses the default case-sensitive string comparer, so GetSize("a4") finds nothing.
        /// </summary>
        private static Dictionary<string, PageSize> _sizes = new Dictionary<string, PageSize>(25);
        /// <summary>
        /// Keyed by ToString output rather than by object, so lookups work for any equal-looking
        /// instance.
        /// </summary>
        private static Dictionary<string, string> _names = new Dictionary<string, string>(25);
        static PageSize()
        {
            // C# runs every static field initializer, including the _size fields declared further
            // down, before this body, so none of these references are null. Dictionary.Add throws
            // on a duplicate key, so every name and every formatted size must be distinct or type
            // initialization fails. Ledger and Tabloid hold the same numbers swapped and still
            // format to different keys.
            _sizes.Add("Letter", _sizeLetter);
            _sizes.Add("Legal", _sizeLegal);
            _sizes.Add("Tabloid", _sizeTabloid);
            _sizes.Add("Ledger", _sizeLedger);
            _sizes.Add("Statement", _sizeStatement);
            _sizes.Add("Executive", _sizeExecutive);
            _sizes.Add("Folio", _sizeFolio);
            _sizes.Add("Quarto", _sizeQuarto);
            _sizes.Add("A5", _sizeA5);
            _sizes.Add("A4", _sizeA4);
            _sizes.Add("A3", _sizeA3);
            _names.Add(_sizeLetter.ToString(), "Letter");
            _names.Add(_sizeLegal.ToString(), "Legal");
            _names.Add(_sizeTabloid.ToString(), "Tabloid");
            _names.Add(_sizeLedger.ToString(), "Ledger");
            _names.Add(_sizeStatement.ToString(), "Statement");
            _names.Add(_sizeExecutive.ToString(), "Executive");
            _names.Add(_sizeFolio.ToString(), "Folio");
            _names.Add(_sizeQuarto.ToString(), "Quarto");
            _names.Add(_sizeA5.ToString(), "A5");
            _names.Add(_sizeA4.ToString(), "A4");
            _names.Add(_sizeA3.ToString(), "A3");
        }

        /// <summary>
        /// width &gt;= 0, height &gt;= 0
        /// </summary>
        public PageSize(float width, float height)
        {
            // Zero is accepted; only negative values throw, and no field is set when they do.
            if (width < 0)
                throw new ArgumentOutOfRangeException("width", "[0.0, ...]");
            if (height < 0)
                throw new ArgumentOutOfRangeException("height", "[0.0, ...]");
            _width = width;
            _height = height;
        }

        public float Width
        {
            get { return _width; }
        }

        public float Height
        {
            get { return _height; }
        }

        public string Name
        {
            // Looked up on each read rather than stored. A size outside the table, such as new
            // PageSize(100, 100), gives null.
            get { return GetName(this); }
        }

        /*************************constants*************************/

        private static PageSize _sizeLetter = new PageSize(612, 792);

        private static PageSize _sizeLegal = new PageSize(612, 1008);

        private static PageSize _sizeTabloid = new PageSize(792, 1224);

        private static PageSize _sizeLedger = new PageSize(1224, 792);

        private static PageSize _sizeStatement = new PageSize(396, 612);

        private static PageSize _sizeExecutive = new PageSize(540, 720);

        private static PageSize _sizeFolio = new PageSize(612, 936);

        private static PageSize _sizeQuarto = new PageSize(610, 780);

        private static PageSize _sizeA5 = new PageSize(420, 595);

        private static PageSize _sizeA4 = new PageSize(595, 842);

        private static PageSize _sizeA3 = new PageSize(842, 1190);

        /*************************Fields*************************/

        private float _width;
        private float _height;

        public override int GetHashCode()
        {
            return _width.GetHashCode() | _height.GetHashCode();
        }
        public override bool Equals(object obj)
        {
            if (obj == null)
                return false;
            if (obj == this)
                return true;
            if (obj is PageSize)
            {
                PageSize other = (PageSize)obj;
                // Compares the floats exactly, while GetName matches on the text
                // Converter.ToString produces.
                if (_width == other.Width && _height == other.Height)
                    return true;
            }
            return false;
        }
        public override string ToString()
        {
            return Converter.ToString(_width, 3) + ", " + Converter.ToString(_height, 3);
        }

        /// <summary>
        /// Returns the shared instance, so GetSize("A4") and A4 are the same reference. A null,
        /// empty or unknown name gives null instead of throwing.
        /// </summary>
        public static PageSize GetSize(string name)
        {
            if (string.IsNullOrEmpty(name))
                return null;
            if (_sizes.ContainsKey(name))
                return _sizes[name];
            return null;
        }
        public static string GetName(PageSize size)
        {
            if (size == null)
                return null;
            // Example: new PageSize(595, 842) is a different object from A4 but formats to the
            // same key, so the result is "A4".
            string s = size.ToString();
            if (_names.ContainsKey(s))
                return _names[s];
            return null;
        }
        /// <summary>
        /// These properties return the same shared instances that the static constructor put in the
        /// tables.
        /// </summary>
        public static PageSize Letter
        {
            get { return _sizeLetter; }
        }
        public static PageSize Legal
        {
            get { return _sizeLegal; }
        }
        public static PageSize Tabloid
        {
            get { return _sizeTabloid; }
        }
        public static PageSize Ledger
        {
            get { return _sizeLedger; }
        }
        public static PageSize Statement
        {
            get { return _sizeStatement; }
        }
        public static PageSize Executive
        {
            get { return _sizeExecutive; }
        }
        public static PageSize Folio
        {
            get { return _sizeFolio; }
        }
        public static PageSize Quarto
        {
            get { return _sizeQuarto; }
        }
        public static PageSize A5
        {
            get { return _sizeA5; }
        }
        public static PageSize A4
        {
            get { return _sizeA4; }
        }
        public static PageSize A3
        {
            get { return _sizeA3; }
        }
    }
}
