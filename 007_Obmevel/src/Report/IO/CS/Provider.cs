/*
 * Turns values and expressions into C# source fragments and writes them as lines to Writer. The
 * Format methods return strings that nest inside one another. A null result stands for a value
 * that cannot be written: FormatParameters returns null when any part is null, the constructor,
 * array and method formatters pass that null on, and WriteStatement then writes nothing. Writer
 * starts as null, so it must be assigned before any Write call.
 */
using System;
using System.IO;

using System.Text;
using System.Collections;
using System.Drawing;

using Obmevel.Utils;
using Obmevel.Report.Style;

using Obmevel.Report.IO.Lang;

namespace Obmevel.Report.IO.CS {

	public class Provider : Obmevel.Report.IO.Lang.IProvider {

		private IReport _report;

		private TextWriter _writer;

		public Provider(IReport report) {
			_report = report;
			_writer = null;
		}



		public TextWriter Writer {
			get { return _writer; }
			set { _writer = value; }
		}

		public Encoding GetEncoding() {
			return _report.Preferences.CS.Encoding;
		}

		public string GetPath() {
			return _report.Preferences.CS.Path;
		}



		public void WriteComment(string value, int indent) {
			// Indent 2 puts "// --- " before the text; null or empty text writes nothing.
			if (value != null && value.Length > 0) _writer.WriteLine("// " + new string('-', indent + 1) + " " + value);
		}

		public void WriteStatement(string value) {
			if (value != null) _writer.WriteLine(value + ";");
		}

		public void WriteStatement(string lvalue, string rvalue) {
			if (lvalue != null && rvalue != null) _writer.WriteLine(lvalue + " = " + rvalue + ";");
		}



		public string FormatNull() {
			return "null";
		}


		public string FormatObject(string classType, string objectName) {
			return classType + " " + objectName;
		}



		public string FormatConstructor(string classType) {
			return "new " + classType + "()";
		}

		public string FormatConstructor(string classType, string parameters) {
			// A null parameter string means an inner value could not be formatted, so the whole
			// expression becomes null.
			if (parameters != null) return "new " + classType + "(" + parameters + ")";
			return null;
		}

		public string FormatArray(string classType, string parameters) {
			if (parameters != null) return "new " + classType + "[] {" + parameters + "}";
			return null;
		}



		public string FormatMethod(string objectName, string methodName) {
			return objectName + "." + methodName + "()";
		}

		public string FormatMethod(string objectName, string methodName, string parameters) {
			if (parameters != null) return objectName + "." + methodName + "(" + parameters + ")";
			return null;
		}



		public string FormatProperty(string objectName, string propertyName) {
			return objectName + "." + propertyName;
		}


		public string FormatType(string classType, string objectName) {
			return "((" + classType + ")" + objectName + ")";
		}


		/// <summary>
		/// Joins the parts with ", ". An empty array gives "" rather than null, so
		/// FormatConstructor then produces an empty argument list.
		/// </summary>
		public string FormatParameters(string[] parameters) {

			if (parameters != null) {

				string p = "";
				int k, n = parameters.Length;

				for (k = 0; k < n; k++) {

					if (parameters[k] == null) return null;

					p += parameters[k];

					if (k < n - 1) p += ", ";

				}

				return p;
			}

			return null;
		}



		public string FormatValue(string value) {
			// Only adds the quotes; escaping is done separately by EscapeString. Null or empty
			// text gives null.
			if (value != null && value.Length > 0) return "\"" + value + "\"";
			return null;
		}

		public string FormatValue(int value) {
			return value.ToString();
		}

		public string FormatValue(float value) {
			// Whole values are written without a suffix: 2.0 becomes "2", which C# converts to
			// float, while 2.5 becomes "2.5F".
			if (value == (int)value) return value.ToString(Converter.NumberFormatInfo);
			return value.ToString(Converter.NumberFormatInfo) + "F";
		}

		public string FormatValue(float[] values) {

			if (values != null) {

				int count = values.Length;

				string[] p = new string[count];

				for (int k = 0; k < count; k++) {
					p[k] = FormatValue(values[k]);
				}

				return FormatParameters(p);
			}

			return null;

		}

