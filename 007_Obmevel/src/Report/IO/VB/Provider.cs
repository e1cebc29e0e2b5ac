/*
 * Supplies Visual Basic syntax to a code generator. The Format methods build expression strings
 * such as declarations, constructor calls, casts and literals, and the Write methods emit finished
 * lines to Writer, which must be assigned first. A null result acts as a failure marker that
 * travels outward. FormatParameters returns null if any argument is null, the constructor, method
 * and array formatters return null for null parameters, and WriteStatement skips null parts, so
 * one unformattable value drops the whole statement. Encoding and path come from the report's VB
 * preferences.
 */
using System;
using System.Collections;
using System.Text;
using System.IO;
using System.Drawing;

using Obmevel.Utils;
using Obmevel.Report.Style;
using FontStyle = System.Drawing.FontStyle;

namespace Obmevel.Report.IO.VB {
	
	public class Provider : Lang.IProvider {
		private IReport _report;
		private TextWriter _writer;
		
		public Provider(IReport report) {
			_report = report;
			_writer = null;
		}

		// Writer
		public TextWriter Writer {
			get {
				return _writer;
			}
			set {
				_writer = value;
			}
		}

		// *** Implements IProvider *********************************************

		// Encoding
		public Encoding GetEncoding() {
			return _report.Preferences.VB.Encoding;
		}

		// Path
		public string GetPath() {
			return _report.Preferences.VB.Path;
		}

		// Formatters
		public void WriteComment(string value, int indent) {
			if (value != null && value.Length > 0) {
				// The dash run grows with depth: indent 2 writes ' --- followed by the text.
				_writer.WriteLine("' " + new string('-', indent + 1) + " " + value);
			}
		}

		public void WriteStatement(string value) {
			if (value != null) {
				_writer.WriteLine(value);
			}
		}

		public void WriteStatement(string lvalue, string rvalue) {
			if (lvalue != null && rvalue != null) {
				_writer.WriteLine(lvalue + " = " + rvalue);
			}
		}

		// Null Literal
		public string FormatNull() {
			return "Nothing";
		}

		public string FormatObject(string classType, string objectName) {
			return "Dim " + objectName + " As " + classType;
		}

		public string FormatConstructor(string classType) {
			return "New " + classType + "()";
		}

		public string FormatConstructor(string classType, string parameters) {
			if (parameters != null) {
				return "New " + classType + "(" + parameters + ")";
			}
			
			return null;
		}

		public string FormatArray(string classType, string parameters) {
			if (parameters != null) {
				return "New " + classType + "() {" + parameters + "}";
			} 
			
			return null;
		}
		
		public string FormatMethod(string objectName, string methodName) {
			return objectName + "." + methodName + "()";
		}
		
		public string FormatMethod(string objectName, string methodName, string parameters) {
			if (parameters != null) {
				return objectName + "." + methodName + "(" + parameters + ")";
			}
			
			return null;
		}
		
		public string FormatProperty(string objectName, string propertyName) {
			return objectName + "." + propertyName;
		}
		
		public string FormatType(string classType, string objectName) {
			// CType is the VB cast, giving CType(obj, Type).
			return "CType(" + objectName + ", " + classType + ")";
		}
		
		public string FormatParameters(string[] parameters) {
			if (parameters != null) {
				// An empty array gives an empty string, not null.
				string value = "";
				
				for (int i=0,j=parameters.Length; i<j; ++i) {
					if (parameters[i] == null) {
						return null;
					}
					
					value += parameters[i];
					
					if (i < j - 1) {
						value += ", ";
					}
				}
				
				return value;
			}
			
			return null;
		}
		
		public string FormatValue(string value) {
			// Null or empty text yields null, which suppresses the statement; the text is quoted
			// as it stands, with escaping done separately by EscapeString.
			if (value != null && value.Length > 0) {
				return "\"" + value + "\"";
			}
			
			return null;
		}
		
		public string FormatValue(int value) {
			return value.ToString();
		}
		
		public string FormatValue(float value) {
			// Whole numbers are written bare and fractional ones get the F suffix: 3.0f yields
			// just the number, 1.5f the number followed by F.
			if (value == (int) value) {
				return value.ToString(Converter.NumberFormatInfo);
			}
			
			return value.ToString(Converter.NumberFormatInfo) + "F";
		}

