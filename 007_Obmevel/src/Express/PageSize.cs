/*
 * An immutable width and height in points, with eleven named standard sizes built once in the
 * static constructor. Two dictionaries link names to sizes and the string form of a size back to
 * its name. As a result, Name works for any instance whose dimensions match a standard one, not
 * only for the shared objects. Equality compares exact width and height, while name lookup goes
 * through ToString.
 */
using System;
using System.Collections.Generic;
using Obmevel.Utils;

namespace Obmevel.Express
{
	public class PageSize
	{
		/// <summary>
		/// Maps name to size; the keys are case-sensitive, so GetSize("a4") returns null.
		/// </summary>
		private static Dictionary<string, PageSize>   _sizes;
		/// <summary>
		/// Maps the string form of a size to its name; because it is keyed on ToString, an
		/// equal-sized new instance finds the same name.
		/// </summary>
		private static Dictionary<string, string>     _names;

		//-------------------------------------------------

		private static PageSize _sizeLetter;
		private static PageSize _sizeLegal;
		private static PageSize _sizeTabloid;
		private static PageSize _sizeLedger;
		private static PageSize _sizeStatement;
		private static PageSize _sizeExecutive;
		private static PageSize _sizeFolio;
		private static PageSize _sizeQuarto;
		private static PageSize _sizeA5;
		private static PageSize _sizeA4;
		private static PageSize _sizeA3;

		// ISO 32000-1 : 2008, p.77 : 3.6.2 Document Catalog.
		//
		// paper size      inchs               mm             point
		// ----------      -----------         -----------    -----------
		// Letter          8 1/2 x 11          216 x 279      612 x 792
		// Legal           8 1/2 x 14          216 x 356      612 x 1008
		// Tabloid         11 x 17             279 x 432      792 x 1224
		// Ledger          17 x 11             432 x 279      1224 x 792
		// Statement       5 1/2 x 8 1/2       140 x 216      396 x 612
		// Executive       7 1/4 x 10 1/2      184 x 267      540 x 720
		// Folio           8 1/2 x 13          216 x 330      612 x 936
		// Quarto          8 1/2 x 10 3/4      216 x 273      610 x 780
		// A5              5.8 x 8.3           148 x 210      420 x 595
		// A4              8.27 x 11.69        210 x 297      595 x 842
		// A3              11.69 x 16.54       297 x 420      842 x 1190

		//-------------------------------------------------

		private float _width;
		private float _height;

		//-------------------------------------------------

		static PageSize()
		{
			// A capacity of 25 leaves room beyond the eleven entries added below.
			_sizes = new Dictionary<string, PageSize>(25);
			_names = new Dictionary<string, string>(25);

			_sizeLetter    = new PageSize(612.0f, 792.0f);
			_sizeLegal     = new PageSize(612.0f, 1008.0f);
			_sizeTabloid   = new PageSize(792.0f, 1224.0f);
			// Ledger is Tabloid turned sideways; because their dimension order differs, their
			// string keys differ, so both names can be registered.
			_sizeLedger    = new PageSize(1224.0f, 792.0f);
			_sizeStatement = new PageSize(396.0f, 612.0f);
			_sizeExecutive = new PageSize(540.0f, 720.0f);
			_sizeFolio     = new PageSize(612.0f, 936.0f);
			_sizeQuarto    = new PageSize(610.0f, 780.0f);
			_sizeA5        = new PageSize(420.0f, 595.0f);
			_sizeA4        = new PageSize(595.0f, 842.0f);
			_sizeA3        = new PageSize(842.0f, 1190.0f);

			_sizes.Add("Letter",    _sizeLetter);
			_sizes.Add("Legal",     _sizeLegal);
			_sizes.Add("Tabloid",   _sizeTabloid);
			_sizes.Add("Ledger",    _sizeLedger);
			_sizes.Add("Statement", _sizeStatement);
			_sizes.Add("Executive", _sizeExecutive);
			_sizes.Add("Folio",     _sizeFolio);
			_sizes.Add("Quarto",    _sizeQuarto);
			_sizes.Add("A5",        _sizeA5);
			_sizes.Add("A4",        _sizeA4);
			_sizes.Add("A3",        _sizeA3);

			// Dictionary.Add throws on a duplicate key, so every standard size must format to a
			// distinct string or the static constructor fails and the type cannot be used.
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

		//-------------------------------------------------

		public PageSize(float width, float height)
		{
			// Zero is allowed for either dimension; only negatives are rejected.
			if (width < 0.0f) {
				throw new ArgumentOutOfRangeException("width", "[0.0, ...]");
			}
			if (height < 0.0f) {
				throw new ArgumentOutOfRangeException("height", "[0.0, ...]");
			}

			_width = width;
			_height = height;
		}

		//-------------------------------------------------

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
			// Returns null for sizes outside the table: new PageSize(595, 842).Name is "A4", while
			// new PageSize(600, 800).Name is null.
			get { return GetName(this); }
		}

		//-------------------------------------------------

		public override int GetHashCode()
		{
 			return _width.GetHashCode() | _height.GetHashCode();
		}

		//-------------------------------------------------

		public override bool Equals(object obj)
		{
			if (obj == null) {
				return false;
			}
			if (Object.ReferenceEquals(obj, this)) {
				return true;
			}

			if (obj is PageSize) {
				PageSize ps = (PageSize) obj;

				// This is an exact float comparison, so two sizes can share a name through their
				// string form yet still be unequal here.
				if (_width == ps.Width && _height == ps.Height) {
					return true;
				}
			}

			return false;
		}

		//-------------------------------------------------

		public override string ToString()
		{
			// This string is the key GetName looks up, so changing its format changes which sizes
			// get a name.
			return Converter.ToString(_width, 3) + ", " + Converter.ToString(_height, 3);
		}

		//-------------------------------------------------
		// Static methods.
		//-------------------------------------------------

		public static PageSize GetSize(string name)
		{
			if (name == null) {
				// Null yields null instead of an exception, as does an unknown name.
				return null;
			}

			return _sizes.ContainsKey(name) ? _sizes[name] : null;
		}

		//-------------------------------------------------

		public static string GetName(PageSize size)
		{
			if (size == null) {
				return null;
			}

			// A size turned to landscape by hand, such as 1224 by 792, resolves to "Ledger" rather
			// than "Tabloid".
			string key = size.ToString();

			return _names.ContainsKey(key) ? _names[key] : null;
		}

		//-------------------------------------------------
		// Static properties.
		//-------------------------------------------------

		public static PageSize Letter
		{
			// The static getters return the same shared instance on every call; PageSize exposes
			// no setters, so callers cannot alter it.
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
