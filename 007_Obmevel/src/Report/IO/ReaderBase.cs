/*
 * Reads typed values from the attributes of the node an XmlTextReader is on, and moves compound
 * values (points, rectangles, matrices, alignments) into and out of a string-keyed
 * PropertyCollection. Compound values are flattened into keys of the form "category.Part", such as
 * "Bounds.Width". The Load methods fill those keys either from a split string array or from
 * attributes named "path.Part", and the Get methods rebuild the value with zero or identity
 * defaults. Every attribute helper reads through _reader, so a derived reader must assign it and
 * move it with Next before calling them.
 */
using System;
using System.Collections.Generic;
using System.Xml;
using Obmevel.Graphics;

namespace Obmevel.Report.IO
{
    /// <summary>
    /// Typed attribute and property helpers shared by the report reader and the Express reader.
    /// </summary>
    internal abstract class ReaderBase
    {
        /// <summary>
        /// The derived reader assigns this; all attribute helpers read the attributes of its
        /// current node.
        /// </summary>
        protected XmlTextReader _reader;

        /// <summary>
        /// Writes back the value already stored under "category.X" or "category.Y" and uses x and y
        /// only for a missing key, so it fills defaults without overwriting. For example, with
        /// "Location.X" = 5 and no "Location.Y", SetPoint("Location", p, 0, 3) keeps X at 5 and
        /// adds Y = 3.
        /// </summary>
        protected void SetPoint(string category, PropertyCollection properties, float x, float y)
        {
            category += '.';

            properties.SetValue(category + "X", properties.GetValue(category + "X", x));
            properties.SetValue(category + "Y", properties.GetValue(category + "Y", y));
        }

        /// <summary>
        /// Takes the first two entries as X and Y, each through Converter.ToPoints. A null or
        /// shorter array changes nothing, and entries after the second are ignored.
        /// </summary>
        protected void LoadPoint(string category, PropertyCollection properties, string[] values)
        {
            if (values == null || values.Length < 2)
                return;

            category += '.';
            
            properties.SetValue(category + "X", Obmevel.Utils.Converter.ToPoints(values[0]));
            properties.SetValue(category + "Y", Obmevel.Utils.Converter.ToPoints(values[1]));
        }

        /// <summary>
        /// Reads the attributes "path.X" and "path.Y" (just "X" and "Y" when path is empty) into
        /// the category keys. A missing attribute keeps the stored value, or 0 if there is none.
        /// </summary>
        protected void LoadPoint(string category, string path, PropertyCollection properties)
        {
            category += '.';
            if (path != string.Empty)
                path += '.';

            properties.SetValue(category + "X", GetAttribute(path + "X", properties.GetValue(category + "X", 0F)));
            properties.SetValue(category + "Y", GetAttribute(path + "Y", properties.GetValue(category + "Y", 0F)));
        }

        /// <summary>
        /// Missing keys read as 0, so an unset point comes back as (0, 0).
        /// </summary>
        protected Point GetPoint(string category, PropertyCollection properties)
        {
            category += '.';

            float x = properties.GetValue(category + "X", 0F);
            float y = properties.GetValue(category + "Y", 0F);

            return new Point(x, y);
        }

        /// <summary>
        /// Needs at least four entries, in the order X, Y, Width, Height.
        /// </summary>
        protected void LoadRectangle(string category, PropertyCollection properties, string[] values)
        {
            if (values == null || values.Length < 4)
                return;

            category += '.';

            properties.SetValue(category + "X", Obmevel.Utils.Converter.ToPoints(values[0]));
            properties.SetValue(category + "Y", Obmevel.Utils.Converter.ToPoints(values[1]));
            properties.SetValue(category + "Width", Obmevel.Utils.Converter.ToPoints(values[2]));
            properties.SetValue(category + "Height", Obmevel.Utils.Converter.ToPoints(values[3]));
        }

        /// <summary>
        /// Absent attributes keep what is already stored, so running this after the array form
        /// overrides only the parts the element names.
        /// </summary>
        protected void LoadRectangle(string category, string path, PropertyCollection properties)
        {
            category += '.';
            if (path != string.Empty)
                path += '.';

            properties.SetValue(category + "X", GetAttribute(path + "X", properties.GetValue(category + "X", 0F)));
            properties.SetValue(category + "Y", GetAttribute(path + "Y", properties.GetValue(category + "Y", 0F)));
            properties.SetValue(category + "Width", GetAttribute(path + "Width", properties.GetValue(category + "Width", 0F)));
            properties.SetValue(category + "Height", GetAttribute(path + "Height", properties.GetValue(category + "Height", 0F)));
        }

        protected Rectangle GetRectangle(string category, PropertyCollection properties)
        {
            category += '.';

            float x = properties.GetValue(category + "X", 0F);
            float y = properties.GetValue(category + "Y", 0F);
            float width = properties.GetValue(category + "Width", 0F);
            float height = properties.GetValue(category + "Height", 0F);

            return new Rectangle(x, y, width, height);
        }

