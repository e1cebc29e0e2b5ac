/*
 * Opening tag element with its name, attributes and self-closing flag, plus typed lookups that
 * convert an attribute's value or fall back to a default when the attribute is absent or has a
 * null Value.
 */
using System;

using Obmevel.Graphics;
using Obmevel.Utils;

namespace Obmevel.Readers.HTML {
	internal class StartTag : Element {

		private string _name;
		private AttributeCollection _attributes;
		private bool _closed;

		public StartTag(string name) {
			_name = name;
			_attributes = new AttributeCollection();
		}

		public override ElementType Type {
			get { return ElementType.StartTag; }
		}

		public string Name {
			get { return _name; }
		}

		public AttributeCollection Attributes {
			get { return _attributes; }
		}

		/// <summary>
		/// Set by Reader when a '/' appears anywhere among the attributes before '&gt;'.
		/// </summary>
		public bool Closed {
			get { return _closed; }
			set { _closed = value; }
		}

		public bool ContainsAttribute(string name) {
			if (_attributes.GetItem(name) != null) {
				return true;
			}
			return false;
		}

		public string GetAttribute(string name, string defaultValue) {
			Attribute attribute = _attributes.GetItem(name);
			if (attribute != null) {
				string value = attribute.Value;
				if (value != null) {
					return value;
				}
			}
			return defaultValue;
		}

		public int GetAttribute(string name, int defaultValue) {
			Attribute attribute = _attributes.GetItem(name);
			if (attribute != null) {
				string value = attribute.Value;
				if (value != null) {
					// Convert.ToInt32 throws FormatException or OverflowException for text such as
					// "10px" instead of returning the default.
					return Convert.ToInt32(value);
				}
			}
			return defaultValue;
		}

		public float GetAttribute(string name, float defaultValue) {
			Attribute attribute = _attributes.GetItem(name);
			if (attribute != null) {
				string value = attribute.Value;
				if (value != null) {
					return Convert.ToSingle(value, Converter.NumberFormatInfo);
				}
			}
			return defaultValue;
		}

		public bool GetAttribute(string name, bool defaultValue) {
			Attribute attribute = _attributes.GetItem(name);
			if (attribute != null) {
				string value = attribute.Value;
				if (value != null) {
					// Convert.ToBoolean accepts only "true" or "false" in any case and throws on
					// other text such as "1".
					return Convert.ToBoolean(value);
				}
			}
			return defaultValue;
		}

		public Color GetAttribute(string name, Color defaultValue) {
			Attribute attribute = _attributes.GetItem(name);
			if (attribute != null) {
				string value = attribute.Value;
				if (value != null) {
					// Names are tried lowercased first, so "Red" finds the table entry; other text
					// goes to Color.Parse, and the default is used only if both give null.
					Color color = Colors.GetColor(value.ToLower());
					if (color == null) {
						color = Color.Parse(value);
					}
					if (color != null) {
						return color;
					}
				}
			}
			return defaultValue;
		}

	}

}