		public string FormatValue(bool value) {
			if (value) return "true";
			return "false";
		}


		public string FormatValue(PointF value) {

			// For X 1 and Y 2.5 the result is "new System.Drawing.PointF(1, 2.5F)".
			string type = "System.Drawing.PointF";

			string[] p = {
				FormatValue(value.X),
				FormatValue(value.Y)
			};

			return FormatConstructor(type, FormatParameters(p));

		}


		public string FormatValue(DateTime value) {

			string type = "System.DateTime";

			// Passes the parts down to milliseconds; finer ticks and the Kind are not carried into
			// the constructor.
			string[] p = {
				value.Year.ToString(),
				value.Month.ToString(),
				value.Day.ToString(),
				value.Hour.ToString(),
				value.Minute.ToString(),
				value.Second.ToString(),
				value.Millisecond.ToString()
			};

			return FormatConstructor(type, FormatParameters(p));

		}


		public string FormatValue(Color value) {

			// Only a value equal to Color.Transparent uses the named member. Opaque colors leave
			// out alpha. A 128, R 255, G 0, B 0 gives "System.Drawing.Color.FromArgb(128, 255, 0,
			// 0)".
			if (!value.Equals(Color.Transparent)) {

				if (value.A == 255) {
					string type = "System.Drawing.Color";
					string method = "FromArgb";
					string[] p = {
						value.R.ToString(),
						value.G.ToString(),
						value.B.ToString()
					};
					return FormatMethod(type, method, FormatParameters(p));
				} else {
					string type = "System.Drawing.Color";
					string method = "FromArgb";
					string[] p = {
						value.A.ToString(),
						value.R.ToString(),
						value.G.ToString(),
						value.B.ToString()
					};
					return FormatMethod(type, method, FormatParameters(p));
				}

			} else return "System.Drawing.Color.Transparent";

		}

		public string FormatValue(FontStyle value) {

			bool bold = ((int)value & (int)FontStyle.Bold) == (int)FontStyle.Bold;
			bool italic = ((int)value & (int)FontStyle.Italic) == (int)FontStyle.Italic;
			bool underline = ((int)value & (int)FontStyle.Underline) == (int)FontStyle.Underline;
			bool strikeout = ((int)value & (int)FontStyle.Strikeout) == (int)FontStyle.Strikeout;

			// Regular is zero, so starting from it leaves the OR-ed result equal to the flags.
			// Bold with Italic becomes "System.Drawing.FontStyle.Regular |
			// System.Drawing.FontStyle.Bold | System.Drawing.FontStyle.Italic".
			string s = "System.Drawing.FontStyle.Regular";

			if (bold == true) s += " | System.Drawing.FontStyle.Bold";
			if (italic == true) s += " | System.Drawing.FontStyle.Italic";
			if (underline == true) s += " | System.Drawing.FontStyle.Underline";
			if (strikeout == true) s += " | System.Drawing.FontStyle.Strikeout";

			return s;

		}


		public string FormatValue(Hashtable names, IStyle value) {

			// names maps each style to the variable name already written for it; a style with no
			// entry gives null.
			if (value != null && names.Contains(value)) return (string)names[value];

			return null;
		}


		/// <summary>
		/// Produces text for use inside a C# quoted literal. Tab, CR, LF, backslash and both quote
		/// marks get a backslash escape, and every other character is copied unchanged.
		/// </summary>
		public string EscapeString(string text) {

			StringBuffer s = new StringBuffer(50);

			for (int k = 0, n = text.Length; k < n; k++) {

				char c = text[k];

				switch (c) {
					case '\t': {
						s.Add('\\');
						s.Add('t');
						break;
					}
					case '\r': {
						s.Add('\\');
						s.Add('r');
						break;
					}
					case '\n': {
						s.Add('\\');
						s.Add('n');
						break;
					}
					case '\\': {
						s.Add('\\');
						s.Add('\\');
						break;
					}
					case '\'': {
						s.Add('\\');
						s.Add('\'');
						break;
					}
					case '"': {
						s.Add('\\');
						s.Add('"');
						break;
					}
					default: {
						s.Add(c);
						break;
					}
				}

			}

			return s.ToString();
		}


	}

}