        /// <summary>
        /// Expects six entries: M11, M12, M21, M22, OffsetX, OffsetY. The four coefficients are
        /// parsed as plain numbers with Converter.NumberFormatInfo, and only the two offsets go
        /// through Converter.ToPoints.
        /// </summary>
        protected void LoadMatrix(string category, PropertyCollection properties, string[] values)
         {
            if (values == null || values.Length < 6)
                return;

            category += '.';

            properties.SetValue(category + "M11", Convert.ToSingle(values[0], Obmevel.Utils.Converter.NumberFormatInfo));
            properties.SetValue(category + "M12", Convert.ToSingle(values[1], Obmevel.Utils.Converter.NumberFormatInfo));
            properties.SetValue(category + "M21", Convert.ToSingle(values[2], Obmevel.Utils.Converter.NumberFormatInfo));
            properties.SetValue(category + "M22", Convert.ToSingle(values[3], Obmevel.Utils.Converter.NumberFormatInfo));
            properties.SetValue(category + "OffsetX", Obmevel.Utils.Converter.ToPoints(values[4]));
            properties.SetValue(category + "OffsetY", Obmevel.Utils.Converter.ToPoints(values[5]));
        }

        /// <summary>
        /// Missing attributes fall back to the stored value, or else to the identity matrix (M11 =
        /// M22 = 1, the rest 0). All six attributes, coefficients included, are read through the
        /// float GetAttribute overload and so through Converter.ToPoints.
        /// </summary>
        protected void LoadMatrix(string category, string path, PropertyCollection properties)
        {
            category += '.';
            if (path != string.Empty)
                path += '.';

            properties.SetValue(category + "M11", GetAttribute(path + "M11", properties.GetValue(category + "M11", 1F)));
            properties.SetValue(category + "M12", GetAttribute(path + "M12", properties.GetValue(category + "M12", 0F)));
            properties.SetValue(category + "M21", GetAttribute(path + "M21", properties.GetValue(category + "M21", 0F)));
            properties.SetValue(category + "M22", GetAttribute(path + "M22", properties.GetValue(category + "M22", 1F)));
            properties.SetValue(category + "OffsetX", GetAttribute(path + "OffsetX", properties.GetValue(category + "OffsetX", 0F)));
            properties.SetValue(category + "OffsetY", GetAttribute(path + "OffsetY", properties.GetValue(category + "OffsetY", 0F)));
        }

        /// <summary>
        /// With no keys stored, this yields the identity matrix.
        /// </summary>
        protected Matrix GetMatrix(string category, PropertyCollection properties)
        {
            category += '.';

            float m11 = properties.GetValue(category + "M11", 1F);
            float m12 = properties.GetValue(category + "M12", 0F);
            float m21 = properties.GetValue(category + "M21", 0F);
            float m22 = properties.GetValue(category + "M22", 1F);
            float offsetX = properties.GetValue(category + "OffsetX", 0F);
            float offsetY = properties.GetValue(category + "OffsetY", 0F);

            return new Matrix(m11, m12, m21, m22, offsetX, offsetY);
        }

        /// <summary>
        /// The first entry goes to Vertical when it is Top, Middle or Bottom, and to Horizontal
        /// otherwise; a second entry, when present, is always stored as Vertical. For example,
        /// ["Center", "Bottom"] gives Horizontal = Center and Vertical = Bottom, while ["Bottom",
        /// "Top"] stores Bottom and then overwrites Vertical with Top.
        /// </summary>
        protected void LoadAlignment(string category, PropertyCollection properties, string[] values)
        {
            if (values == null || values.Length == 0)
                return;

            category += '.';

            string align = values[0];
            if (align == "Top" || align == "Middle" || align == "Bottom")
                properties.SetValue(category + "Vertical", align);
            else
                properties.SetValue(category + "Horizontal", align);

            if (values.Length == 1)
                return;
                
			properties.SetValue(category + "Vertical", values[1]);
        }

        protected void LoadAlignment(string category, string path, PropertyCollection properties)
        {
            category += '.';
			if (path != string.Empty)
				path += '.';
			
			// Each part is written only when its attribute exists, so the "Left" and "Top"
			// defaults are never stored, and an absent attribute leaves any earlier value
			// untouched.
			if (ContainsAttribute(path + "Horizontal"))
				properties.SetValue(category + "Horizontal", GetAttribute(path + "Horizontal", "Left"));

			if (ContainsAttribute(path + "Vertical"))
				properties.SetValue(category + "Vertical", GetAttribute(path + "Vertical", "Top"));           
        }