		public string FormatValue(float[] values) {
			if (values != null) {
				int size = values.Length;
				string[] strings = new string[size];
				
				for (int i=0; i<size; ++i) {
					strings[i] = FormatValue(values[i]);
				}
				
				return FormatParameters(strings);
			}
			
			return null;
		}
		
		public string FormatValue(bool value) {
			if (value) {
				return "True";
			}
			
			return "False";
		}
		
		public string FormatValue(PointF value) {
			string classType = "System.Drawing.PointF";
			string[] parameters = {
									FormatValue(value.X),
									FormatValue(value.Y)
								  };
			return FormatConstructor(classType, FormatParameters(parameters));
		}
		
		/// <summary>
		/// Uses the seven-argument DateTime constructor, so milliseconds are kept.
		/// </summary>
		public string FormatValue(DateTime value) {
			string classType = "System.DateTime";
			string[] parameters = {
									value.Year.ToString(),
									value.Month.ToString(),
									value.Day.ToString(),
									value.Hour.ToString(),
									value.Minute.ToString(),
									value.Second.ToString(),
									value.Millisecond.ToString()
								  };
			return FormatConstructor(classType, FormatParameters(parameters));
		}

		public string FormatValue(Color value) {
			// Transparent uses the named constant, opaque colors the three-argument FromArgb, and
			// the rest include alpha: alpha 128 with red 255 gives
			// System.Drawing.Color.FromArgb(128, 255, 0, 0).
			if (value != Color.Transparent) {
				if (value.A == 255) {
					string classType = "System.Drawing.Color";
					string methodName = "FromArgb";
					string[] parameters = {
											value.R.ToString(),
											value.G.ToString(),
											value.B.ToString(),
										  };
					return FormatMethod(classType, methodName, FormatParameters(parameters));
				}
				
				string classType2 = "System.Drawing.Color";
				string methodName2 = "FromArgb";
				string[] parameters2 = {
										value.A.ToString(),
										value.R.ToString(),
										value.G.ToString(),
										value.B.ToString(),
									  };
				return FormatMethod(classType2, methodName2, FormatParameters(parameters2));
			}
			
			return "System.Drawing.Color.Transparent";
		}
		
		public string FormatValue(FontStyle value) {
			bool b = (((int) value) & ((int) FontStyle.Bold)) == ((int) FontStyle.Bold);
			bool i = (((int) value) & ((int) FontStyle.Italic)) == ((int) FontStyle.Italic);
			bool u = (((int) value) & ((int) FontStyle.Underline)) == ((int) FontStyle.Underline);
			bool s = (((int) value) & ((int) FontStyle.Strikeout)) == ((int) FontStyle.Strikeout);
			
			// Regular is zero, so starting from it and appending Or terms keeps the value exact:
			// Bold plus Italic becomes Regular Or Bold Or Italic, each fully qualified.
			string result = "System.Drawing.FontStyle.Regular";
			
			if (b)
				result += " Or System.Drawing.FontStyle.Bold";
			if (i)
				result += " Or System.Drawing.FontStyle.Italic";
			if (u)
				result += " Or System.Drawing.FontStyle.Underline";
			if (s)
				result += " Or System.Drawing.FontStyle.Strikeout";
			
			return result;
		}
		
		public string FormatValue(Hashtable names, IStyle value) {
			// Returns the variable name recorded for an already generated style; a style missing
			// from the table gives null, which drops statements that reference it.
			if (value != null && names.Contains(value)) {
				return (string) names[value];
			}
			
			return null;
		}
		
		/// <summary>
		/// Produces the inside of a VB string literal: quotes are doubled, and tab, carriage return
		/// and line feed close the literal, concatenate vbTab, vbCr or vbLf, and reopen it. Text
		/// with a line feed between a and b thus becomes a" + vbLf + "b, which reads correctly once
		/// wrapped in quotes.
		/// </summary>
		public string EscapeString(string text) {
			StringBuffer line = new StringBuffer(50);
			int size = text.Length;
			
			for (int i=0; i<size; ++i) {
				char ch = text[i];
				
				switch (ch) {
					case '\t' : line.Add("\" + vbTab + \""); break;
					case '\r' : line.Add("\" + vbCr + \""); break;
					case '\n' : line.Add("\" + vbLf + \""); break;
					case '"' : line.Add("\"\""); break;
					default : line.Add(ch); break;
				}
			}
			
			return line.ToString();
		}
	}
	
}
