/*
 * Declares a code emitter that writes comments and statements to Writer and turns class names,
 * object names, parameters and values into expression text. The Format methods return strings
 * instead of writing them, so a caller composes them first and then hands the result to
 * WriteStatement.
 */
namespace Obmevel.Report.IO.Lang
{
 #region Using directives

 using System;
 using System.IO;

 using System.Text;
 using System.Collections;
 using System.Drawing;
 using Obmevel.Report.Style;
 #endregion

 public interface IProvider
 {
  TextWriter Writer { get; set; }

  Encoding GetEncoding();
  string GetPath();

  void WriteComment(string value, int indent);

  void WriteStatement(string value);
  /// <summary>
  /// The lvalue and rvalue form builds an assignment from two already formatted strings.
  /// </summary>
  void WriteStatement(string lvalue, string rvalue);
  
  string FormatNull();
  string FormatObject(string classType, string objectName);

  string FormatConstructor(string classType);
  string FormatConstructor(string classType, string parameters);

  string FormatArray(string classType, string parameters);

  string FormatMethod(string objectName, string methodName);
  string FormatMethod(string objectName, string methodName, string parameters);

  string FormatProperty(string objectName, string propertyName);

  string FormatType(string classType, string objectName);

  /// <summary>
  /// Joins already formatted parameter strings into the single parameters string the constructor,
  /// array and method formatters take.
  /// </summary>
  string FormatParameters(string[] parameters);

  string FormatValue(string value);
  string FormatValue(int value);
  string FormatValue(float value);
  string FormatValue(float[] values);
  string FormatValue(bool value);
  string FormatValue(PointF point);
  string FormatValue(DateTime value);
  string FormatValue(Color value);
  string FormatValue(FontStyle value);
  /// <summary>
  /// Unlike the other overloads, a style is formatted together with a Hashtable of names.
  /// </summary>
  string FormatValue(Hashtable names, IStyle value);

  string EscapeString(string text);
 }
}