		/// <summary>
		/// Reads at least one node and skips every node that is neither Element nor EndElement,
		/// such as text, whitespace or comments. It stops on the next start or end tag, and returns
		/// false once the reader reaches end of file, including when it is already there.
		/// </summary>
		protected bool Next()
		{
            while (!_reader.EOF)
            {
                _reader.Read();
                XmlNodeType type = _reader.NodeType;
                if (type == XmlNodeType.Element || type == XmlNodeType.EndElement)
                    return true;
            }
            
            return false;
		}
		
		/// <summary>
		/// True when the attribute is present, even if its value is empty.
		/// </summary>
		protected bool ContainsAttribute(string name)
		{
			string value = _reader.GetAttribute(name);
			if (value != null)
				return true;

			return false;
		}

		/// <summary>
		/// Compares with ==, so a null value matches an absent attribute: ContainsAttribute("A",
		/// null) is true when A is missing.
		/// </summary>
		protected bool ContainsAttribute(string name, string value)
		{
			if (value == _reader.GetAttribute(name))
				return true;

			return false;
		}

        protected string GetAttribute(string name)
        {
            return _reader.GetAttribute(name);
        }

        protected string GetAttribute(string name, string defaultValue)
        {
            string value = _reader.GetAttribute(name);
            if (value != null)
                return value;

            return defaultValue;
        }

        /// <summary>
        /// Bad text makes Convert.ToInt32 throw FormatException or OverflowException; the default
        /// is not returned.
        /// </summary>
        protected int GetAttribute(string name, int defaultValue)
        {
            string value = _reader.GetAttribute(name);
            if (value != null)
                return Convert.ToInt32(value);

            return defaultValue;
        }

        protected float GetAttribute(string name, float defaultValue)
        {
            string value = _reader.GetAttribute(name);
            if (value != null)
                return Obmevel.Utils.Converter.ToPoints(value);

            return defaultValue;
        }

        /// <summary>
        /// Convert.ToBoolean accepts only "True" or "False" in any letter case, and throws
        /// FormatException for anything else, such as "1".
        /// </summary>
        protected bool GetAttribute(string name, bool defaultValue)
        {
            string value = _reader.GetAttribute(name);
            if (value != null)
                return Convert.ToBoolean(value);

            return defaultValue;
        }

		protected DateTime GetAttribute(string name, DateTime defaultValue)
		{
			string value = _reader.GetAttribute(name);
			if (value != null)
				return Convert.ToDateTime(value, Obmevel.Utils.Converter.DateTimeFormatInfo);

			return defaultValue;
		}
		
		/// <summary>
		/// Returns the default both when the attribute is absent and when Color.Parse returns null
		/// for its text.
		/// </summary>
		protected Color GetAttribute(string name, Color defaultValue)
		{
			string value = _reader.GetAttribute(name);
			if (value != null)
			{
				Color color = Color.Parse(value);
				if (color != null)
					return color;
			}

			return defaultValue;
		}

        protected class PropertyCollection : Dictionary<string, object>
        {
            /// <summary>
            /// Returns the stored object, or the default for a missing key. A key stored with a
            /// null value returns null, not the default.
            /// </summary>
            public object GetValue(string key, object defaultValue)
            {
                if (this.ContainsKey(key))
                    return this[key];

                return defaultValue;
            }

            /// <summary>
            /// The typed overloads unbox the stored value, so a key must be read as the type it was
            /// stored as. A float under "Bounds.X" read with an int default throws
            /// InvalidCastException, because unboxing does not convert.
            /// </summary>
            public T GetValue<T>(string key, T defaultValue)
            {
                return (T) GetValue(key, defaultValue as object);
            }

            public string GetValue(string key, string defaultValue)
            {
                return (string) GetValue(key, defaultValue as object);
            }

            public int GetValue(string key, int defaultValue)
            {
                return (int) GetValue(key, defaultValue as object);
            }

            public float GetValue(string key, float defaultValue)
            {
                return (float) GetValue(key, defaultValue as object);
            }

            public bool GetValue(string key, bool defaultValue)
            {
                return (bool) GetValue(key, defaultValue as object);
            }

            public Color GetValue(string key, Color defaultValue)
            {
                return (Color) GetValue(key, defaultValue as object);
            }

			/// <summary>
			/// Inserts or replaces, so a later load of the same key overwrites the earlier value.
			/// </summary>
			public void SetValue(string key, object value)
			{
				if (this.ContainsKey(key))
					this[key] = value;
				else
					this.Add(key, value);
			}

			public void SetValue(string key, string value)
			{
				this.SetValue(key, value as object);
			}

			public void SetValue(string key, int value)
			{
				this.SetValue(key, value as object);
			}

			public void SetValue(string key, float value)
			{
				this.SetValue(key, value as object);
			}

			public void SetValue(string key, bool value)
			{
				this.SetValue(key, value as object);
			}

			public void SetValue(string key, Color value)
			{
				this.SetValue(key, value as object);
			}
        }
	}
}
