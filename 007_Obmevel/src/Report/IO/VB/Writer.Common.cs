/*
 * Generates the lines of a Visual Basic script that rebuilds the report: every Save method and
 * visitor override writes statements to _writer that recreate one part of it when run. Shared
 * resources are declared before the sections under ids from a GeneralCollector, and later
 * statements refer to them by names such as penN, brushN or styleN looked up in that same
 * collector, so _gc must be filled before the section walk. During the walk each container's
 * Process pushes a Symbol naming its script variable and the matching Exit pops it, so leaf
 * elements take their container's name from the top of _symbols. Kinds of element are numbered
 * through _indexes, while repeated children such as rows and cells are numbered through counters
 * held in their parent's ContentSymbol. Most properties are written only when they differ from a
 * fixed value, which keeps the script short.
 */
#region Using directives

using System;
using System.Collections.Generic;
using Obmevel.Graphics;
using Obmevel.Report;
using Obmevel.Report.Attachments;
using Obmevel.Report.Bookmarks;
using Obmevel.Report.Collectors;
using Obmevel.Report.Preferences.PDF;
using Obmevel.Report.Preferences.Printing;
using Obmevel.Report.Section;
using Obmevel.Report.Text;
using Obmevel.Utils;

#endregion

namespace Obmevel.Report.IO.VB
{
	partial class Writer
	{
		/// <summary>
		/// Writes the document metadata as assignments on report.Info, after a blank separator
		/// line. Each text field is skipped when null or empty, so the script leaves those fields
		/// as constructed. Created is always written, and Modified only when it differs from
		/// Created, so equal timestamps yield a single Created line. Every string passes through
		/// EscapeString before FormatValue, so quotes, tabs and line breaks become valid VB string
		/// expressions.
		/// </summary>
		private void SaveInfo()
		{
			IInfo info = _report.Info;
			_writer.WriteLine();
			if (!String.IsNullOrEmpty(info.Title))
				_writer.WriteLine("report.Info.Title = " + FormatValue(EscapeString(info.Title)));
			if (!String.IsNullOrEmpty(info.Subject))
				_writer.WriteLine("report.Info.Subject = " + FormatValue(EscapeString(info.Subject)));
			if (!String.IsNullOrEmpty(info.Author))
				_writer.WriteLine("report.Info.Author = " + FormatValue(EscapeString(info.Author)));
			if (!String.IsNullOrEmpty(info.Manager))
				_writer.WriteLine("report.Info.Manager = " + FormatValue(EscapeString(info.Manager)));
			if (!String.IsNullOrEmpty(info.Company))
				_writer.WriteLine("report.Info.Company = " + FormatValue(EscapeString(info.Company)));
			if (!String.IsNullOrEmpty(info.Creator))
				_writer.WriteLine("report.Info.Creator = " + FormatValue(EscapeString(info.Creator)));
			if (!String.IsNullOrEmpty(info.Copyright))
				_writer.WriteLine("report.Info.Copyright = " + FormatValue(EscapeString(info.Copyright)));
			if (!String.IsNullOrEmpty(info.Category))
				_writer.WriteLine("report.Info.Category = " + FormatValue(EscapeString(info.Category)));
			if (!String.IsNullOrEmpty(info.Keywords))
				_writer.WriteLine("report.Info.Keywords = " + FormatValue(EscapeString(info.Keywords)));
			if (!String.IsNullOrEmpty(info.Comments))
				_writer.WriteLine("report.Info.Comments = " + FormatValue(EscapeString(info.Comments)));
			// Created has no emptiness test because a DateTime always holds a value; FormatValue
			// writes it as a New DateTime call with year, month, day, hour, minute and second.
			_writer.WriteLine("report.Info.Created = " + FormatValue(info.Created));
			if (!info.Modified.Equals(info.Created))
				_writer.WriteLine("report.Info.Modified = " + FormatValue(info.Modified));
			// Custom properties are reachable only through the concrete Info class, so the
			// interface is cast, and the cast throws InvalidCastException if Info is some other
			// IInfo implementation. Each pair becomes one AddProperty call, in the enumeration
			// order of Properties.
			foreach (KeyValuePair<string, string> property in ((Info) info).Properties)
			{
				SaveInfoProperty(property);
			}
		}

		/// <summary>
		/// Writes report.Info.AddProperty(key, value); both parts are escaped, and a null value is
		/// written as Nothing by FormatValue.
		/// </summary>
		private void SaveInfoProperty(KeyValuePair<string, string> property)
		{
			_writer.WriteLine("report.Info.AddProperty(" + FormatValue(EscapeString(property.Key)) + ", " + FormatValue(EscapeString(property.Value)) + ")");
		}

		/// <summary>
		/// Writes the three preference groups in a fixed order, PDF, XPS and printing, after one
		/// blank line; the overload that runs is chosen by the static type of each property.
		/// </summary>
		private void SavePreferences()
		{
			_writer.WriteLine();
			SavePreferences(_report.Preferences.PDF);
			SavePreferences(_report.Preferences.XPS);
			SavePreferences(_report.Preferences.Printing);
		}

		/// <summary>
		/// PDF preferences are split into info, viewer and encryption settings, each written by its
		/// own overload in that order.
		/// </summary>
		private void SavePreferences(Obmevel.Report.Preferences.PDF.IPreferences preferences)
		{
			SaveInfo(preferences.Info);
			SaveViewer(preferences.Viewer);
			SaveEncryptor(preferences.Encryptor);
		}

		/// <summary>
		/// AuthorType is written as a qualified enum member name taken from its ToString, so a
		/// value named X becomes Obmevel.Report.Preferences.PDF.AuthorType.X and the member names
		/// must exist on the script side.
		/// </summary>
		private void SaveInfo(Obmevel.Report.Preferences.PDF.IInfo info)
		{
			_writer.WriteLine("report.Preferences.PDF.Info.AuthorType = Obmevel.Report.Preferences.PDF.AuthorType." + info.AuthorType);
			_writer.WriteLine("report.Preferences.PDF.Info.ShowCreator = " + FormatValue(info.ShowCreator));
		}

		/// <summary>
		/// All five viewer flags are written unconditionally as True or False, so the script sets
		/// them even when they match the values the object starts with.
		/// </summary>
		private void SaveViewer(Obmevel.Report.Preferences.PDF.IViewer viewer)
		{
			_writer.WriteLine("report.Preferences.PDF.Viewer.HideToolbar = " + FormatValue(viewer.HideToolbar));
			_writer.WriteLine("report.Preferences.PDF.Viewer.HideMenubar = " + FormatValue(viewer.HideMenubar));
			_writer.WriteLine("report.Preferences.PDF.Viewer.HideWindowUI = " + FormatValue(viewer.HideWindowUI));
			_writer.WriteLine("report.Preferences.PDF.Viewer.FitWindow = " + FormatValue(viewer.FitWindow));
			_writer.WriteLine("report.Preferences.PDF.Viewer.CenterWindow = " + FormatValue(viewer.CenterWindow));
		}

		/// <summary>
		/// Encryption settings are written only when something is set: an owner password, a user
		/// password, or permissions reported as restricted by the concrete Permissions class.
		/// Otherwise no line appears and the script leaves the encryptor as constructed. When
		/// written, the cipher comes first, then the passwords, then all four permission flags.
		/// </summary>
		private void SaveEncryptor(Obmevel.Report.Preferences.PDF.IEncryptor encryptor)
		{
			if (encryptor.Password.Owner != null || encryptor.Password.User != null || ((Obmevel.Report.Preferences.PDF.Permissions) encryptor.Permissions).Restricted())
			{
				_writer.WriteLine("report.Preferences.PDF.Encryptor.Cipher = Obmevel.Report.Preferences.PDF.Cipher." + encryptor.Cipher);
				SavePassword(encryptor.Password);
				SavePermissions(encryptor.Permissions);
			}
		}

		/// <summary>
		/// A null password writes no line, while an empty string still becomes an empty VB literal,
		/// since only null is tested here.
		/// </summary>
		private void SavePassword(Obmevel.Report.Preferences.PDF.IPassword password)
		{
			if (password.Owner != null)
				_writer.WriteLine("report.Preferences.PDF.Encryptor.Password.Owner = " + FormatValue(EscapeString(password.Owner)));
			if (password.User != null)
				_writer.WriteLine("report.Preferences.PDF.Encryptor.Password.User = " + FormatValue(EscapeString(password.User)));
		}

		/// <summary>
		/// All four permission flags are written each time this runs, which happens only from
		/// SaveEncryptor's guarded branch.
		/// </summary>
		private void SavePermissions(Obmevel.Report.Preferences.PDF.IPermissions permissions)
		{
			_writer.WriteLine("report.Preferences.PDF.Encryptor.Permissions.Add = " + FormatValue(permissions.Add));
			_writer.WriteLine("report.Preferences.PDF.Encryptor.Permissions.Copy = " + FormatValue(permissions.Copy));
			_writer.WriteLine("report.Preferences.PDF.Encryptor.Permissions.Modify = " + FormatValue(permissions.Modify));
			_writer.WriteLine("report.Preferences.PDF.Encryptor.Permissions.Print = " + FormatValue(permissions.Print));
		}

		/// <summary>
		/// XPS preferences carry only the creator type, written as one qualified enum assignment.
		/// </summary>
		private void SavePreferences(Obmevel.Report.Preferences.XPS.IPreferences preferences)
		{
			SaveInfo(preferences.Info);
		}

		private void SaveInfo(Obmevel.Report.Preferences.XPS.IInfo info)
		{
			_writer.WriteLine("report.Preferences.XPS.Info.CreatorType = Obmevel.Report.Preferences.XPS.CreatorType." + info.CreatorType);
		}

		/// <summary>
		/// Paper size and orientation are written as enum member names and FitToMargins as True or
		/// False; none of the three is skipped.
		/// </summary>
		private void SavePreferences(Obmevel.Report.Preferences.Printing.IPreferences preferences)
		{
			_writer.WriteLine("report.Preferences.Printing.PaperSize = Obmevel.Report.Preferences.Printing.PaperSize." + preferences.PaperSize);
			_writer.WriteLine("report.Preferences.Printing.PaperOrientation = Obmevel.Report.Preferences.Printing.PaperOrientation." + preferences.PaperOrientation);
			_writer.WriteLine("report.Preferences.Printing.FitToMargins = " + FormatValue(preferences.FitToMargins));
		}

		/// <summary>
		/// A blank line separates the attachment block only when there is at least one attachment,
		/// so an empty list leaves no trace in the script.
		/// </summary>
		private void SaveAttachments()
		{
			if (_report.Attachments.Count > 0)
				_writer.WriteLine();
			foreach (Attachment attachment in _report.Attachments)
			{
				SaveAttachment(attachment);
			}
		}

		/// <summary>
		/// When the report has an AttachmentSaver and it returns a non-null reference, the content
		/// is referenced through that string; otherwise the line points at the fixed relative path
		/// ../Attachments/attachment. In both cases the name, MIME type and description follow as
		/// escaped AttachFile arguments, and null ones become Nothing.
		/// </summary>
		private void SaveAttachment(Attachment attachment)
		{
			if (_report.AttachmentSaver != null)
			{
				// The saver receives content, name, MIME type and description and returns the
				// string to place in the script, or null to fall back to the fixed path.
				String s = _report.AttachmentSaver.Save(attachment.Content, attachment.Name, attachment.MimeType, attachment.Description);
				if (s != null)
				{
					_writer.WriteLine("report.AttachFile(" + FormatValue(EscapeString(s)) + ", " + FormatValue(EscapeString(attachment.Name)) + ", " + FormatValue(EscapeString(attachment.MimeType)) + ", " + FormatValue(EscapeString(attachment.Description)) + ")");
					// Returning here keeps the fallback AttachFile line from being written a
					// second time for the same attachment.
					return;
				}
			}
			_writer.WriteLine("report.AttachFile(" + FormatValue("../Attachments/attachment") + ", " + FormatValue(EscapeString(attachment.Name)) + ", " + FormatValue(EscapeString(attachment.MimeType)) + ", " + FormatValue(EscapeString(attachment.Description)) + ")");
		}

		/// <summary>
		/// Collects every image, metafile, pen, brush, font and style used by the report with a
		/// GeneralCollector, then declares one VB variable per resource. The collector's integer
		/// ids become the suffix of each variable name and are looked up again in _gc by the later
		/// writers, so this must run before SaveSections.
		/// </summary>
		private void SaveResources()
		{
			// Gets all resources
			_gc = new GeneralCollector();
			// The report walks itself with the collector as visitor; after this call each
			// collection in _gc maps a resource to its id.
			_report.Process(_gc);

			// Images
			if (_gc.Images.Count > 0)
				_writer.WriteLine();
			// Images are declared first because texture brushes and content elements refer to them
			// as imageN, and a VB local has to be declared before a later line can use it.
			foreach (KeyValuePair<Obmevel.Graphics.Image, int> item in _gc.Images)
			{
				SaveImage(item.Key, item.Value);
			}
			// Metafiles
			if (_gc.Metafiles.Count > 0)
				_writer.WriteLine();
			foreach (KeyValuePair<Obmevel.Graphics.Metafile, int> item in _gc.Metafiles)
			{
				SaveMetafile(item.Key, item.Value);
			}
			// Pens
			if (_gc.Pens.Count > 0)
				_writer.WriteLine();
			foreach (KeyValuePair<Obmevel.Graphics.Pen, int> item in _gc.Pens)
			{
				SavePen(item.Key, item.Value);
			}
			// Brushes
			if (_gc.Brushes.Count > 0)
				_writer.WriteLine();
			// Brushes follow images because a texture brush's constructor names an imageN variable
			// declared above.
			foreach (KeyValuePair<Obmevel.Graphics.Brush, int> item in _gc.Brushes)
			{
				SaveBrush(item.Key, item.Value);
			}
			// Fonts
			if (_gc.Fonts.Count > 0)
				_writer.WriteLine();
			foreach (KeyValuePair<Obmevel.Graphics.Font, int> item in _gc.Fonts)
			{
				SaveFont(item.Key, item.Value);
			}
			// Styles
			if (_gc.Styles.Count > 0)
				_writer.WriteLine();
			// Styles come last because each style's constructor refers to a fontN and a brushN
			// variable, and its Highlight to another brushN, all declared above.
			foreach (KeyValuePair<Obmevel.Report.Text.Style, int> item in _gc.Styles)
			{
				SaveStyle(item.Key, item.Value);
			}
		}

		/// <summary>
		/// Declares imageN. An ImageSaver that returns a string supplies the constructor argument;
		/// with no saver or a null result the argument is ../Images/image followed by the id, e.g.
		/// id 3 gives ../Images/image3.
		/// </summary>
		private void SaveImage(Obmevel.Graphics.Image image, int id)
		{
			if (_report.ImageSaver != null)
			{
				// A null result from the saver is treated the same as having no saver at all.
				String s = _report.ImageSaver.Save(image);
				if (s != null)
				{
					_writer.WriteLine("Dim image" + id + " As Obmevel.Graphics.Image = New Obmevel.Graphics.Image(" + FormatValue(EscapeString(s)) + ")");
					return;
				}
			}
			_writer.WriteLine("Dim image" + id + " As Obmevel.Graphics.Image = New Obmevel.Graphics.Image(" + FormatValue("../Images/image" + id) + ")");
		}

		/// <summary>
		/// Same scheme as SaveImage for metafiles: the saver's string when available, else
		/// ../Metafiles/metafile plus the id, e.g. ../Metafiles/metafile2 for id 2.
		/// </summary>
		private void SaveMetafile(Obmevel.Graphics.Metafile metafile, int id)
		{
			if (_report.MetafileSaver != null)
			{
				String s = _report.MetafileSaver.Save(metafile);
				if (s != null)
				{
					_writer.WriteLine("Dim metafile" + id + " As Obmevel.Graphics.Metafile = New Obmevel.Graphics.Metafile(" + FormatValue(EscapeString(s)) + ")");
					return;
				}
			}
			_writer.WriteLine("Dim metafile" + id + " As Obmevel.Graphics.Metafile = New Obmevel.Graphics.Metafile(" + FormatValue("../Metafiles/metafile" + id) + ")");
		}

		/// <summary>
		/// Chooses the shortest constructor that reproduces the pen. When dash style, cap, join and
		/// miter limit equal Solid, Flat, Miter and 10, only color and width are written: width 1
		/// with a named color becomes a shared Pens member, e.g. Pens.Red, and width 2.5 with an
		/// unnamed color becomes New Pen(New Color(r, g, b), 2.5F). Any other combination falls
		/// through to the six-argument constructor.
		/// </summary>
		private void SavePen(Obmevel.Graphics.Pen pen, int id)
		{
			// Color.Name is null for colors without a name; a non-null name is pasted directly
			// after Pens. or Colors., so a member of that name has to exist there for the script
			// to compile.
			string name = pen.Color.Name;
			if (pen.Style == DashStyle.Solid && pen.Cap == LineCap.Flat && pen.Join == LineJoin.Miter && pen.MiterLimit == 10)
			{
				// Width is compared exactly with 1; any other width, e.g. 1.5, takes the
				// two-argument constructor.
				if (pen.Width == 1)
				{
					if (name != null)
						_writer.WriteLine("Dim pen" + id + " As Obmevel.Graphics.Pen = Obmevel.Graphics.Pens." + name);
					else
						_writer.WriteLine("Dim pen" + id + " As Obmevel.Graphics.Pen = New Obmevel.Graphics.Pen(New Obmevel.Graphics.Color(" + FormatColor(pen.Color) + "))");
				}
				else
				{
					if (name != null)
						_writer.WriteLine("Dim pen" + id + " As Obmevel.Graphics.Pen = New Obmevel.Graphics.Pen(Obmevel.Graphics.Colors." + name + ", " + FormatValue(pen.Width) + ")");
					else
						_writer.WriteLine("Dim pen" + id + " As Obmevel.Graphics.Pen = New Obmevel.Graphics.Pen(New Obmevel.Graphics.Color(" + FormatColor(pen.Color) + "), " + FormatValue(pen.Width) + ")");
				}
			}
			else
			{
				// Non-default geometry needs every argument, so dash style, cap and join are
				// written as enum member names and the miter limit as a number.
				if (name != null)
					_writer.WriteLine("Dim pen" + id + " As Obmevel.Graphics.Pen = New Obmevel.Graphics.Pen(Obmevel.Graphics.Colors." + name + ", " + FormatValue(pen.Width) + ", Obmevel.Graphics.DashStyle." + pen.Style + ", Obmevel.Graphics.LineCap." + pen.Cap + ", Obmevel.Graphics.LineJoin." + pen.Join + ", " + FormatValue(pen.MiterLimit) + ")");
				else
					_writer.WriteLine("Dim pen" + id + " As Obmevel.Graphics.Pen = New Obmevel.Graphics.Pen(New Obmevel.Graphics.Color(" + FormatColor(pen.Color) + "), " + FormatValue(pen.Width) + ", Obmevel.Graphics.DashStyle." + pen.Style + ", Obmevel.Graphics.LineCap." + pen.Cap + ", Obmevel.Graphics.LineJoin." + pen.Join + ", " + FormatValue(pen.MiterLimit) + ")");
			}
		}

		/// <summary>
		/// Declares brushN with the constructor that matches the brush's Type, casting to the
		/// concrete class to reach its fields; a Type not listed in the switch writes no line.
		/// </summary>
		private void SaveBrush(Obmevel.Graphics.Brush brush, int id)
		{
			switch (brush.Type)
			{
				case BrushType.SolidColor:
					// A named solid color maps to a shared Brushes member declared as Brush; an
					// unnamed one is constructed from its components, e.g. A=128, R=10, G=20, B=30
					// gives New Color(128, 10, 20, 30).
					SolidColorBrush solidColorBrush = (SolidColorBrush) brush;
					string name = solidColorBrush.Color.Name;
					if (name != null)
						_writer.WriteLine("Dim brush" + id + " As Obmevel.Graphics.Brush = Obmevel.Graphics.Brushes." + name);
					else
						_writer.WriteLine("Dim brush" + id + " As Obmevel.Graphics.SolidColorBrush = New Obmevel.Graphics.SolidColorBrush(New Obmevel.Graphics.Color(" + FormatColor(solidColorBrush.Color) + "))");
					break;
				case BrushType.Hatch:
					// Hatch brushes test the two colors' names separately, giving four constructor
					// forms: each color is written as a Colors member when it has a name and as
					// New Color(...) from its components when not.
					HatchBrush hatchBrush = (HatchBrush) brush;
					string foreColor = hatchBrush.ForeColor.Name;
					string backColor = hatchBrush.BackColor.Name;
					if (foreColor != null && backColor != null)
						_writer.WriteLine("Dim brush" + id + " As Obmevel.Graphics.HatchBrush = New Obmevel.Graphics.HatchBrush(Obmevel.Graphics.HatchStyle." + hatchBrush.Style + ", Obmevel.Graphics.Colors." + foreColor + ", Obmevel.Graphics.Colors." + backColor + ")");
					else if (foreColor != null)
						_writer.WriteLine("Dim brush" + id + " As Obmevel.Graphics.HatchBrush = New Obmevel.Graphics.HatchBrush(Obmevel.Graphics.HatchStyle." + hatchBrush.Style + ", Obmevel.Graphics.Colors." + foreColor + ", New Obmevel.Graphics.Color(" + FormatColor(hatchBrush.BackColor)  + "))");
					else if (backColor != null)
						_writer.WriteLine("Dim brush" + id + " As Obmevel.Graphics.HatchBrush = New Obmevel.Graphics.HatchBrush(Obmevel.Graphics.HatchStyle." + hatchBrush.Style + ", New Obmevel.Graphics.Color(" + FormatColor(hatchBrush.ForeColor) + "), Obmevel.Graphics.Colors." + backColor + ")");
					else
						_writer.WriteLine("Dim brush" + id + " As Obmevel.Graphics.HatchBrush = New Obmevel.Graphics.HatchBrush(Obmevel.Graphics.HatchStyle." + hatchBrush.Style + ", New Obmevel.Graphics.Color(" + FormatColor(hatchBrush.ForeColor) + "), New Obmevel.Graphics.Color(" + FormatColor(hatchBrush.BackColor)  + "))");
					break;
				case BrushType.LinearGradient:
					LinearGradientBrush linearSolidGradientBrush = (LinearGradientBrush) brush;
					// Exactly two blend entries fit the two-color constructor, with entry 0 as the
					// first color and entry 1 as the second. Any other count, such as one or
					// three, is written as an empty ColorBlend plus one Blend.Add line per entry
					// through SaveBlend.
					if (linearSolidGradientBrush.Blend.Count == 2)
					{
						Obmevel.Graphics.Color blendColor1 = linearSolidGradientBrush.Blend[0].Color;
						Obmevel.Graphics.Color blendColor2 = linearSolidGradientBrush.Blend[1].Color;
						string blendName1 = blendColor1.Name;
						string blendName2 = blendColor2.Name;
						// An angle of exactly 0 uses the constructors without an angle; any other
						// angle is passed as an extra last argument.
						if (linearSolidGradientBrush.Angle == 0)
						{
							if (blendName1 != null && blendName2 != null)
								_writer.WriteLine("Dim brush" + id + " As Obmevel.Graphics.LinearGradientBrush = New Obmevel.Graphics.LinearGradientBrush(Obmevel.Graphics.Colors." + blendName1 + ", Obmevel.Graphics.Colors." + blendName2 + ")");
							else if (blendName1 != null)
								_writer.WriteLine("Dim brush" + id + " As Obmevel.Graphics.LinearGradientBrush = New Obmevel.Graphics.LinearGradientBrush(Obmevel.Graphics.Colors." + blendName1 + ", New Obmevel.Graphics.Color(" + FormatColor(blendColor2) + "))");
							else if (blendName2 != null)
								_writer.WriteLine("Dim brush" + id + " As Obmevel.Graphics.LinearGradientBrush = New Obmevel.Graphics.LinearGradientBrush(New Obmevel.Graphics.Color(" + FormatColor(blendColor1) + "), Obmevel.Graphics.Colors." + blendName2 + ")");
							else
								_writer.WriteLine("Dim brush" + id + " As Obmevel.Graphics.LinearGradientBrush = New Obmevel.Graphics.LinearGradientBrush(New Obmevel.Graphics.Color(" + FormatColor(blendColor1) + "), New Obmevel.Graphics.Color(" + FormatColor(blendColor2) + "))");
						}
						else
						{
							if (blendName1 != null && blendName2 != null)
								_writer.WriteLine("Dim brush" + id + " As Obmevel.Graphics.LinearGradientBrush = New Obmevel.Graphics.LinearGradientBrush(Obmevel.Graphics.Colors." + blendName1 + ", Obmevel.Graphics.Colors." + blendName2 + ", " + FormatValue(linearSolidGradientBrush.Angle) + ")");
							else if (blendName1 != null)
								_writer.WriteLine("Dim brush" + id + " As Obmevel.Graphics.LinearGradientBrush = New Obmevel.Graphics.LinearGradientBrush(Obmevel.Graphics.Colors." + blendName1 + ", New Obmevel.Graphics.Color(" + FormatColor(blendColor2) + "), " + FormatValue(linearSolidGradientBrush.Angle) + ")");
							else if (blendName2 != null)
								_writer.WriteLine("Dim brush" + id + " As Obmevel.Graphics.LinearGradientBrush = New Obmevel.Graphics.LinearGradientBrush(New Obmevel.Graphics.Color(" + FormatColor(blendColor1) + "), Obmevel.Graphics.Colors." + blendName2 + ", " + FormatValue(linearSolidGradientBrush.Angle) + ")");
							else
								_writer.WriteLine("Dim brush" + id + " As Obmevel.Graphics.LinearGradientBrush = New Obmevel.Graphics.LinearGradientBrush(New Obmevel.Graphics.Color(" + FormatColor(blendColor1) + "), New Obmevel.Graphics.Color(" + FormatColor(blendColor2) + "), " + FormatValue(linearSolidGradientBrush.Angle) + ")");
						}
					}
					else
					{
						// In the empty-blend form the angle is always passed, even when it is 0,
						// and the entries are appended afterwards on brushN.Blend.
						_writer.WriteLine("Dim brush" + id + " As Obmevel.Graphics.LinearGradientBrush = New Obmevel.Graphics.LinearGradientBrush(New Obmevel.Graphics.ColorBlend(), " + FormatValue(linearSolidGradientBrush.Angle) + ")");
						SaveBlend(linearSolidGradientBrush.Blend, id);
					}
					break;
				case BrushType.LinearGradientDirect:
					LinearGradientDirectBrush linearGradientDirectBrush = (LinearGradientDirectBrush) brush;
					// Direct linear gradients always use the explicit form: empty blend, rectangle
					// and transform matrix in the constructor, with every entry added afterwards
					// whatever their count.
					_writer.WriteLine("Dim brush" + id + " As Obmevel.Graphics.LinearGradientDirectBrush = New Obmevel.Graphics.LinearGradientDirectBrush(New Obmevel.Graphics.ColorBlend(), New Obmevel.Graphics.Rectangle(" + FormatRectangle(linearGradientDirectBrush.Rectangle) + "), New Obmevel.Graphics.Matrix(" + FormatMatrix(linearGradientDirectBrush.Transform) + "))");
					SaveBlend(linearGradientDirectBrush.Blend, id);
					break;
				case BrushType.RadialGradient:
					RadialGradientBrush radialSolidGradientBrush = (RadialGradientBrush) brush;
					// Radial gradients reuse the two-entry shortcut, the angle rule and the four
					// name combinations of the linear case.
					if (radialSolidGradientBrush.Blend.Count == 2)
					{
						Obmevel.Graphics.Color blendColor1 = radialSolidGradientBrush.Blend[0].Color;
						Obmevel.Graphics.Color blendColor2 = radialSolidGradientBrush.Blend[1].Color;
						string blendName1 = blendColor1.Name;
						string blendName2 = blendColor2.Name;
						if (radialSolidGradientBrush.Angle == 0)
						{
							if (blendName1 != null && blendName2 != null)
								_writer.WriteLine("Dim brush" + id + " As Obmevel.Graphics.RadialGradientBrush = New Obmevel.Graphics.RadialGradientBrush(Obmevel.Graphics.Colors." + blendName1 + ", Obmevel.Graphics.Colors." + blendName2 + ")");
							else if (blendName1 != null)
								_writer.WriteLine("Dim brush" + id + " As Obmevel.Graphics.RadialGradientBrush = New Obmevel.Graphics.RadialGradientBrush(Obmevel.Graphics.Colors." + blendName1 + ", New Obmevel.Graphics.Color(" + FormatColor(blendColor2) + "))");
							else if (blendName2 != null)
								_writer.WriteLine("Dim brush" + id + " As Obmevel.Graphics.RadialGradientBrush = New Obmevel.Graphics.RadialGradientBrush(New Obmevel.Graphics.Color(" + FormatColor(blendColor1) + "), Obmevel.Graphics.Colors." + blendName2 + ")");
							else
								_writer.WriteLine("Dim brush" + id + " As Obmevel.Graphics.RadialGradientBrush = New Obmevel.Graphics.RadialGradientBrush(New Obmevel.Graphics.Color(" + FormatColor(blendColor1) + "), New Obmevel.Graphics.Color(" + FormatColor(blendColor2) + "))");
						}
						else
						{
							if (blendName1 != null && blendName2 != null)
								_writer.WriteLine("Dim brush" + id + " As Obmevel.Graphics.RadialGradientBrush = New Obmevel.Graphics.RadialGradientBrush(Obmevel.Graphics.Colors." + blendName1 + ", Obmevel.Graphics.Colors." + blendName2 + ", " + FormatValue(radialSolidGradientBrush.Angle) + ")");
							else if (blendName1 != null)
								_writer.WriteLine("Dim brush" + id + " As Obmevel.Graphics.RadialGradientBrush = New Obmevel.Graphics.RadialGradientBrush(Obmevel.Graphics.Colors." + blendName1 + ", New Obmevel.Graphics.Color(" + FormatColor(blendColor2) + "), " + FormatValue(radialSolidGradientBrush.Angle) + ")");
							else if (blendName2 != null)
								_writer.WriteLine("Dim brush" + id + " As Obmevel.Graphics.RadialGradientBrush = New Obmevel.Graphics.RadialGradientBrush(New Obmevel.Graphics.Color(" + FormatColor(blendColor1) + "), Obmevel.Graphics.Colors." + blendName2 + ", " + FormatValue(radialSolidGradientBrush.Angle) + ")");
							else
								_writer.WriteLine("Dim brush" + id + " As Obmevel.Graphics.RadialGradientBrush = New Obmevel.Graphics.RadialGradientBrush(New Obmevel.Graphics.Color(" + FormatColor(blendColor1) + "), New Obmevel.Graphics.Color(" + FormatColor(blendColor2) + "), " + FormatValue(radialSolidGradientBrush.Angle) + ")");
						}
					}
					else
					{
						// As in the linear case, the empty-blend form always passes the angle and
						// adds the entries afterwards.
						_writer.WriteLine("Dim brush" + id + " As Obmevel.Graphics.RadialGradientBrush = New Obmevel.Graphics.RadialGradientBrush(New Obmevel.Graphics.ColorBlend(), " + FormatValue(radialSolidGradientBrush.Angle) + ")");
						SaveBlend(radialSolidGradientBrush.Blend, id);
					}
					// Center, radii and focus are set as separate property assignments after
					// construction, each only when it differs from 0.5, e.g. RadiusX 0.75 adds
					// brushN.RadiusX = 0.75F while a RadiusY of 0.5 adds nothing.
					if (radialSolidGradientBrush.Center.X != 0.5F)
						_writer.WriteLine("brush" + id + ".Center.X = " + FormatValue(radialSolidGradientBrush.Center.X));
					if (radialSolidGradientBrush.Center.Y != 0.5F)
						_writer.WriteLine("brush" + id + ".Center.Y = " + FormatValue(radialSolidGradientBrush.Center.Y));
					if (radialSolidGradientBrush.RadiusX != 0.5F)
						_writer.WriteLine("brush" + id + ".RadiusX = " + FormatValue(radialSolidGradientBrush.RadiusX));
					if (radialSolidGradientBrush.RadiusY != 0.5F)
						_writer.WriteLine("brush" + id + ".RadiusY = " + FormatValue(radialSolidGradientBrush.RadiusY));
					if (radialSolidGradientBrush.Focus.X != 0.5F)
						_writer.WriteLine("brush" + id + ".Focus.X = " + FormatValue(radialSolidGradientBrush.Focus.X));
					if (radialSolidGradientBrush.Focus.Y != 0.5F)
						_writer.WriteLine("brush" + id + ".Focus.Y = " + FormatValue(radialSolidGradientBrush.Focus.Y));
					break;
				case BrushType.RadialGradientDirect:
					RadialGradientDirectBrush radialGradientDirectBrush = (RadialGradientDirectBrush) brush;
					// Direct radial gradients pass center, both radii, focus and transform
					// explicitly, then receive their entries through SaveBlend.
					_writer.WriteLine("Dim brush" + id + " As Obmevel.Graphics.RadialGradientDirectBrush = New Obmevel.Graphics.RadialGradientDirectBrush(New Obmevel.Graphics.ColorBlend(), New Obmevel.Graphics.Point(" + FormatPoint(radialGradientDirectBrush.Center) + "), " + FormatValue(radialGradientDirectBrush.RadiusX) + ", " + FormatValue(radialGradientDirectBrush.RadiusY) + ", New Obmevel.Graphics.Point(" + FormatPoint(radialGradientDirectBrush.Focus) + "), New Obmevel.Graphics.Matrix(" + FormatMatrix(radialGradientDirectBrush.Transform) + "))");
					SaveBlend(radialGradientDirectBrush.Blend, id);
					break;
				case BrushType.Texture:
					TextureBrush textureBrush = (TextureBrush) brush;
					// Texture brushes pick among three constructors: image only when both offsets
					// and the angle are 0 and both scales are 1; image with angle and scales when
					// only the offsets are 0; all six arguments otherwise. The image is named by
					// the imageN id from _gc.Images, so it must have been collected.
					if ((textureBrush.OffsetX == 0) && (textureBrush.OffsetY == 0))
					{
						if ((textureBrush.Angle == 0) && (textureBrush.ScaleX == 1) && (textureBrush.ScaleY == 1))
							_writer.WriteLine("Dim brush" + id + " As Obmevel.Graphics.TextureBrush = New Obmevel.Graphics.TextureBrush(image" + _gc.Images[textureBrush.Image] + ")");
						else
							_writer.WriteLine("Dim brush" + id + " As Obmevel.Graphics.TextureBrush = New Obmevel.Graphics.TextureBrush(image" + _gc.Images[textureBrush.Image] + ", " + FormatValue(textureBrush.Angle) + ", " + FormatValue(textureBrush.ScaleX) + ", " + FormatValue(textureBrush.ScaleY) + ")");
					}
					else
					{
						_writer.WriteLine("Dim brush" + id + " As Obmevel.Graphics.TextureBrush = New Obmevel.Graphics.TextureBrush(image" + _gc.Images[textureBrush.Image] + ", " + FormatValue(textureBrush.Angle) + ", " + FormatValue(textureBrush.ScaleX) + ", " + FormatValue(textureBrush.ScaleY) + ", " + FormatValue(textureBrush.OffsetX) + ", " + FormatValue(textureBrush.OffsetY) + ")");
					}
					break;
				case BrushType.TextureDirect:
					TextureDirectBrush textureDirectBrush = (TextureDirectBrush) brush;
					// Direct texture brushes always pass the image variable and the full transform
					// matrix.
					_writer.WriteLine("Dim brush" + id + " As Obmevel.Graphics.TextureDirectBrush = New Obmevel.Graphics.TextureDirectBrush(image" + _gc.Images[textureDirectBrush.Image] + ", New Obmevel.Graphics.Matrix(" + FormatMatrix(textureDirectBrush.Transform) + "))");
					break;
			}
		}

		/// <summary>
		/// Appends every blend entry, in enumeration order, to brushN.Blend; the brush's
		/// constructor line has to be written first so that brushN exists.
		/// </summary>
		private void SaveBlend(ColorBlend blend, int id)
		{
			foreach (ColorBlend.Entry entry in blend)
			{
				SaveBlendEntry(entry, id);
			}
		}

		/// <summary>
		/// Writes one Blend.Add with the entry's color, as a Colors member or from components, and
		/// its offset, e.g. offset 0.5 with an unnamed opaque color gives Blend.Add(New Color(r, g,
		/// b), 0.5F).
		/// </summary>
		private void SaveBlendEntry(ColorBlend.Entry entry, int id)
		{
			string name = entry.Color.Name;
			if (name != null)
				_writer.WriteLine("brush" + id + ".Blend.Add(Obmevel.Graphics.Colors." + name + ", " + FormatValue(entry.Offset) + ")");
			else
				_writer.WriteLine("brush" + id + ".Blend.Add(New Obmevel.Graphics.Color(" + FormatColor(entry.Color) + "), " + FormatValue(entry.Offset) + ")");
		}

		/// <summary>
		/// Declares fontN from name, size and style flags; when a FontSaver returns a string it is
		/// added as an extra constructor argument, otherwise only the FormatFont arguments are
		/// written.
		/// </summary>
		private void SaveFont(Obmevel.Graphics.Font font, int id)
		{
			if (_report.FontSaver != null)
			{
				String s = _report.FontSaver.Save(font);
				if (s != null)
				{
					_writer.WriteLine("Dim font" + id + " As Obmevel.Graphics.Font = New Obmevel.Graphics.Font(" + FormatFont(font) + ", " + FormatValue(EscapeString(s)) + ")");
					return;
				}
			}
			_writer.WriteLine("Dim font" + id + " As Obmevel.Graphics.Font = New Obmevel.Graphics.Font(" + FormatFont(font) + ")");
		}

		/// <summary>
		/// Declares styleN from the font and brush variables collected for it, then sets Highlight,
		/// character spacing, word spacing and variant only when set or non-zero.
		/// </summary>
		private void SaveStyle(Obmevel.Report.Text.Style style, int id)
		{
			String objectName = "style" + id;
			// The style's font and brush are looked up in the collector, so both must have been
			// gathered by SaveResources.
			_writer.WriteLine("Dim " + objectName + " As Obmevel.Report.Text.Style = New Obmevel.Report.Text.Style(font" + _gc.Fonts[style.Font] + ", brush" + _gc.Brushes[style.Brush] + ")");
			// Highlight is optional and, when set, refers to another collected brush variable.
			if (style.Highlight != null)
				_writer.WriteLine(objectName + ".Highlight = brush" + _gc.Brushes[style.Highlight]);
			if (style.CharSpacing != 0)
				_writer.WriteLine(objectName + ".CharSpacing = " + FormatValue(style.CharSpacing));
			if (style.WordSpacing != 0)
				_writer.WriteLine(objectName + ".WordSpacing = " + FormatValue(style.WordSpacing));
			// FontVariant is written only when it is not Normal.
			if (style.FontVariant != FontVariant.Normal)
				_writer.WriteLine(objectName + ".FontVariant = Obmevel.Report.FontVariant." + style.FontVariant);
		}

		/// <summary>
		/// Bookmark levels live on the concrete Bookmarks class, so the interface is cast. With no
		/// levels nothing is written, not even the blank separator line.
		/// </summary>
		private void SaveBookmarks()
		{
			LevelCollection levels = ((Obmevel.Report.Bookmarks.Bookmarks) _report.Bookmarks).Levels;
			if (levels.Count == 0)
				return;
			_writer.WriteLine();
			foreach (Level level in levels)
			{
				SaveLevel(level);
			}
		}

		private void SaveLevel(Level level)
		{
			// Each AddLevel call receives only the level's Opened flag, in level order.
			_writer.WriteLine("report.Bookmarks.AddLevel(" + FormatValue(level.Opened) + ")");
		}

		/// <summary>
		/// Starts the visitor walk over the sections. The per-kind counters and the symbol stack
		/// are created fresh here, so ids start again at 1 on each Write; with no sections the
		/// method returns before creating them and no visitor method runs.
		/// </summary>
		private void SaveSections()
		{
			if (_report.Sections.Count == 0)
				return;
			// Each slot counts one element kind across the whole report, e.g. slot 6 numbers text
			// blocks as text1, text2 and so on, whichever container holds them.
			_indexes = new int[35];
			_symbols = new Stack<Symbol>();
			// Passing this makes the report call the Process and Exit overrides below; the naming
			// relies on each Exit arriving after the container's children have been processed.
			_report.Process(this);
		}

		/// <summary>
		/// Opens a section: declares sectionN through report.AddSection and pushes a ContentSymbol
		/// whose five child counters number the section's headers, footers, stationeries,
		/// decorations and pages, at indexes 0 to 4. Page layout properties are then written with
		/// create false, the editing form of the Save helpers below.
		/// </summary>
		public override void Process(Obmevel.Report.Section.Section section)
		{
			// The current section is kept for Process(Page), which compares each page's values
			// against it.
			_section = section;
			_writer.WriteLine();
			// The child counters start at 0 and are incremented before use, so the first header of
			// section 1 becomes section1_header1.
			Symbol symbol = new ContentSymbol("section", ++_indexes[0], new Symbol[] { new Symbol("header", 0), new Symbol("footer", 0), new Symbol("stationery", 0), new Symbol("decoration", 0), new Symbol("page", 0) });
			_symbols.Push(symbol);
			string objectName = symbol.FullName();
			_writer.WriteLine("Dim " + objectName + " As Obmevel.Report.Section.ISection = report.AddSection()");
			if (section.Flip)
				_writer.WriteLine(objectName + ".Flip = " + FormatValue(true));
			if (section.PageOrientation != PageOrientation.Portrait)
				_writer.WriteLine(objectName + ".PageOrientation = Obmevel.Report.PageOrientation." + section.PageOrientation);
			// Page size is always written, either as a named PageSizes member or as explicit width
			// and height.
			SavePageSize(objectName, section.PageSize);
			// Alignment, borders, spacings, paddings and background are edited on the section with
			// create false, so parts holding the omitted values write nothing.
			SaveAlignment(objectName + ".PageAlignment", section.PageAlignment, false);
			SaveBorders(objectName + ".PageBorders", section.PageBorders, false);
			SaveSpacings(objectName + ".PageSpacings", section.PageSpacings, false);
			SavePaddings(objectName + ".PagePaddings", section.PagePaddings, false);
			SaveBackground(objectName + ".PageBackground", section.PageBackground, false);
			// Page and line numbering are optional; a null object writes nothing and leaves the
			// section's own value.
			if (section.PageNumbering != null)
				SavePageNumbering(objectName + ".PageNumbering", section.PageNumbering);
			if (section.LineNumbering != null)
				SaveLineNumbering(objectName + ".LineNumbering", section.LineNumbering);
		}

		/// <summary>
		/// Pops the section symbol so the next section starts from an empty stack; _section keeps
		/// pointing at the last section processed.
		/// </summary>
		public override void Exit(Obmevel.Report.Section.Section section)
		{
			_symbols.Pop();
		}

		/// <summary>
		/// A page size with a name maps to the PageSizes member of that name; others are built from
		/// width and height, e.g. New PageSize(500, 700) for integral values.
		/// </summary>
		private void SavePageSize(string objectName, PageSize pageSize)
		{
			string name = pageSize.Name;
			if (name != null)
				_writer.WriteLine(objectName + ".PageSize = Obmevel.Report.PageSizes." + name);
			else
				_writer.WriteLine(objectName + ".PageSize = New Obmevel.Report.PageSize(" + FormatValue(pageSize.Width) + ", " + FormatValue(pageSize.Height) + ")");
		}

		/// <summary>
		/// Replaces the section's numbering with a new object and writes each setting that differs
		/// from a fixed value: template other than {0}, format other than Decimal, first number
		/// other than 1, and non-zero offsets. Continue and SkipFirst are always written.
		/// </summary>
		private void SavePageNumbering(string objectName, Obmevel.Report.Section.PageNumbering pn)
		{
			_writer.WriteLine(objectName + " = New Obmevel.Report.Section.PageNumbering()");
			// The style must be one of the collected styles and is referenced by its styleN
			// variable.
			_writer.WriteLine(objectName + ".Style = style" + _gc.Styles[pn.Style]);
			if (pn.Template != "{0}")
				_writer.WriteLine(objectName + ".Template = " + FormatValue(EscapeString(pn.Template)));
			if (pn.Format != PageNumberFormat.Decimal)
				_writer.WriteLine(objectName + ".Format = Obmevel.Report.PageNumberFormat." + pn.Format);
			SavePageNumberAlignment(objectName + ".Alignment", pn.Alignment);
			if (pn.First != 1)
				_writer.WriteLine(objectName + ".First = " + FormatValue(pn.First));
			_writer.WriteLine(objectName + ".Continue = " + FormatValue(pn.Continue));
			_writer.WriteLine(objectName + ".SkipFirst = " + FormatValue(pn.SkipFirst));
			if (pn.OffsetX != 0)
				_writer.WriteLine(objectName + ".OffsetX = " + FormatValue(pn.OffsetX));
			if (pn.OffsetY != 0)
				_writer.WriteLine(objectName + ".OffsetY = " + FormatValue(pn.OffsetY));
		}

		/// <summary>
		/// Alignment writer for page numbers that treats Bottom and Right as the values to leave
		/// out: Bottom with Right writes nothing, Bottom with another horizontal value writes only
		/// Horizontal, Right with another vertical value writes only Vertical, and any other pair
		/// writes both.
		/// </summary>
		private void SavePageNumberAlignment(string objectName, PageNumberAlignment alignment)
		{
			if (alignment.Vertical == Alignment.Bottom)
			{
				if (alignment.Horizontal != Alignment.Right)
					_writer.WriteLine(objectName + ".Horizontal = Obmevel.Report.Alignment." + alignment.Horizontal);
			}
			else
			{
				if (alignment.Horizontal == Alignment.Right)
					_writer.WriteLine(objectName + ".Vertical = Obmevel.Report.Alignment." + alignment.Vertical);
				else
				{
					_writer.WriteLine(objectName + ".Horizontal = Obmevel.Report.Alignment." + alignment.Horizontal);
					_writer.WriteLine(objectName + ".Vertical = Obmevel.Report.Alignment." + alignment.Vertical);
				}
			}
		}

		/// <summary>
		/// Section line numbering follows the page-numbering pattern: style always, First only when
		/// not 1, Continue always, offsets only when non-zero.
		/// </summary>
		private void SaveLineNumbering(string objectName, Obmevel.Report.Section.LineNumbering ln)
		{
			_writer.WriteLine(objectName + " = New Obmevel.Report.Section.LineNumbering()");
			_writer.WriteLine(objectName + ".Style = style" + _gc.Styles[ln.Style]);
			if (ln.First != 1)
				_writer.WriteLine(objectName + ".First = " + FormatValue(ln.First));
			_writer.WriteLine(objectName + ".Continue = " + FormatValue(ln.Continue));
			if (ln.OffsetX != 0)
				_writer.WriteLine(objectName + ".OffsetX = " + FormatValue(ln.OffsetX));
			if (ln.OffsetY != 0)
				_writer.WriteLine(objectName + ".OffsetY = " + FormatValue(ln.OffsetY));
		}

		/// <summary>
		/// Declares a section header by taking the section's header counter from child slot 0,
		/// incrementing it and building a name like section1_header2. Height is written only when
		/// non-zero, Repeat always.
		/// </summary>
		public override void Process(Obmevel.Report.Section.Header header)
		{
			// Peek rather than Pop: the section stays on the stack as the header's parent.
			Symbol peek = _symbols.Peek();
			// The cast assumes the top of the stack is a ContentSymbol, which holds while a
			// section is open.
			Symbol symbol = ((ContentSymbol) peek).Content[0];
			// The counter lives in the parent's slot, so it keeps counting across all headers of
			// this section.
			symbol.Id++;
			string sectionName = peek.FullName();
			string headerName = sectionName + "_" + symbol.FullName();
			// The pushed symbol is built from the section prefix, the child's name and the
			// counter's current id, e.g. name section1_header with id 2, whose FullName is
			// section1_header2, so content inside the header is added to that variable.
			_symbols.Push(new Symbol(sectionName + "_" + symbol.Name, symbol.Id));
			_writer.WriteLine();
			_writer.WriteLine("Dim " + headerName + " As Obmevel.Report.Section.IHeader = " + sectionName + ".AddHeader()");
			// Height is written only when non-zero, while Repeat is written in either state.
			if (header.Height != 0)
				_writer.WriteLine(headerName + ".Height = " + FormatValue(header.Height));
			_writer.WriteLine(headerName + ".Repeat = " + FormatValue(header.Repeat));
		}

		/// <summary>
		/// Pops the header symbol pushed in Process so the section becomes the container again.
		/// </summary>
		public override void Exit(Obmevel.Report.Section.Header header)
		{
			_symbols.Pop();
		}

		/// <summary>
		/// Footers use child slot 1 of the section symbol and otherwise mirror the header logic,
		/// e.g. the first footer of section 2 becomes section2_footer1.
		/// </summary>
		public override void Process(Obmevel.Report.Section.Footer footer)
		{
			Symbol peek = _symbols.Peek();
			Symbol symbol = ((ContentSymbol) peek).Content[1];
			symbol.Id++;
			string sectionName = peek.FullName();
			string footerName = sectionName + "_" + symbol.FullName();
			_symbols.Push(new Symbol(sectionName + "_" + symbol.Name, symbol.Id));
			_writer.WriteLine();
			_writer.WriteLine("Dim " + footerName + " As Obmevel.Report.Section.IFooter = " + sectionName + ".AddFooter()");
			if (footer.Height != 0)
				_writer.WriteLine(footerName + ".Height = " + FormatValue(footer.Height));
			_writer.WriteLine(footerName + ".Repeat = " + FormatValue(footer.Repeat));
		}

		public override void Exit(Obmevel.Report.Section.Footer footer)
		{
			_symbols.Pop();
		}

		/// <summary>
		/// Stationery uses child slot 2; only its Repeat flag is written besides the declaration.
		/// </summary>
		public override void Process(Obmevel.Report.Section.Stationery stationery)
		{
			Symbol peek = _symbols.Peek();
			Symbol symbol = ((ContentSymbol) peek).Content[2];
			symbol.Id++;
			string sectionName = peek.FullName();
			string stationeryName = sectionName + "_" + symbol.FullName();
			_symbols.Push(new Symbol(sectionName + "_" + symbol.Name, symbol.Id));
			_writer.WriteLine();
			_writer.WriteLine("Dim " + stationeryName + " As Obmevel.Report.Section.IStationery = " + sectionName + ".AddStationery()");
			_writer.WriteLine(stationeryName + ".Repeat = " + FormatValue(stationery.Repeat));
		}

		public override void Exit(Obmevel.Report.Section.Stationery stationery)
		{
			_symbols.Pop();
		}

		/// <summary>
		/// Decorations use child slot 3; Rear is written only when true and MasterRange only when
		/// not Body, followed by one AddRange per range in order.
		/// </summary>
		public override void Process(Obmevel.Report.Section.Decoration decoration)
		{
			Symbol peek = _symbols.Peek();
			Symbol symbol = ((ContentSymbol) peek).Content[3];
			symbol.Id++;
			string sectionName = peek.FullName();
			string decorationName = sectionName + "_" + symbol.FullName();
			_symbols.Push(new Symbol(sectionName + "_" + symbol.Name, symbol.Id));
			_writer.WriteLine();
			_writer.WriteLine("Dim " + decorationName + " As Obmevel.Report.Section.IDecoration = " + sectionName + ".AddDecoration()");
			if (decoration.Rear)
				_writer.WriteLine(decorationName + ".Rear = " + FormatValue(true));
			if (decoration.MasterRange != MasterRange.Body)
				_writer.WriteLine(decorationName + ".MasterRange = Obmevel.Report.MasterRange." + decoration.MasterRange);
			foreach (Obmevel.Report.Section.Range range in decoration.Ranges)
			{
				SaveRange(decorationName, range);
			}
		}

		public override void Exit(Obmevel.Report.Section.Decoration decoration)
		{
			_symbols.Pop();
		}

		/// <summary>
		/// Writes decorationName.AddRange(start, end), with both bounds formatted by FormatValue.
		/// </summary>
		private void SaveRange(string objectName, Obmevel.Report.Section.Range range)
		{
			_writer.WriteLine(objectName + ".AddRange(" + FormatValue(range.Start) + ", " + FormatValue(range.End) + ")");
		}

		/// <summary>
		/// Pages use child slot 4. Size, borders, spacings, paddings and background are written
		/// only when they differ from the section values held in _section, and then with create
		/// true, so each differing part is assigned a newly constructed object.
		/// </summary>
		public override void Process(Obmevel.Report.Section.Page page)
		{
			Symbol peek = _symbols.Peek();
			Symbol symbol = ((ContentSymbol) peek).Content[4];
			symbol.Id++;
			string sectionName = peek.FullName();
			string pageName = sectionName + "_" + symbol.FullName();
			_symbols.Push(new Symbol(sectionName + "_" + symbol.Name, symbol.Id));
			_writer.WriteLine();
			_writer.WriteLine("Dim " + pageName + " As Obmevel.Report.Section.IPage = " + sectionName + ".AddPage()");
			if (page.Blank)
				_writer.WriteLine(pageName + ".Blank = " + FormatValue(true));
			// Width and height are compared as numbers with the section's page size, e.g. a
			// 600-wide page in a section 500 wide writes Width = 600 and no Height line when the
			// heights match.
			if (page.Width != _section.PageSize.Width)
				_writer.WriteLine(pageName + ".Width = " + FormatValue(page.Width));
			if (page.Height != _section.PageSize.Height)
				_writer.WriteLine(pageName + ".Height = " + FormatValue(page.Height));
			// Each of these four parts is written only when != reports it differs from the
			// section's corresponding value.
			if (page.Borders != _section.PageBorders)
				SaveBorders(pageName + ".Borders", page.Borders, true);
			if (page.Spacings != _section.PageSpacings)
				SaveSpacings(pageName + ".Spacings", page.Spacings, true);
			if (page.Paddings != _section.PagePaddings)
				SavePaddings(pageName + ".Paddings", page.Paddings, true);
			if (page.Background != _section.PageBackground)
				SaveBackground(pageName + ".Background", page.Background, true);
		}

		public override void Exit(Obmevel.Report.Section.Page page)
		{
			_symbols.Pop();
		}

		/// <summary>
		/// Opens a segment: its number comes from slot 1 of _indexes, so segments are numbered
		/// across the whole report, and it is added to whatever container is on top of the stack.
		/// </summary>
		public override void Process(Obmevel.Report.Segment.Segment segment)
		{
			Symbol peek = _symbols.Peek();
			// The segment's counters are header at index 0 and footer at index 1, both starting at
			// 0.
			Symbol symbol = new ContentSymbol("segment", ++_indexes[1], new Symbol[] { new Symbol("header", 0), new Symbol("footer", 0) });
			_symbols.Push(symbol);
			string containerName = peek.FullName();
			string segmentName = symbol.FullName();
			_writer.WriteLine();
			_writer.WriteLine("Dim " + segmentName + " As Obmevel.Report.Segment.ISegment = " + containerName + ".AddSegment()");
			// Stretch is written only when true, using the same boolean formatting as every flag.
			if (segment.Stretch)
				_writer.WriteLine(segmentName + ".Stretch= " + FormatValue(true));
			SaveAlignment(segmentName + ".Alignment", segment.Alignment, false);
			SaveBorders(segmentName + ".Borders", segment.Borders, false);
			SaveSpacings(segmentName + ".Spacings", segment.Spacings, false);
			SavePaddings(segmentName + ".Paddings", segment.Paddings, false);
			SaveBackground(segmentName + ".Background", segment.Background, false);
		}

		public override void Exit(Obmevel.Report.Segment.Segment segment)
		{
			_symbols.Pop();
		}

		/// <summary>
		/// Segment headers take child slot 0 like section headers but also carry height, layout,
		/// repeat and box properties.
		/// </summary>
		public override void Process(Obmevel.Report.Segment.Header header)
		{
			Symbol peek = _symbols.Peek();
			// Child slot 0 of the segment symbol is the header counter created in
			// Process(Segment).
			Symbol symbol = ((ContentSymbol) peek).Content[0];
			symbol.Id++;
			string containerName = peek.FullName();
			string headerName = containerName + "_" + symbol.FullName();
			_symbols.Push(new Symbol(containerName + "_" + symbol.Name, symbol.Id));
			_writer.WriteLine();
			_writer.WriteLine("Dim " + headerName + " As Obmevel.Report.Segment.IHeader = " + containerName + ".AddHeader()");
			// Heights other than Auto are written through SaveHeight; layout is written only when
			// not Vertical.
			if (header.Height.Type != HeightType.Auto)
				SaveHeight(headerName, header.Height);
			if (header.Layout != Layout.Vertical)
				_writer.WriteLine(headerName + ".Layout = Obmevel.Report.Layout." + header.Layout);
			// Repeat is always written for segment headers, in either state.
			_writer.WriteLine(headerName + ".Repeat = " + FormatValue(header.Repeat));
			SaveAlignment(headerName + ".Alignment", header.Alignment, false);
			SaveBorders(headerName + ".Borders", header.Borders, false);
			SaveSpacings(headerName + ".Spacings", header.Spacings, false);
			SavePaddings(headerName + ".Paddings", header.Paddings, false);
			SaveBackground(headerName + ".Background", header.Background, false);
		}

		public override void Exit(Obmevel.Report.Segment.Header header)
		{
			_symbols.Pop();
		}

		/// <summary>
		/// Segment footers mirror segment headers using child slot 1.
		/// </summary>
		public override void Process(Obmevel.Report.Segment.Footer footer)
		{
			Symbol peek = _symbols.Peek();
			Symbol symbol = ((ContentSymbol) peek).Content[1];
			symbol.Id++;
			string containerName = peek.FullName();
			string footerName = containerName + "_" + symbol.FullName();
			_symbols.Push(new Symbol(containerName + "_" + symbol.Name, symbol.Id));
			_writer.WriteLine();
			_writer.WriteLine("Dim " + footerName + " As Obmevel.Report.Segment.IFooter = " + containerName + ".AddFooter()");
			if (footer.Height.Type != HeightType.Auto)
				SaveHeight(footerName, footer.Height);
			if (footer.Layout != Layout.Vertical)
				_writer.WriteLine(footerName + ".Layout = Obmevel.Report.Layout." + footer.Layout);
			_writer.WriteLine(footerName + ".Repeat = " + FormatValue(footer.Repeat));
			SaveAlignment(footerName + ".Alignment", footer.Alignment, false);
			SaveBorders(footerName + ".Borders", footer.Borders, false);
			SaveSpacings(footerName + ".Spacings", footer.Spacings, false);
			SavePaddings(footerName + ".Paddings", footer.Paddings, false);
			SaveBackground(footerName + ".Background", footer.Background, false);
		}

		public override void Exit(Obmevel.Report.Segment.Footer footer)
		{
			_symbols.Pop();
		}

		/// <summary>
		/// Quick text is a leaf: it gets a quicktextN name from slot 2 but pushes no symbol, so the
		/// next element still sees the same container. Indent, interval and KeepSolid are written
		/// only when non-default, while font and brush are always written as references to
		/// collected variables.
		/// </summary>
		public override void Process(Obmevel.Report.QuickText.QuickText text)
		{
			Symbol peek = _symbols.Peek();
			// Slot 2 is shared by every quick text in the report, so numbering continues across
			// sections.
			Symbol symbol = new Symbol("quicktext", ++_indexes[2]);
			string containerName = peek.FullName();
			string quickTextName = symbol.FullName();
			_writer.WriteLine();
			_writer.WriteLine("Dim " + quickTextName + " As Obmevel.Report.QuickText.IQuickText = " + containerName + ".AddQuickText(" + FormatValue(EscapeString(text.Content)) + ")");
			if (text.Indent != 0)
				_writer.WriteLine(quickTextName + ".Indent = " + FormatValue(text.Indent));
			if (text.Interval != 0)
				_writer.WriteLine(quickTextName + ".Interval = " + FormatValue(text.Interval));
			if (text.KeepSolid)
				_writer.WriteLine(quickTextName + ".KeepSolid = " + FormatValue(true));
			_writer.WriteLine(quickTextName + ".Font = font" + _gc.Fonts[text.Font]);
			_writer.WriteLine(quickTextName + ".Brush = brush" + _gc.Brushes[text.Brush]);
			// Alignment here goes through the text-alignment writer, which leaves out Top and
			// Left.
			SaveTextAlignment(quickTextName + ".Alignment", text.Alignment, false);
			SaveSpacings(quickTextName + ".Spacings", text.Spacings, false);
		}

		/// <summary>
		/// Quick images are leaves numbered from slot 3; transparent color, alpha when not 1 and
		/// the stretch flag are optional lines after AddQuickImage(imageN).
		/// </summary>
		public override void Process(QuickImage image)
		{
			Symbol peek = _symbols.Peek();
			Symbol symbol = new Symbol("quickimage", ++_indexes[3]);
			string containerName = peek.FullName();
			string quickImageName = symbol.FullName();
			_writer.WriteLine();
			_writer.WriteLine("Dim " + quickImageName + " As Obmevel.Report.IQuickImage = " + containerName + ".AddQuickImage(image" + _gc.Images[image.Value] + ")");
			// A set transparent color is always written from components with FormatColor, never as
			// a named Colors member.
			if (image.TransparentColor != null)
				_writer.WriteLine(quickImageName + ".TransparentColor = New Obmevel.Graphics.Color(" + FormatColor(image.TransparentColor) + ")");
			if (image.Alpha != 1)
				_writer.WriteLine(quickImageName + ".Alpha = " + FormatValue(image.Alpha));
			if (image.Stretch)
				_writer.WriteLine(quickImageName + ".Stretch = " + FormatValue(true));
			SaveSpacings(quickImageName + ".Spacings", image.Spacings, false);
		}

		/// <summary>
		/// Quick lists push a ContentSymbol with one counter for their items; Interval is written
		/// unless 5, and Numbered and KeepSolid only when true.
		/// </summary>
		public override void Process(Obmevel.Report.QuickList.QuickList list)
		{
			Symbol peek = _symbols.Peek();
			// The item counter starts at 0, so the first item becomes quicklistN_item1.
			Symbol symbol = new ContentSymbol("quicklist", ++_indexes[4], new Symbol[] { new Symbol("item", 0) });
			_symbols.Push(symbol);
			string containerName = peek.FullName();
			string quickListName = symbol.FullName();
			_writer.WriteLine();
			_writer.WriteLine("Dim " + quickListName + " As Obmevel.Report.QuickList.IQuickList = " + containerName + ".AddQuickList()");
			if (list.Numbered)
				_writer.WriteLine(quickListName + ".Numbered = " + FormatValue(true));
			if (list.Interval != 5)
				_writer.WriteLine(quickListName + ".Interval = " + FormatValue(list.Interval));
			if (list.KeepSolid)
				_writer.WriteLine(quickListName + ".KeepSolid = " + FormatValue(true));
			_writer.WriteLine(quickListName + ".Font = font" + _gc.Fonts[list.Font]);
			_writer.WriteLine(quickListName + ".Brush = brush" + _gc.Brushes[list.Brush]);
			SaveSpacings(quickListName + ".Spacings", list.Spacings, false);
		}

		public override void Exit(Obmevel.Report.QuickList.QuickList list)
		{
			_symbols.Pop();
		}

		/// <summary>
		/// List items are leaves named after the list and the item counter, e.g. quicklist1_item3
		/// for the third item; they push nothing onto the stack.
		/// </summary>
		public override void Process(Obmevel.Report.QuickList.Item item)
		{
			Symbol peek = _symbols.Peek();
			Symbol symbol = ((ContentSymbol) peek).Content[0];
			symbol.Id++;
			string containerName = peek.FullName();
			string itemName = containerName + "_" + symbol.FullName();
			// The item's text is passed to AddItem, escaped like every other string.
			_writer.WriteLine("Dim " + itemName + " As Obmevel.Report.QuickList.IItem = " + containerName + ".AddItem(" + FormatValue(EscapeString(item.Content)) + ")");
			if (item.KeepSolid)
				_writer.WriteLine(itemName + ".KeepSolid = " + FormatValue(true));
			if (item.KeepWithNext)
				_writer.WriteLine(itemName + ".KeepWithNext = " + FormatValue(true));
		}

		/// <summary>
		/// Quick tables push a ContentSymbol, then box properties, a blank line and one AddColumn
		/// per column width in order.
		/// </summary>
		public override void Process(Obmevel.Report.QuickTable.QuickTable table)
		{
			Symbol peek = _symbols.Peek();
			// Counters at indexes 0 to 2 start at -1 and are never incremented, so header, footer
			// and divider always get unnumbered names; the row counter at index 3 starts at 0.
			Symbol symbol = new ContentSymbol("quicktable", ++_indexes[5], new Symbol[] { new Symbol("header", -1), new Symbol("footer", -1), new Symbol("divider", -1), new Symbol("row", 0) });
			_symbols.Push(symbol);
			string containerName = peek.FullName();
			string quickTableName = symbol.FullName();
			_writer.WriteLine();
			_writer.WriteLine("Dim " + quickTableName + " As Obmevel.Report.QuickTable.IQuickTable = " + containerName + ".AddQuickTable()");
			if (table.KeepSolid)
				_writer.WriteLine(quickTableName + ".KeepSolid = " + FormatValue(true));
			if (table.Stretch)
				_writer.WriteLine(quickTableName + ".Stretch = " + FormatValue(true));
			SaveBorders(quickTableName + ".Borders", table.Borders, false);
			SaveSpacings(quickTableName + ".Spacings", table.Spacings, false);
			SavePaddings(quickTableName + ".Paddings", table.Paddings, false);
			SaveBackground(quickTableName + ".Background", table.Background, false);
			_writer.WriteLine();
			// Column widths are written as floats in table order, one AddColumn line each.
			foreach (float column in table.Columns)
			{
				_writer.WriteLine(quickTableName + ".AddColumn(" + FormatValue(column) + ")");
			}
		}

		public override void Exit(Obmevel.Report.QuickTable.QuickTable table)
		{
			_symbols.Pop();
		}

		/// <summary>
		/// Quick table headers are skipped entirely when they have no cells, and the matching Exit
		/// pops only in the same case, keeping pushes and pops paired. The header is taken from the
		/// table's Header property rather than added, and its counter stays -1, so its name is
		/// unnumbered, e.g. quicktable1_header.
		/// </summary>
		public override void Process(Obmevel.Report.QuickTable.Header header)
		{
			if (header.Cells.Count == 0)
				return;
			Symbol peek = _symbols.Peek();
			Symbol symbol = ((ContentSymbol) peek).Content[0];
			string containerName = peek.FullName();
			string headerName = containerName + "_" + symbol.FullName();
			// Pushes a ContentSymbol with its own cell counter, so header cells are named
			// quicktable1_header_cell1, quicktable1_header_cell2 and so on.
			_symbols.Push(new ContentSymbol(containerName + "_" + symbol.Name, symbol.Id, new Symbol[] { new Symbol("cell", 0) }));
			_writer.WriteLine();
			_writer.WriteLine("Dim " + headerName + " As Obmevel.Report.QuickTable.IHeader = " + containerName + ".Header");
			if (header.Height.Type != HeightType.Auto)
				SaveHeight(headerName, header.Height);
			if (header.Repeat)
				_writer.WriteLine(headerName + ".Repeat = " + FormatValue(true));
		}

		/// <summary>
		/// Must test the same condition as Process(Header); popping after an empty header would
		/// remove the table's own symbol.
		/// </summary>
		public override void Exit(Obmevel.Report.QuickTable.Header header)
		{
			if (header.Cells.Count > 0)
				_symbols.Pop();
		}

		/// <summary>
		/// Footer from child slot 1, with the same empty-skip rule and unnumbered naming as the
		/// header.
		/// </summary>
		public override void Process(Obmevel.Report.QuickTable.Footer footer)
		{
			if (footer.Cells.Count == 0)
				return;
			Symbol peek = _symbols.Peek();
			Symbol symbol = ((ContentSymbol) peek).Content[1];
			string containerName = peek.FullName();
			string footerName = containerName + "_" + symbol.FullName();
			_symbols.Push(new ContentSymbol(containerName + "_" + symbol.Name, symbol.Id, new Symbol[] { new Symbol("cell", 0) }));
			_writer.WriteLine();
			_writer.WriteLine("Dim " + footerName + " As Obmevel.Report.QuickTable.IFooter = " + containerName + ".Footer");
			if (footer.Height.Type != HeightType.Auto)
				SaveHeight(footerName, footer.Height);
			if (footer.Repeat)
				_writer.WriteLine(footerName + ".Repeat = " + FormatValue(true));
		}

		public override void Exit(Obmevel.Report.QuickTable.Footer footer)
		{
			if (footer.Cells.Count > 0)
				_symbols.Pop();
		}

		/// <summary>
		/// Divider from child slot 2; Inner is written only when true.
		/// </summary>
		public override void Process(Obmevel.Report.QuickTable.Divider divider)
		{
			if (divider.Cells.Count == 0)
				return;
			Symbol peek = _symbols.Peek();
			Symbol symbol = ((ContentSymbol) peek).Content[2];
			string containerName = peek.FullName();
			string dividerName = containerName + "_" + symbol.FullName();
			_symbols.Push(new ContentSymbol(containerName + "_" + symbol.Name, symbol.Id, new Symbol[] { new Symbol("cell", 0) }));
			_writer.WriteLine();
			_writer.WriteLine("Dim " + dividerName + " As Obmevel.Report.QuickTable.IDivider = " + containerName + ".Divider");
			if (divider.Height.Type != HeightType.Auto)
				SaveHeight(dividerName, divider.Height);
			if (divider.Inner)
				_writer.WriteLine(dividerName + ".Inner = " + FormatValue(true));
		}

		public override void Exit(Obmevel.Report.QuickTable.Divider divider)
		{
			if (divider.Cells.Count > 0)
				_symbols.Pop();
		}

		/// <summary>
		/// Rows use child slot 3 and are numbered, e.g. quicktable1_row2. KeepSolid is written only
		/// for rows with Auto height, KeepWithNext only when true.
		/// </summary>
		public override void Process(Obmevel.Report.QuickTable.Row row)
		{
			Symbol peek = _symbols.Peek();
			Symbol symbol = ((ContentSymbol) peek).Content[3];
			symbol.Id++;
			string containerName = peek.FullName();
			string rowName = containerName + "_" + symbol.FullName();
			// A fresh cell counter per row makes cell numbers start again at 1 in each row.
			_symbols.Push(new ContentSymbol(containerName + "_" + symbol.Name, symbol.Id, new Symbol[] { new Symbol("cell", 0) }));
			_writer.WriteLine();
			_writer.WriteLine("Dim " + rowName + " As Obmevel.Report.QuickTable.IRow = " + containerName + ".AddRow()");
			if (row.Height.Type != HeightType.Auto)
				SaveHeight(rowName, row.Height);
			if (row.KeepSolid && row.Height.Type == HeightType.Auto)
				_writer.WriteLine(rowName + ".KeepSolid = " + FormatValue(true));
			if (row.KeepWithNext)
				_writer.WriteLine(rowName + ".KeepWithNext = " + FormatValue(true));
		}

		public override void Exit(Obmevel.Report.QuickTable.Row row)
		{
			_symbols.Pop();
		}

		/// <summary>
		/// Text cells are leaves: the row's cell counter is incremented and used in the name, e.g.
		/// quicktable1_row2_cell3, but nothing is pushed. ColSpan is written unless 1, Indent and
		/// Interval unless 0.
		/// </summary>
		public override void Process(Obmevel.Report.QuickTable.TextCell cell)
		{
			Symbol peek = _symbols.Peek();
			Symbol symbol = ((ContentSymbol) peek).Content[0];
			symbol.Id++;
			string containerName = peek.FullName();
			string textCellName = containerName + "_" + symbol.FullName();
			_writer.WriteLine();
			_writer.WriteLine("Dim " + textCellName + " As Obmevel.Report.QuickTable.ITextCell = " + containerName + ".AddCell(" + FormatValue(EscapeString(cell.Content)) + ")");
			if (cell.ColSpan != 1)
				_writer.WriteLine(textCellName + ".ColSpan = " + FormatValue(cell.ColSpan));
			if (cell.Indent != 0)
				_writer.WriteLine(textCellName + ".Indent = " + FormatValue(cell.Indent));
			if (cell.Interval != 0)
				_writer.WriteLine(textCellName + ".Interval = " + FormatValue(cell.Interval));
			_writer.WriteLine(textCellName + ".Font = font" + _gc.Fonts[cell.Font]);
			_writer.WriteLine(textCellName + ".Brush = brush" + _gc.Brushes[cell.Brush]);
			SaveAlignment(textCellName + ".Alignment", cell.Alignment, false);
			SaveBorders(textCellName + ".Borders", cell.Borders, false);
			SaveSpacings(textCellName + ".Spacings", cell.Spacings, false);
			SavePaddings(textCellName + ".Paddings", cell.Paddings, false);
			SaveBackground(textCellName + ".Background", cell.Background, false);
		}

		/// <summary>
		/// Image cells share the row's cell counter with text and container cells, so mixed cells
		/// are numbered in one sequence.
		/// </summary>
		public override void Process(Obmevel.Report.QuickTable.ImageCell cell)
		{
			Symbol peek = _symbols.Peek();
			Symbol symbol = ((ContentSymbol) peek).Content[0];
			symbol.Id++;
			string containerName = peek.FullName();
			string imageCellName = containerName + "_" + symbol.FullName();
			_writer.WriteLine();
			_writer.WriteLine("Dim " + imageCellName + " As Obmevel.Report.QuickTable.IImageCell = " + containerName + ".AddCell(image" + _gc.Images[cell.Image] + ")");
			if (cell.ColSpan != 1)
				_writer.WriteLine(imageCellName + ".ColSpan = " + FormatValue(cell.ColSpan));
			if (cell.TransparentColor != null)
				_writer.WriteLine(imageCellName + ".TransparentColor = New Obmevel.Graphics.Color(" + FormatColor(cell.TransparentColor) + ")");
			if (cell.Alpha != 1)
				_writer.WriteLine(imageCellName + ".Alpha = " + FormatValue(cell.Alpha));
			SaveAlignment(imageCellName + ".Alignment", cell.Alignment, false);
			SaveBorders(imageCellName + ".Borders", cell.Borders, false);
			SaveSpacings(imageCellName + ".Spacings", cell.Spacings, false);
			SavePaddings(imageCellName + ".Paddings", cell.Paddings, false);
			SaveBackground(imageCellName + ".Background", cell.Background, false);
		}

		/// <summary>
		/// Container cells are numbered from the same row counter and declared through AddCell()
		/// with no content argument.
		/// </summary>
		public override void Process(Obmevel.Report.QuickTable.ContainerCell cell)
		{
			Symbol peek = _symbols.Peek();
			Symbol symbol = ((ContentSymbol) peek).Content[0];
			symbol.Id++;
			string containerName = peek.FullName();
			string containerCellName = containerName + "_" + symbol.FullName();
			// Pushing this cell makes it the container for nested elements until the matching Exit
			// pops it.
			_symbols.Push(new Symbol(containerName + "_" + symbol.Name, symbol.Id));
			_writer.WriteLine();
			_writer.WriteLine("Dim " + containerCellName + " As Obmevel.Report.QuickTable.IContainerCell = " + containerName + ".AddCell()");
			if (cell.ColSpan != 1)
				_writer.WriteLine(containerCellName + ".ColSpan = " + FormatValue(cell.ColSpan));
			SaveAlignment(containerCellName + ".Alignment", cell.Alignment, false);
			SaveBorders(containerCellName + ".Borders", cell.Borders, false);
			SaveSpacings(containerCellName + ".Spacings", cell.Spacings, false);
			SavePaddings(containerCellName + ".Paddings", cell.Paddings, false);
			SaveBackground(containerCellName + ".Background", cell.Background, false);
		}

		public override void Exit(Obmevel.Report.QuickTable.ContainerCell cell)
		{
			_symbols.Pop();
		}

		/// <summary>
		/// Declares textN from slot 6. Outside a panel the text is appended with AddText(); inside
		/// a panel its position and angle come from the panel's attached properties. Layout and box
		/// properties follow, and SaveTextBody writes the content last.
		/// </summary>
		public override void Process(Obmevel.Report.Text.Text text)
		{
			Symbol peek = _symbols.Peek();
			Symbol symbol = new Symbol("text", ++_indexes[6]);
			string containerName = peek.FullName();
			string textName = symbol.FullName();
			_writer.WriteLine();
			if (text.Panel == null)
				_writer.WriteLine("Dim " + textName + " As Obmevel.Report.Text.IText = " + containerName + ".AddText()");
			else
			{
				// Attached properties are looked up for this element in its panel; Left, Top and
				// Angle read as 0F when absent, e.g. only Left=10 set gives AddText(10, 0).
				PropertyCollection attachedValues = text.Panel.AttachedProperties[text];
				float left = attachedValues.GetValue("Left", 0F);
				float top = attachedValues.GetValue("Top", 0F);
				float angle = attachedValues.GetValue("Angle", 0F);
				// An angle of exactly 0 selects the two-argument overload; any other angle adds a
				// third argument.
				if (angle == 0)
					_writer.WriteLine("Dim " + textName + " As Obmevel.Report.Text.IText = " + containerName + ".AddText(" + FormatValue(left) + ", " + FormatValue(top) + ")");
				else
					_writer.WriteLine("Dim " + textName + " As Obmevel.Report.Text.IText = " + containerName + ".AddText(" + FormatValue(left) + ", " + FormatValue(top) + ", " + FormatValue(angle) + ")");
			}
			// Width is written unless Max and height unless Auto, the two values this writer
			// leaves out for most elements.
			if (text.Width.Type != WidthType.Max)
				SaveWidth(textName, text.Width);
			if (text.Height.Type != HeightType.Auto)
				SaveHeight(textName, text.Height);
			// The style line is always written, and this style is also the baseline SaveTextBody
			// compares each run against.
			_writer.WriteLine(textName + ".Style = style" + _gc.Styles[text.Style]);
			if (text.Heading != TextHeading.Normal)
				_writer.WriteLine(textName + ".Heading = Obmevel.Report.TextHeading." + text.Heading);
			if (text.Interval != 0)
				_writer.WriteLine(textName + ".Interval = " + FormatValue(text.Interval));
			SaveTextAlignment(textName + ".Alignment", text.Alignment, false);
			SaveTextIndents(textName + ".Indents", text.Indents, false);
			SaveTextTabs(textName + ".Tabs", text.Tabs, false);
			SaveBorders(textName + ".Borders", text.Borders, false);
			SaveSpacings(textName + ".Spacings", text.Spacings, false);
			SavePaddings(textName + ".Paddings", text.Paddings, false);
			SaveBackground(textName + ".Background", text.Background, false);
			// Caption is written only when non-null and is escaped like all string literals.
			if (text.Caption != null)
				_writer.WriteLine(textName + ".Caption = " + FormatValue(EscapeString(text.Caption)));
			// KeepSolid is written only together with an Auto height.
			if (text.KeepSolid && (text.Height.Type == HeightType.Auto))
				_writer.WriteLine(textName + ".KeepSolid = " + FormatValue(true));
			if (text.LineNumbering != null)
				SaveTextLineNumbering(textName + ".LineNumbering", text.LineNumbering);
			if (text.FirstLetter != null)
				SaveTextFirstLetter(textName + ".FirstLetter", text.FirstLetter);
			// Content is written after all settings, so every AddContent line follows this text's
			// declaration and style assignment.
			SaveTextBody(textName, text);
		}

		/// <summary>
		/// Writes a text alignment. With create false it edits the existing object and leaves out
		/// Top and Left: Top with Left writes nothing, Top with Center writes only Horizontal,
		/// Bottom with Left writes only Vertical, and other pairs write both. With create true both
		/// parts go into a new TextAlignment.
		/// </summary>
		private void SaveTextAlignment(string objectName, TextAlignment alignment, bool create)
		{
			if (create)
			{
				_writer.WriteLine(objectName + " = New Obmevel.Report.TextAlignment(Obmevel.Report.Alignment." + alignment.Horizontal + ", Obmevel.Report.Alignment." + alignment.Vertical + ")");
			}
			else
			{
				if (alignment.Vertical == Alignment.Top)
				{
					if (alignment.Horizontal != Alignment.Left)
						_writer.WriteLine(objectName + ".Horizontal = Obmevel.Report.Alignment." + alignment.Horizontal);
				}
				else
				{
					if (alignment.Horizontal == Alignment.Left)
						_writer.WriteLine(objectName + ".Vertical = Obmevel.Report.Alignment." + alignment.Vertical);
					else
					{
						_writer.WriteLine(objectName + ".Horizontal = Obmevel.Report.Alignment." + alignment.Horizontal);
						_writer.WriteLine(objectName + ".Vertical = Obmevel.Report.Alignment." + alignment.Vertical);
					}
				}
			}
		}

		/// <summary>
		/// Text indents: creating uses the one-argument constructor when First, Left and Right are
		/// equal and all three otherwise; editing writes each of the three only when non-zero, e.g.
		/// First 10 with Left and Right 0 writes a single First line.
		/// </summary>
		private void SaveTextIndents(string objectName, Obmevel.Report.Text.Indents indents, bool create)
		{
			if (create)
			{
				if ((indents.First == indents.Left) && (indents.First == indents.Right))
					_writer.WriteLine(objectName + " = New Obmevel.Report.Indents(" + FormatValue(indents.First) + ")");
				else
					_writer.WriteLine(objectName + " = New Obmevel.Report.Indents(" + FormatValue(indents.First) + ", " + FormatValue(indents.Left) + ", " + FormatValue(indents.Right) + ")");
			}
			else
			{
				if (indents.First != 0)
					_writer.WriteLine(objectName + ".First = " + FormatValue(indents.First));
				if (indents.Left != 0)
					_writer.WriteLine(objectName + ".Left = " + FormatValue(indents.Left));
				if (indents.Right != 0)
					_writer.WriteLine(objectName + ".Right = " + FormatValue(indents.Right));
			}
		}

		/// <summary>
		/// Tabs: the default stop's offset is written only when it differs from 35 and its leader
		/// only when not Spaces, followed by one AddTab per explicit tab in order.
		/// </summary>
		private void SaveTextTabs(string objectName, Obmevel.Report.Text.Tabs tabs, bool create)
		{
			if (create)
				_writer.WriteLine(objectName + " = New Obmevel.Report.Text.Tabs()");
			if (tabs.Default.Offset != 35)
				_writer.WriteLine(objectName + ".Default.Offset = " + FormatValue(tabs.Default.Offset));
			if (tabs.Default.Leader != LeaderFormat.Spaces)
				_writer.WriteLine(objectName + ".Default.Leader = Obmevel.Report.LeaderFormat." + tabs.Default.Leader);
			foreach (Obmevel.Report.Text.Tab tab in tabs.Content)
			{
				SaveTextTab(objectName, tab);
			}
		}

		/// <summary>
		/// A Spaces leader is left out of AddTab; any other leader is passed as its enum member
		/// name.
		/// </summary>
		private void SaveTextTab(string objectName, Obmevel.Report.Text.Tab tab)
		{
			if (tab.Leader == LeaderFormat.Spaces)
				_writer.WriteLine(objectName + ".AddTab(" + FormatValue(tab.Offset) + ")");
			else
				_writer.WriteLine(objectName + ".AddTab(" + FormatValue(tab.Offset) + ", Obmevel.Report.LeaderFormat." + tab.Leader + ")");
		}

		/// <summary>
		/// Line numbering for a text writes the style always, First unless 1, and offsets unless 0.
		/// </summary>
		private void SaveTextLineNumbering(string objectName, Obmevel.Report.Text.LineNumbering ln)
		{
			_writer.WriteLine(objectName + " = New Obmevel.Report.Section.LineNumbering()");
			_writer.WriteLine(objectName + ".Style = style" + _gc.Styles[ln.Style]);
			if (ln.First != 1)
				_writer.WriteLine(objectName + ".First = " + FormatValue(ln.First));
			if (ln.OffsetX != 0)
				_writer.WriteLine(objectName + ".OffsetX = " + FormatValue(ln.OffsetX));
			if (ln.OffsetY != 0)
				_writer.WriteLine(objectName + ".OffsetY = " + FormatValue(ln.OffsetY));
		}

		/// <summary>
		/// Replaces the first-letter object, then writes its style reference and its indents
		/// through SaveIndents with create false.
		/// </summary>
		private void SaveTextFirstLetter(string objectName, FirstLetter fl)
		{
			_writer.WriteLine(objectName + " = New Obmevel.Report.Text.FirstLetter()");
			_writer.WriteLine(objectName + ".Style = style" + _gc.Styles[fl.Style]);
			SaveIndents(objectName + ".Indents", fl.Indents, false);
		}

		/// <summary>
		/// Writes the text's atoms as a sequence of Add calls. Consecutive character atoms are
		/// buffered in content and written as one AddContent; the buffer is flushed before any
		/// non-character atom, on a hyperlink change, on a style change and on each line feed or
		/// carriage return, which becomes AddLineBreak. For example a and b in the text's own
		/// style, c in style T, then a line feed yield AddContent("ab"), AddContent("c", styleN)
		/// and AddLineBreak().
		/// </summary>
		private void SaveTextBody(string objectName, Obmevel.Report.Text.Text text)
		{
			// Starts from the text's own style, so runs in that style are written without a style
			// argument.
			Obmevel.Report.Text.Style currentStyle = text.Style;
			Obmevel.Report.Text.Hyperlink currentHyperlink = null;
			CharBuffer content = new CharBuffer();
			foreach (Obmevel.Report.Text.Atoms.Atom atom in text.Atoms)
			{
				// Flushing before any non-character atom keeps runs and fields in their original
				// order.
				if (atom.Type != Obmevel.Report.Text.Atoms.AtomType.Char)
				{
					// The guard avoids writing an empty AddContent when no characters are pending.
					if (content.Count > 0)
					{
						SaveTextContent(objectName, text, content.ToString(), currentStyle, currentHyperlink);
						content.Clear();
					}
				}
				// Hyperlinks are compared with !=; entering or leaving a link first writes the
				// pending run under the old link.
				if (currentHyperlink != atom.Hyperlink)
				{
					if (content.Count > 0)
					{
						SaveTextContent(objectName, text, content.ToString(), currentStyle, currentHyperlink);
						content.Clear();
					}
					currentHyperlink = atom.Hyperlink;
				}
				// Image and target atoms do not change currentStyle, so characters after them are
				// compared against the style in force before them.
				if ((atom.Type != Obmevel.Report.Text.Atoms.AtomType.Image) && (atom.Type != Obmevel.Report.Text.Atoms.AtomType.Target))
				{
					if (currentStyle != atom.Style)
					{
						if (content.Count > 0)
						{
							SaveTextContent(objectName, text, content.ToString(), currentStyle, currentHyperlink);
							content.Clear();
						}
						// The new style takes effect only after the pending run has been written
						// under the previous one.
						currentStyle = atom.Style;
					}
				}
				switch (atom.Type)
				{
					case Obmevel.Report.Text.Atoms.AtomType.Char:
						Obmevel.Report.Text.Atoms.Char c = (Obmevel.Report.Text.Atoms.Char) atom;
						char ch = c.Value;
						// Line feed and carriage return each become one AddLineBreak, written
						// after whatever characters were pending.
						if (ch == '\u000A' || ch == '\u000D')
						{
							if (content.Count > 0)
							{
								SaveTextContent(objectName, text, content.ToString(), currentStyle, currentHyperlink);
								content.Clear();
							}
							_writer.WriteLine(objectName + ".AddLineBreak()");
						}
						else
							content.Add(ch);
						break;
					// Merge codes, dates, page numbers and leaders share one pattern: the style
					// argument appears only when the current style differs from the text's own,
					// and a Hyperlink argument only while inside a link, giving four call forms
					// for each.
					case Obmevel.Report.Text.Atoms.AtomType.MergeCode:
						Obmevel.Report.Text.Atoms.MergeCode mergeCode = (Obmevel.Report.Text.Atoms.MergeCode) atom;
						if (currentHyperlink != null)
						{
							if (currentStyle != text.Style)
								_writer.WriteLine(objectName + ".AddMergeCode(" + FormatValue(EscapeString(mergeCode.Name)) + ", style" + _gc.Styles[currentStyle] + ", New Obmevel.Report.Text.Hyperlink(" + FormatValue(EscapeString(currentHyperlink.Reference)) + "))");
							else
								_writer.WriteLine(objectName + ".AddMergeCode(" + FormatValue(EscapeString(mergeCode.Name)) + ", New Obmevel.Report.Text.Hyperlink(" + FormatValue(EscapeString(currentHyperlink.Reference)) + "))");
						}
						else
						{
							if (currentStyle != text.Style)
								_writer.WriteLine(objectName + ".AddMergeCode(" + FormatValue(EscapeString(mergeCode.Name)) + ", style" + _gc.Styles[currentStyle] + ")");
							else
								_writer.WriteLine(objectName + ".AddMergeCode(" + FormatValue(EscapeString(mergeCode.Name)) + ")");
						}
						break;
					case Obmevel.Report.Text.Atoms.AtomType.DateTime:
						Obmevel.Report.Text.Atoms.DateTime dateTime = (Obmevel.Report.Text.Atoms.DateTime) atom;
						if (currentHyperlink != null)
						{
							if (currentStyle != text.Style)
								_writer.WriteLine(objectName + ".AddDateTime(" + FormatValue(EscapeString(dateTime.Format)) + ", style" + _gc.Styles[currentStyle] + ", New Obmevel.Report.Text.Hyperlink(" + FormatValue(EscapeString(currentHyperlink.Reference)) + "))");
							else
								_writer.WriteLine(objectName + ".AddDateTime(" + FormatValue(EscapeString(dateTime.Format)) + ", New Obmevel.Report.Text.Hyperlink(" + FormatValue(EscapeString(currentHyperlink.Reference)) + "))");
						}
						else
						{
							if (currentStyle != text.Style)
								_writer.WriteLine(objectName + ".AddDateTime(" + FormatValue(EscapeString(dateTime.Format)) + ", style" + _gc.Styles[currentStyle] + ")");
							else
								_writer.WriteLine(objectName + ".AddDateTime(" + FormatValue(EscapeString(dateTime.Format)) + ")");
						}
						break;
					case Obmevel.Report.Text.Atoms.AtomType.PageNumber:
						Obmevel.Report.Text.Atoms.PageNumber pageNumber = (Obmevel.Report.Text.Atoms.PageNumber) atom;
						if (currentHyperlink != null)
						{
							if (currentStyle != text.Style)
								_writer.WriteLine(objectName + ".AddPageNumber(Obmevel.Report.PageNumberFormat." + pageNumber.Format + ", style" + _gc.Styles[currentStyle] + ", New Obmevel.Report.Text.Hyperlink(" + FormatValue(EscapeString(currentHyperlink.Reference)) + "))");
							else
								_writer.WriteLine(objectName + ".AddPageNumber(Obmevel.Report.PageNumberFormat." + pageNumber.Format + ", New Obmevel.Report.Text.Hyperlink(" + FormatValue(EscapeString(currentHyperlink.Reference)) + "))");
						}
						else
						{
							if (currentStyle != text.Style)
								_writer.WriteLine(objectName + ".AddPageNumber(Obmevel.Report.PageNumberFormat." + pageNumber.Format + ", style" + _gc.Styles[currentStyle] + ")");
							else
								_writer.WriteLine(objectName + ".AddPageNumber(Obmevel.Report.PageNumberFormat." + pageNumber.Format + ")");
						}
						break;
					case Obmevel.Report.Text.Atoms.AtomType.Leader:
						Obmevel.Report.Text.Atoms.Leader leader = (Obmevel.Report.Text.Atoms.Leader) atom;
						if (currentHyperlink != null)
						{
							if (currentStyle != text.Style)
								_writer.WriteLine(objectName + ".AddLeader(Obmevel.Report.LeaderFormat." + leader.Format + ", style" + _gc.Styles[currentStyle] + ", New Obmevel.Report.Text.Hyperlink(" + FormatValue(EscapeString(currentHyperlink.Reference)) + "))");
							else
								_writer.WriteLine(objectName + ".AddLeader(Obmevel.Report.LeaderFormat." + leader.Format + ", New Obmevel.Report.Text.Hyperlink(" + FormatValue(EscapeString(currentHyperlink.Reference)) + "))");
						}
						else
						{
							if (currentStyle != text.Style)
								_writer.WriteLine(objectName + ".AddLeader(Obmevel.Report.LeaderFormat." + leader.Format + ", style" + _gc.Styles[currentStyle] + ")");
							else
								_writer.WriteLine(objectName + ".AddLeader(Obmevel.Report.LeaderFormat." + leader.Format + ")");
						}
						break;
					// Targets take no style or hyperlink; the caption argument is written only
					// when it is non-null.
					case Obmevel.Report.Text.Atoms.AtomType.Target:
						Obmevel.Report.Text.Atoms.Target target = (Obmevel.Report.Text.Atoms.Target) atom;
						if (target.Value.Caption != null)
							_writer.WriteLine(objectName + ".AddTarget(" + FormatValue(EscapeString(target.Value.Name)) + ", " + FormatValue(EscapeString(target.Value.Caption)) + ")");
						else
							_writer.WriteLine(objectName + ".AddTarget(" + FormatValue(EscapeString(target.Value.Name)) + ")");
						break;
					// Inline images always pass size, indents and alignment, plus a hyperlink
					// while inside a link; indents are written in the order left, right, top,
					// bottom.
					case Obmevel.Report.Text.Atoms.AtomType.Image:
						Obmevel.Report.Text.Atoms.Image image = (Obmevel.Report.Text.Atoms.Image) atom;
						if (currentHyperlink != null)
							_writer.WriteLine(objectName + ".AddContent(image" + _gc.Images[image.Value] + ", New Obmevel.Graphics.Size(" + FormatValue(image.Size.Width) + ", " + FormatValue(image.Size.Height) + "), New Obmevel.Report.Indents(" + FormatValue(image.Indents.Left) + ", " + FormatValue(image.Indents.Right) + ", " + FormatValue(image.Indents.Top) + ", " + FormatValue(image.Indents.Bottom) + "), Obmevel.Report.ImageAlignment." + image.Alignment + ", New Obmevel.Report.Text.Hyperlink(" + FormatValue(EscapeString(currentHyperlink.Reference)) + "))");
						else
							_writer.WriteLine(objectName + ".AddContent(image" + _gc.Images[image.Value] + ", New Obmevel.Graphics.Size(" + FormatValue(image.Size.Width) + ", " + FormatValue(image.Size.Height) + "), New Obmevel.Report.Indents(" + FormatValue(image.Indents.Left) + ", " + FormatValue(image.Indents.Right) + ", " + FormatValue(image.Indents.Top) + ", " + FormatValue(image.Indents.Bottom) + "), Obmevel.Report.ImageAlignment." + image.Alignment + ")");
						break;
				}
			}
			// Characters still in the buffer after the last atom form the final run.
			if (content.Count > 0)
				SaveTextContent(objectName, text, content.ToString(), currentStyle, currentHyperlink);
		}

		/// <summary>
		/// Writes one run as AddContent, adding styleN only when the run's style differs from the
		/// text's style and a Hyperlink only when one is active.
		/// </summary>
		private void SaveTextContent(string objectName, Obmevel.Report.Text.Text text, string content, Obmevel.Report.Text.Style style, Obmevel.Report.Text.Hyperlink hyperlink)
		{
			if (hyperlink != null)
			{
				if (style != text.Style)
					_writer.WriteLine(objectName + ".AddContent(" + FormatValue(EscapeString(content)) + ", style" + _gc.Styles[style] + ", New Obmevel.Report.Text.Hyperlink(" + FormatValue(EscapeString(hyperlink.Reference)) + "))");
				else
					_writer.WriteLine(objectName + ".AddContent(" + FormatValue(EscapeString(content)) + ", New Obmevel.Report.Text.Hyperlink(" + FormatValue(EscapeString(hyperlink.Reference)) + "))");
			}
			else
			{
				if (style != text.Style)
					_writer.WriteLine(objectName + ".AddContent(" + FormatValue(EscapeString(content)) + ", style" + _gc.Styles[style] + ")");
				else
					_writer.WriteLine(objectName + ".AddContent(" + FormatValue(EscapeString(content)) + ")");
			}
		}

		/// <summary>
		/// Declares imgN from slot 7 using the collected imageN variable, with panel placement
		/// handled as for text; transparent color and alpha are written only when set.
		/// </summary>
		public override void Process(Image image)
		{
			Symbol peek = _symbols.Peek();
			Symbol symbol = new Symbol("img", ++_indexes[7]);
			string containerName = peek.FullName();
			string imageName = symbol.FullName();
			_writer.WriteLine();
			if (image.Panel == null)
				_writer.WriteLine("Dim " + imageName + " As Obmevel.Report.IImage = " + containerName + ".AddImage(image" + _gc.Images[image.Value] + ")");
			else
			{
				PropertyCollection attachedValues = image.Panel.AttachedProperties[image];
				float left = attachedValues.GetValue("Left", 0F);
				float top = attachedValues.GetValue("Top", 0F);
				float angle = attachedValues.GetValue("Angle", 0F);
				if (angle == 0)
					_writer.WriteLine("Dim " + imageName + " As Obmevel.Report.IImage = " + containerName + ".AddImage(image" + _gc.Images[image.Value] + ", " + FormatValue(left) + ", " + FormatValue(top) + ")");
				else
					_writer.WriteLine("Dim " + imageName + " As Obmevel.Report.IImage = " + containerName + ".AddImage(image" + _gc.Images[image.Value] + ", " + FormatValue(left) + ", " + FormatValue(top) + ", " + FormatValue(angle) + ")");
			}
			if (image.Width.Type != WidthType.Max)
				SaveWidth(imageName, image.Width);
			if (image.Height.Type != HeightType.Auto)
				SaveHeight(imageName, image.Height);
			// KeepRatio is written only when it is false, and only together with an Auto height.
			if (!image.KeepRatio && (image.Height.Type == HeightType.Auto))
				_writer.WriteLine(imageName + ".KeepRatio = " + FormatValue(false));
			if (image.TransparentColor != null)
				_writer.WriteLine(imageName + ".TransparentColor = New Obmevel.Graphics.Color(" + FormatColor(image.TransparentColor) + ")");
			if (image.Alpha != 1)
				_writer.WriteLine(imageName + ".Alpha = " + FormatValue(image.Alpha));
			SaveBorders(imageName + ".Borders", image.Borders, false);
			SaveSpacings(imageName + ".Spacings", image.Spacings, false);
			SavePaddings(imageName + ".Paddings", image.Paddings, false);
			SaveBackground(imageName + ".Background", image.Background, false);
		}

		/// <summary>
		/// Metafile elements use slot 8 and the name mfN; unlike most elements their width is
		/// written unless Auto rather than unless Max.
		/// </summary>
		public override void Process(Metafile metafile)
		{
			Symbol peek = _symbols.Peek();
			Symbol symbol = new Symbol("mf", ++_indexes[8]);
			string containerName = peek.FullName();
			string metafileName = symbol.FullName();
			_writer.WriteLine();
			if (metafile.Panel == null)
				_writer.WriteLine("Dim " + metafileName + " As Obmevel.Report.IMetafile = " + containerName + ".AddMetafile(metafile" + _gc.Metafiles[metafile.Value] + ")");
			else
			{
				PropertyCollection attachedValues = metafile.Panel.AttachedProperties[metafile];
				float left = attachedValues.GetValue("Left", 0F);
				float top = attachedValues.GetValue("Top", 0F);
				float angle = attachedValues.GetValue("Angle", 0F);
				if (angle == 0)
					_writer.WriteLine("Dim " + metafileName + " As Obmevel.Report.IMetafile = " + containerName + ".AddMetafile(metafile" + _gc.Metafiles[metafile.Value] + ", " + FormatValue(left) + ", " + FormatValue(top) + ")");
				else
					_writer.WriteLine("Dim " + metafileName + " As Obmevel.Report.IMetafile = " + containerName + ".AddMetafile(metafile" + _gc.Metafiles[metafile.Value] + ", " + FormatValue(left) + ", " + FormatValue(top) + ", " + FormatValue(angle) + ")");
			}
			if (metafile.Width.Type != WidthType.Auto)
				SaveWidth(metafileName, metafile.Width);
			SaveBorders(metafileName + ".Borders", metafile.Borders, false);
			SaveSpacings(metafileName + ".Spacings", metafile.Spacings, false);
			SavePaddings(metafileName + ".Paddings", metafile.Paddings, false);
			SaveBackground(metafileName + ".Background", metafile.Background, false);
		}

		/// <summary>
		/// Rules use slot 9, with panel placement handled as for text.
		/// </summary>
		public override void Process(Rule rule)
		{
			Symbol peek = _symbols.Peek();
			Symbol symbol = new Symbol("rule", ++_indexes[9]);
			string containerName = peek.FullName();
			string ruleName = symbol.FullName();
			_writer.WriteLine();
			if (rule.Panel == null)
				_writer.WriteLine("Dim " + ruleName + " As Obmevel.Report.IRule = " + containerName + ".AddRule()");
			else
			{
				PropertyCollection attachedValues = rule.Panel.AttachedProperties[rule];
				float left = attachedValues.GetValue("Left", 0F);
				float top = attachedValues.GetValue("Top", 0F);
				float angle = attachedValues.GetValue("Angle", 0F);
				if (angle == 0)
					_writer.WriteLine("Dim " + ruleName + " As Obmevel.Report.IRule = " + containerName + ".AddRule(" + FormatValue(left) + ", " + FormatValue(top) + ")");
				else
					_writer.WriteLine("Dim " + ruleName + " As Obmevel.Report.IRule = " + containerName + ".AddRule(" + FormatValue(left) + ", " + FormatValue(top) + ", " + FormatValue(angle) + ")");
			}
			// The pen is always written from the collected penN, and the rule's spacings use the
			// vertical writer with create false.
			_writer.WriteLine(ruleName + ".Pen = pen" + _gc.Pens[rule.Pen]);
			SaveVerticalSpacings(ruleName + ".Spacings", rule.Spacings, false);
		}

		/// <summary>
		/// Gaps use slot 10 and carry only a height, written when it is not Auto.
		/// </summary>
		public override void Process(Gap gap)
		{
			Symbol peek = _symbols.Peek();
			Symbol symbol = new Symbol("gap", ++_indexes[10]);
			string containerName = peek.FullName();
			string gapName = symbol.FullName();
			_writer.WriteLine();
			_writer.WriteLine("Dim " + gapName + " As Obmevel.Report.IGap = " + containerName + ".AddGap()");
			if (gap.Height.Type != HeightType.Auto)
				SaveHeight(gapName, gap.Height);
		}

		/// <summary>
		/// Groups push a plain Symbol so their children are added to groupN; layout is written
		/// unless Vertical and KeepSolid only for Auto height.
		/// </summary>
		public override void Process(Group group)
		{
			Symbol peek = _symbols.Peek();
			// Slot 11 numbers groups across the whole report.
			Symbol symbol = new Symbol("group", ++_indexes[11]);
			_symbols.Push(symbol);
			string containerName = peek.FullName();
			string groupName = symbol.FullName();
			_writer.WriteLine();
			if (group.Panel == null)
				_writer.WriteLine("Dim " + groupName + " As Obmevel.Report.IGroup = " + containerName + ".AddGroup()");
			else
			{
				PropertyCollection attachedValues = group.Panel.AttachedProperties[group];
				float left = attachedValues.GetValue("Left", 0F);
				float top = attachedValues.GetValue("Top", 0F);
				float angle = attachedValues.GetValue("Angle", 0F);
				if (angle == 0)
					_writer.WriteLine("Dim " + groupName + " As Obmevel.Report.IGroup = " + containerName + ".AddGroup(" + FormatValue(left) + ", " + FormatValue(top) + ")");
				else
					_writer.WriteLine("Dim " + groupName + " As Obmevel.Report.IGroup = " + containerName + ".AddGroup(" + FormatValue(left) + ", " + FormatValue(top) + ", " + FormatValue(angle) + ")");
			}
			if (group.Width.Type != WidthType.Max)
				SaveWidth(groupName, group.Width);
			if (group.Height.Type != HeightType.Auto)
				SaveHeight(groupName, group.Height);
			if (group.Layout != Layout.Vertical)
				_writer.WriteLine(groupName + ".Layout = Obmevel.Report.Layout." + group.Layout);
			if (group.KeepSolid && (group.Height.Type == HeightType.Auto))
				_writer.WriteLine(groupName + ".KeepSolid = " + FormatValue(true));
			SaveAlignment(groupName + ".Alignment", group.Alignment, false);
			SaveBorders(groupName + ".Borders", group.Borders, false);
			SaveSpacings(groupName + ".Spacings", group.Spacings, false);
			SavePaddings(groupName + ".Paddings", group.Paddings, false);
			SaveBackground(groupName + ".Background", group.Background, false);
		}

		/// <summary>
		/// Pops the group symbol after its children, restoring the outer container.
		/// </summary>
		public override void Exit(Group group)
		{
			_symbols.Pop();
		}

		/// <summary>
		/// Chains push their symbol and write only the declaration; the chain's children are then
		/// added to chainN.
		/// </summary>
		public override void Process(Chain chain)
		{
			Symbol peek = _symbols.Peek();
			Symbol symbol = new Symbol("chain", ++_indexes[12]);
			_symbols.Push(symbol);
			string containerName = peek.FullName();
			string chainName = symbol.FullName();
			_writer.WriteLine();
			_writer.WriteLine("Dim " + chainName + " As Obmevel.Report.IChain = " + containerName + ".AddChain()");
		}

		public override void Exit(Chain chain)
		{
			_symbols.Pop();
		}

		/// <summary>
		/// Bands use slot 13, push their ContentSymbol and write width, height, KeepSolid, Stretch
		/// and box properties under the usual omission rules.
		/// </summary>
		public override void Process(Obmevel.Report.Band.Band band)
		{
			Symbol peek = _symbols.Peek();
			// Band header, footer and divider counters start at -1 and are never incremented, so
			// their names never carry a number, e.g. band1_header.
			Symbol symbol = new ContentSymbol("band", ++_indexes[13], new Symbol[] { new Symbol("header", -1), new Symbol("footer", -1), new Symbol("divider", -1) });
			_symbols.Push(symbol);
			string containerName = peek.FullName();
			string bandName = symbol.FullName();
			_writer.WriteLine();
			if (band.Panel == null)
				_writer.WriteLine("Dim " + bandName + " As Obmevel.Report.Band.IBand = " + containerName + ".AddBand()");
			else
			{
				PropertyCollection attachedValues = band.Panel.AttachedProperties[band];
				float left = attachedValues.GetValue("Left", 0F);
				float top = attachedValues.GetValue("Top", 0F);
				float angle = attachedValues.GetValue("Angle", 0F);
				if (angle == 0)
					_writer.WriteLine("Dim " + bandName + " As Obmevel.Report.Band.IBand = " + containerName + ".AddBand(" + FormatValue(left) + ", " + FormatValue(top) + ")");
				else
					_writer.WriteLine("Dim " + bandName + " As Obmevel.Report.Band.IBand = " + containerName + ".AddBand(" + FormatValue(left) + ", " + FormatValue(top) + ", " + FormatValue(angle) + ")");
			}
			if (band.Width.Type != WidthType.Max)
				SaveWidth(bandName, band.Width);
			if (band.Height.Type != HeightType.Auto)
				SaveHeight(bandName, band.Height);
			if (band.KeepSolid && (band.Height.Type == HeightType.Auto))
				_writer.WriteLine(bandName + ".KeepSolid = " + FormatValue(true));
			if (band.Stretch)
				_writer.WriteLine(bandName + ".Stretch = " + FormatValue(true));
			SaveAlignment(bandName + ".Alignment", band.Alignment, false);
			SaveBorders(bandName + ".Borders", band.Borders, false);
			SaveSpacings(bandName + ".Spacings", band.Spacings, false);
			SavePaddings(bandName + ".Paddings", band.Paddings, false);
			SaveBackground(bandName + ".Background", band.Background, false);
		}

		public override void Exit(Obmevel.Report.Band.Band band)
		{
			_symbols.Pop();
		}

		/// <summary>
		/// Band header from child slot 0, skipped when it has no content; it is taken from the
		/// band's Header property rather than added.
		/// </summary>
		public override void Process(Obmevel.Report.Band.Header header)
		{
			if (header.Content.Count == 0)
				return;
			Symbol peek = _symbols.Peek();
			Symbol symbol = ((ContentSymbol) peek).Content[0];
			string containerName = peek.FullName();
			string headerName = containerName + "_" + symbol.FullName();
			_symbols.Push(new Symbol(containerName + "_" + symbol.Name, symbol.Id));
			_writer.WriteLine();
			_writer.WriteLine("Dim " + headerName + " As Obmevel.Report.Band.IHeader = " + containerName + ".Header");
			if (header.Height.Type != HeightType.Auto)
				SaveHeight(headerName, header.Height);
			if (header.Layout != Layout.Vertical)
				_writer.WriteLine(headerName + ".Layout = Obmevel.Report.Layout." + header.Layout);
			if (header.Repeat)
				_writer.WriteLine(headerName + ".Repeat = " + FormatValue(true));
			SaveAlignment(headerName + ".Alignment", header.Alignment, false);
			SaveBorders(headerName + ".Borders", header.Borders, false);
			SaveSpacings(headerName + ".Spacings", header.Spacings, false);
			SavePaddings(headerName + ".Paddings", header.Paddings, false);
			SaveBackground(headerName + ".Background", header.Background, false);
		}

		/// <summary>
		/// Pops only when Process pushed, that is when the header has content; popping for an empty
		/// header would remove the band's own symbol.
		/// </summary>
		public override void Exit(Obmevel.Report.Band.Header header)
		{
			if (header.Content.Count > 0)
				_symbols.Pop();
		}

		/// <summary>
		/// Band footer from child slot 1, with the same empty-skip rule and paired Exit.
		/// </summary>
		public override void Process(Obmevel.Report.Band.Footer footer)
		{
			if (footer.Content.Count == 0)
				return;
			Symbol peek = _symbols.Peek();
			Symbol symbol = ((ContentSymbol) peek).Content[1];
			string containerName = peek.FullName();
			string footerName = containerName + "_" + symbol.FullName();
			_symbols.Push(new Symbol(containerName + "_" + symbol.Name, symbol.Id));
			_writer.WriteLine();
			_writer.WriteLine("Dim " + footerName + " As Obmevel.Report.Band.IFooter = " + containerName + ".Footer");
			if (footer.Height.Type != HeightType.Auto)
				SaveHeight(footerName, footer.Height);
			if (footer.Layout != Layout.Vertical)
				_writer.WriteLine(footerName + ".Layout = Obmevel.Report.Layout." + footer.Layout);
			if (footer.Repeat)
				_writer.WriteLine(footerName + ".Repeat = " + FormatValue(true));
			SaveAlignment(footerName + ".Alignment", footer.Alignment, false);
			SaveBorders(footerName + ".Borders", footer.Borders, false);
			SaveSpacings(footerName + ".Spacings", footer.Spacings, false);
			SavePaddings(footerName + ".Paddings", footer.Paddings, false);
			SaveBackground(footerName + ".Background", footer.Background, false);
		}

		public override void Exit(Obmevel.Report.Band.Footer footer)
		{
			if (footer.Content.Count > 0)
				_symbols.Pop();
		}

		/// <summary>
		/// Band divider from child slot 2; Inner is written only when true.
		/// </summary>
		public override void Process(Obmevel.Report.Band.Divider divider)
		{
			if (divider.Content.Count == 0)
				return;
			Symbol peek = _symbols.Peek();
			Symbol symbol = ((ContentSymbol) peek).Content[2];
			string containerName = peek.FullName();
			string dividerName = containerName + "_" + symbol.FullName();
			_symbols.Push(new Symbol(containerName + "_" + symbol.Name, symbol.Id));
			_writer.WriteLine();
			_writer.WriteLine("Dim " + dividerName + " As Obmevel.Report.Band.IDivider = " + containerName + ".Divider");
			if (divider.Height.Type != HeightType.Auto)
				SaveHeight(dividerName, divider.Height);
			if (divider.Layout != Layout.Vertical)
				_writer.WriteLine(dividerName + ".Layout = Obmevel.Report.Layout." + divider.Layout);
			if (divider.Inner)
				_writer.WriteLine(dividerName + ".Inner = " + FormatValue(true));
			SaveAlignment(dividerName + ".Alignment", divider.Alignment, false);
			SaveBorders(dividerName + ".Borders", divider.Borders, false);
			SaveSpacings(dividerName + ".Spacings", divider.Spacings, false);
			SavePaddings(dividerName + ".Paddings", divider.Paddings, false);
			SaveBackground(dividerName + ".Background", divider.Background, false);
		}

		public override void Exit(Obmevel.Report.Band.Divider divider)
		{
			if (divider.Content.Count > 0)
				_symbols.Pop();
		}

		/// <summary>
		/// Tables use slot 14 and push a ContentSymbol laid out like the quick table's: unnumbered
		/// header, footer and divider, and numbered rows.
		/// </summary>
		public override void Process(Obmevel.Report.Table.Table table)
		{
			Symbol peek = _symbols.Peek();
			Symbol symbol = new ContentSymbol("table", ++_indexes[14], new Symbol[] { new Symbol("header", -1), new Symbol("footer", -1), new Symbol("divider", -1), new Symbol("row", 0) });
			_symbols.Push(symbol);
			string containerName = peek.FullName();
			string tableName = symbol.FullName();
			_writer.WriteLine();
			if (table.Panel == null)
				_writer.WriteLine("Dim " + tableName + " As Obmevel.Report.Table.ITable = " + containerName + ".AddTable()");
			else
			{
				PropertyCollection attachedValues = table.Panel.AttachedProperties[table];
				float left = attachedValues.GetValue("Left", 0F);
				float top = attachedValues.GetValue("Top", 0F);
				float angle = attachedValues.GetValue("Angle", 0F);
				if (angle == 0)
					_writer.WriteLine("Dim " + tableName + " As Obmevel.Report.Table.ITable = " + containerName + ".AddTable(" + FormatValue(left) + ", " + FormatValue(top) + ")");
				else
					_writer.WriteLine("Dim " + tableName + " As Obmevel.Report.Table.ITable = " + containerName + ".AddTable(" + FormatValue(left) + ", " + FormatValue(top) + ", " + FormatValue(angle) + ")");
			}
			if (table.Width.Type != WidthType.Max)
				SaveWidth(tableName, table.Width);
			if (table.Height.Type != HeightType.Auto)
				SaveHeight(tableName, table.Height);
			if (table.KeepSolid && (table.Height.Type == HeightType.Auto))
				_writer.WriteLine(tableName + ".KeepSolid = " + FormatValue(true));
			if (table.Stretch)
				_writer.WriteLine(tableName + ".Stretch = " + FormatValue(true));
			SaveBorders(tableName + ".Borders", table.Borders, false);
			SaveSpacings(tableName + ".Spacings", table.Spacings, false);
			SavePaddings(tableName + ".Paddings", table.Paddings, false);
			SaveBackground(tableName + ".Background", table.Background, false);
		}

		public override void Exit(Obmevel.Report.Table.Table table)
		{
			_symbols.Pop();
		}

		/// <summary>
		/// Table header, skipped without cells; it pushes its own cell counter, so cells are named
		/// table1_header_cell1 and so on.
		/// </summary>
		public override void Process(Obmevel.Report.Table.Header header)
		{
			if (header.Cells.Count == 0)
				return;
			Symbol peek = _symbols.Peek();
			Symbol symbol = ((ContentSymbol) peek).Content[0];
			string containerName = peek.FullName();
			string headerName = containerName + "_" + symbol.FullName();
			_symbols.Push(new ContentSymbol(containerName + "_" + symbol.Name, symbol.Id, new Symbol[] { new Symbol("cell", 0) }));
			_writer.WriteLine();
			_writer.WriteLine("Dim " + headerName + " As Obmevel.Report.Table.IHeader = " + containerName + ".Header");
			if (header.Height.Type != HeightType.Auto)
				SaveHeight(headerName, header.Height);
			if (header.Repeat)
				_writer.WriteLine(headerName + ".Repeat = " + FormatValue(true));
			// Table header spacings use the vertical-only writer.
			SaveVerticalSpacings(headerName + ".Spacings", header.Spacings, false);
		}

		public override void Exit(Obmevel.Report.Table.Header header)
		{
			if (header.Cells.Count > 0)
				_symbols.Pop();
		}

		/// <summary>
		/// Table footer from child slot 1, with the same empty-skip rule as the header.
		/// </summary>
		public override void Process(Obmevel.Report.Table.Footer footer)
		{
			if (footer.Cells.Count == 0)
				return;
			Symbol peek = _symbols.Peek();
			Symbol symbol = ((ContentSymbol) peek).Content[1];
			string containerName = peek.FullName();
			string footerName = containerName + "_" + symbol.FullName();
			_symbols.Push(new ContentSymbol(containerName + "_" + symbol.Name, symbol.Id, new Symbol[] { new Symbol("cell", 0) }));
			_writer.WriteLine();
			_writer.WriteLine("Dim " + footerName + " As Obmevel.Report.Table.IFooter = " + containerName + ".Footer");
			if (footer.Height.Type != HeightType.Auto)
				SaveHeight(footerName, footer.Height);
			if (footer.Repeat)
				_writer.WriteLine(footerName + ".Repeat = " + FormatValue(true));
			SaveVerticalSpacings(footerName + ".Spacings", footer.Spacings, false);
		}

		public override void Exit(Obmevel.Report.Table.Footer footer)
		{
			if (footer.Cells.Count > 0)
				_symbols.Pop();
		}

		/// <summary>
		/// Table divider from child slot 2; Inner is written only when true.
		/// </summary>
		public override void Process(Obmevel.Report.Table.Divider divider)
		{
			if (divider.Cells.Count == 0)
				return;
			Symbol peek = _symbols.Peek();
			Symbol symbol = ((ContentSymbol) peek).Content[2];
			string containerName = peek.FullName();
			string dividerName = containerName + "_" + symbol.FullName();
			_symbols.Push(new ContentSymbol(containerName + "_" + symbol.Name, symbol.Id, new Symbol[] { new Symbol("cell", 0) }));
			_writer.WriteLine();
			_writer.WriteLine("Dim " + dividerName + " As Obmevel.Report.Table.IDivider = " + containerName + ".Divider");
			if (divider.Height.Type != HeightType.Auto)
				SaveHeight(dividerName, divider.Height);
			if (divider.Inner)
				_writer.WriteLine(dividerName + ".Inner = " + FormatValue(true));
			SaveVerticalSpacings(dividerName + ".Spacings", divider.Spacings, false);
		}

		public override void Exit(Obmevel.Report.Table.Divider divider)
		{
			if (divider.Cells.Count > 0)
				_symbols.Pop();
		}

		/// <summary>
		/// Table rows use child slot 3 and each pushes a fresh cell counter, so numbering restarts
		/// in every row, e.g. table1_row1_cell1 then table1_row2_cell1.
		/// </summary>
		public override void Process(Obmevel.Report.Table.Row row)
		{
			Symbol peek = _symbols.Peek();
			Symbol symbol = ((ContentSymbol) peek).Content[3];
			symbol.Id++;
			string containerName = peek.FullName();
			string rowName = containerName + "_" + symbol.FullName();
			_symbols.Push(new ContentSymbol(containerName + "_" + symbol.Name, symbol.Id, new Symbol[] { new Symbol("cell", 0) }));
			_writer.WriteLine();
			_writer.WriteLine("Dim " + rowName + " As Obmevel.Report.Table.IRow = " + containerName + ".AddRow()");
			if (row.Height.Type != HeightType.Auto)
				SaveHeight(rowName, row.Height);
			if (row.KeepSolid && (row.Height.Type == HeightType.Auto))
				_writer.WriteLine(rowName + ".KeepSolid = " + FormatValue(true));
			if (row.KeepWithNext)
				_writer.WriteLine(rowName + ".KeepWithNext = " + FormatValue(true));
			SaveVerticalSpacings(rowName + ".Spacings", row.Spacings, false);
		}

		public override void Exit(Obmevel.Report.Table.Row row)
		{
			_symbols.Pop();
		}

		/// <summary>
		/// Table cells push a plain Symbol so their content goes into the cell variable; spacings
		/// here use the horizontal-only writer.
		/// </summary>
		public override void Process(Obmevel.Report.Table.Cell cell)
		{
			Symbol peek = _symbols.Peek();
			Symbol symbol = ((ContentSymbol) peek).Content[0];
			symbol.Id++;
			string containerName = peek.FullName();
			string cellName = containerName + "_" + symbol.FullName();
			_symbols.Push(new Symbol(containerName + "_" + symbol.Name, symbol.Id));
			_writer.WriteLine();
			_writer.WriteLine("Dim " + cellName + " As Obmevel.Report.Table.ICell = " + containerName + ".AddCell()");
			if (cell.Width.Type != WidthType.Max)
				SaveWidth(cellName, cell.Width);
			if (cell.Height.Type != HeightType.Auto)
				SaveHeight(cellName, cell.Height);
			SaveAlignment(cellName + ".Alignment", cell.Alignment, false);
			SaveBorders(cellName + ".Borders", cell.Borders, false);
			SaveHorizontalSpacings(cellName + ".Spacings", cell.Spacings, false);
			SavePaddings(cellName + ".Paddings", cell.Paddings, false);
			SaveBackground(cellName + ".Background", cell.Background, false);
		}

		public override void Exit(Obmevel.Report.Table.Cell cell)
		{
			_symbols.Pop();
		}

		/// <summary>
		/// Grids use slot 15 and keep five child counters: numbered columns at index 0, unnumbered
		/// header, footer and divider at 1 to 3, and numbered rows at 4. These indexes differ from
		/// the table's, so each grid override reads its own slot.
		/// </summary>
		public override void Process(Obmevel.Report.Grid.Grid grid)
		{
			Symbol peek = _symbols.Peek();
			Symbol symbol = new ContentSymbol("grid", ++_indexes[15], new Symbol[] { new Symbol("column", 0), new Symbol("header", -1), new Symbol("footer", -1), new Symbol("divider", -1), new Symbol("row", 0) });
			_symbols.Push(symbol);
			string containerName = peek.FullName();
			string gridName = symbol.FullName();
			_writer.WriteLine();
			if (grid.Panel == null)
				_writer.WriteLine("Dim " + gridName + " As Obmevel.Report.Grid.IGrid = " + containerName + ".AddGrid()");
			else
			{
				PropertyCollection attachedValues = grid.Panel.AttachedProperties[grid];
				float left = attachedValues.GetValue("Left", 0F);
				float top = attachedValues.GetValue("Top", 0F);
				float angle = attachedValues.GetValue("Angle", 0F);
				if (angle == 0)
					_writer.WriteLine("Dim " + gridName + " As Obmevel.Report.Grid.IGrid = " + containerName + ".AddGrid(" + FormatValue(left) + ", " + FormatValue(top) + ")");
				else
					_writer.WriteLine("Dim " + gridName + " As Obmevel.Report.Grid.IGrid = " + containerName + ".AddGrid(" + FormatValue(left) + ", " + FormatValue(top) + ", " + FormatValue(angle) + ")");
			}
			if (grid.Width.Type != WidthType.Max)
				SaveWidth(gridName, grid.Width);
			if (grid.Height.Type != HeightType.Auto)
				SaveHeight(gridName, grid.Height);
			if (grid.KeepSolid && (grid.Height.Type == HeightType.Auto))
				_writer.WriteLine(gridName + ".KeepSolid = " + FormatValue(true));
			if (grid.Stretch)
				_writer.WriteLine(gridName + ".Stretch = " + FormatValue(true));
			SaveBorders(gridName + ".Borders", grid.Borders, false);
			SaveSpacings(gridName + ".Spacings", grid.Spacings, false);
			SavePaddings(gridName + ".Paddings", grid.Paddings, false);
			SaveBackground(gridName + ".Background", grid.Background, false);
		}

		public override void Exit(Obmevel.Report.Grid.Grid grid)
		{
			_symbols.Pop();
		}

		/// <summary>
		/// Grid columns are numbered leaves, e.g. grid1_column2; width is written unless Max and
		/// spacings use the horizontal-only writer.
		/// </summary>
		public override void Process(Obmevel.Report.Grid.Column column)
		{
			Symbol peek = _symbols.Peek();
			Symbol symbol = ((ContentSymbol) peek).Content[0];
			symbol.Id++;
			string containerName = peek.FullName();
			string columnName = containerName + "_" + symbol.FullName();
			_writer.WriteLine();
			_writer.WriteLine("Dim " + columnName + " As Obmevel.Report.Grid.IColumn = " + containerName + ".AddColumn()");
			if (column.Width.Type != WidthType.Max)
				SaveWidth(columnName, column.Width);
			SaveHorizontalSpacings(columnName + ".Spacings", column.Spacings, false);
		}

		/// <summary>
		/// Grid header from child slot 1, skipped without cells, with its own cell counter.
		/// </summary>
		public override void Process(Obmevel.Report.Grid.Header header)
		{
			if (header.Cells.Count == 0)
				return;
			Symbol peek = _symbols.Peek();
			Symbol symbol = ((ContentSymbol) peek).Content[1];
			string containerName = peek.FullName();
			string headerName = containerName + "_" + symbol.FullName();
			_symbols.Push(new ContentSymbol(containerName + "_" + symbol.Name, symbol.Id, new Symbol[] { new Symbol("cell", 0) }));
			_writer.WriteLine();
			_writer.WriteLine("Dim " + headerName + " As Obmevel.Report.Grid.IHeader = " + containerName + ".Header");
			if (header.Height.Type != HeightType.Auto)
				SaveHeight(headerName, header.Height);
			if (header.Repeat)
				_writer.WriteLine(headerName + ".Repeat = " + FormatValue(true));
			SaveVerticalSpacings(headerName + ".Spacings", header.Spacings, false);
		}

		public override void Exit(Obmevel.Report.Grid.Header header)
		{
			if (header.Cells.Count > 0)
				_symbols.Pop();
		}

		/// <summary>
		/// Grid footer from child slot 2, with the same empty-skip rule.
		/// </summary>
		public override void Process(Obmevel.Report.Grid.Footer footer)
		{
			if (footer.Cells.Count == 0)
				return;
			Symbol peek = _symbols.Peek();
			Symbol symbol = ((ContentSymbol) peek).Content[2];
			string containerName = peek.FullName();
			string footerName = containerName + "_" + symbol.FullName();
			_symbols.Push(new ContentSymbol(containerName + "_" + symbol.Name, symbol.Id, new Symbol[] { new Symbol("cell", 0) }));
			_writer.WriteLine();
			_writer.WriteLine("Dim " + footerName + " As Obmevel.Report.Grid.IFooter = " + containerName + ".Footer");
			if (footer.Height.Type != HeightType.Auto)
				SaveHeight(footerName, footer.Height);
			if (footer.Repeat)
				_writer.WriteLine(footerName + ".Repeat = " + FormatValue(true));
			SaveVerticalSpacings(footerName + ".Spacings", footer.Spacings, false);
		}

		public override void Exit(Obmevel.Report.Grid.Footer footer)
		{
			if (footer.Cells.Count > 0)
				_symbols.Pop();
		}

		/// <summary>
		/// Grid divider from child slot 3; Inner is written only when true.
		/// </summary>
		public override void Process(Obmevel.Report.Grid.Divider divider)
		{
			if (divider.Cells.Count == 0)
				return;
			Symbol peek = _symbols.Peek();
			Symbol symbol = ((ContentSymbol) peek).Content[3];
			string containerName = peek.FullName();
			string dividerName = containerName + "_" + symbol.FullName();
			_symbols.Push(new ContentSymbol(containerName + "_" + symbol.Name, symbol.Id, new Symbol[] { new Symbol("cell", 0) }));
			_writer.WriteLine();
			_writer.WriteLine("Dim " + dividerName + " As Obmevel.Report.Grid.IDivider = " + containerName + ".Divider");
			if (divider.Height.Type != HeightType.Auto)
				SaveHeight(dividerName, divider.Height);
			if (divider.Inner)
				_writer.WriteLine(dividerName + ".Inner = " + FormatValue(true));
			SaveVerticalSpacings(dividerName + ".Spacings", divider.Spacings, false);
		}

		public override void Exit(Obmevel.Report.Grid.Divider divider)
		{
			if (divider.Cells.Count > 0)
				_symbols.Pop();
		}

		/// <summary>
		/// Grid rows from child slot 4, each with a fresh cell counter.
		/// </summary>
		public override void Process(Obmevel.Report.Grid.Row row)
		{
			Symbol peek = _symbols.Peek();
			Symbol symbol = ((ContentSymbol) peek).Content[4];
			symbol.Id++;
			string containerName = peek.FullName();
			string rowName = containerName + "_" + symbol.FullName();
			_symbols.Push(new ContentSymbol(containerName + "_" + symbol.Name, symbol.Id, new Symbol[] { new Symbol("cell", 0) }));
			_writer.WriteLine();
			_writer.WriteLine("Dim " + rowName + " As Obmevel.Report.Grid.IRow = " + containerName + ".AddRow()");
			if (row.Height.Type != HeightType.Auto)
				SaveHeight(rowName, row.Height);
			if (row.KeepSolid && (row.Height.Type == HeightType.Auto))
				_writer.WriteLine(rowName + ".KeepSolid = " + FormatValue(true));
			if (row.KeepWithNext)
				_writer.WriteLine(rowName + ".KeepWithNext = " + FormatValue(true));
			SaveVerticalSpacings(rowName + ".Spacings", row.Spacings, false);
		}

		public override void Exit(Obmevel.Report.Grid.Row row)
		{
			_symbols.Pop();
		}

		/// <summary>
		/// Grid cells write ColSpan and RowSpan only when not 1 and push their symbol for nested
		/// content.
		/// </summary>
		public override void Process(Obmevel.Report.Grid.Cell cell)
		{
			Symbol peek = _symbols.Peek();
			Symbol symbol = ((ContentSymbol) peek).Content[0];
			symbol.Id++;
			string containerName = peek.FullName();
			string cellName = containerName + "_" + symbol.FullName();
			_symbols.Push(new Symbol(containerName + "_" + symbol.Name, symbol.Id));
			_writer.WriteLine();
			_writer.WriteLine("Dim " + cellName + " As Obmevel.Report.Grid.ICell = " + containerName + ".AddCell()");
			if (cell.Height.Type != HeightType.Auto)
				SaveHeight(cellName, cell.Height);
			if (cell.ColSpan != 1)
				_writer.WriteLine(cellName + ".ColSpan = " + FormatValue(cell.ColSpan));
			if (cell.RowSpan != 1)
				_writer.WriteLine(cellName + ".RowSpan = " + FormatValue(cell.RowSpan));
			SaveAlignment(cellName + ".Alignment", cell.Alignment, false);
			SaveBorders(cellName + ".Borders", cell.Borders, false);
			SavePaddings(cellName + ".Paddings", cell.Paddings, false);
			SaveBackground(cellName + ".Background", cell.Background, false);
		}

		public override void Exit(Obmevel.Report.Grid.Cell cell)
		{
			_symbols.Pop();
		}

		/// <summary>
		/// Flows use slot 16 and keep one counter for columns.
		/// </summary>
		public override void Process(Obmevel.Report.Flow.Flow flow)
		{
			Symbol peek = _symbols.Peek();
			// The column counter starts at 0, so the first column is flowN_column1.
			Symbol symbol = new ContentSymbol("flow", ++_indexes[16], new Symbol[] { new Symbol("column", 0) });
			_symbols.Push(symbol);
			string containerName = peek.FullName();
			string flowName = symbol.FullName();
			_writer.WriteLine();
			if (flow.Panel == null)
				_writer.WriteLine("Dim " + flowName + " As Obmevel.Report.Flow.IFlow = " + containerName + ".AddFlow()");
			else
			{
				PropertyCollection attachedValues = flow.Panel.AttachedProperties[flow];
				float left = attachedValues.GetValue("Left", 0F);
				float top = attachedValues.GetValue("Top", 0F);
				float angle = attachedValues.GetValue("Angle", 0F);
				if (angle == 0)
					_writer.WriteLine("Dim " + flowName + " As Obmevel.Report.Flow.IFlow = " + containerName + ".AddFlow(" + FormatValue(left) + ", " + FormatValue(top) + ")");
				else
					_writer.WriteLine("Dim " + flowName + " As Obmevel.Report.Flow.IFlow = " + containerName + ".AddFlow(" + FormatValue(left) + ", " + FormatValue(top) + ", " + FormatValue(angle) + ")");
			}
			if (flow.Width.Type != WidthType.Max)
				SaveWidth(flowName, flow.Width);
			if (flow.Height.Type != HeightType.Auto)
				SaveHeight(flowName, flow.Height);
			if (flow.KeepSolid && (flow.Height.Type == HeightType.Auto))
				_writer.WriteLine(flowName + ".KeepSolid = " + FormatValue(true));
			SaveAlignment(flowName + ".Alignment", flow.Alignment, false);
			SaveBorders(flowName + ".Borders", flow.Borders, false);
			SaveSpacings(flowName + ".Spacings", flow.Spacings, false);
			SavePaddings(flowName + ".Paddings", flow.Paddings, false);
			SaveBackground(flowName + ".Background", flow.Background, false);
		}

		public override void Exit(Obmevel.Report.Flow.Flow flow)
		{
			_symbols.Pop();
		}

		/// <summary>
		/// Flow columns are numbered, e.g. flow1_column1, but push nothing, so content after a
		/// column is still added to the flow variable itself.
		/// </summary>
		public override void Process(Obmevel.Report.Flow.Column column)
		{
			Symbol peek = _symbols.Peek();
			Symbol symbol = ((ContentSymbol) peek).Content[0];
			symbol.Id++;
			string containerName = peek.FullName();
			string columnName = containerName + "_" + symbol.FullName();
			_writer.WriteLine();
			_writer.WriteLine("Dim " + columnName + " As Obmevel.Report.Flow.IColumn = " + containerName + ".AddColumn()");
			if (column.Width.Type != WidthType.Max)
				SaveWidth(columnName, column.Width);
			SaveAlignment(columnName + ".Alignment", column.Alignment, false);
			SaveBorders(columnName + ".Borders", column.Borders, false);
			SaveSpacings(columnName + ".Spacings", column.Spacings, false);
			SavePaddings(columnName + ".Paddings", column.Paddings, false);
			SaveBackground(columnName + ".Background", column.Background, false);
		}

		/// <summary>
		/// Column and row breaks have no variable; each writes one call on the current container.
		/// </summary>
		public override void Process(Obmevel.Report.Flow.ColumnBreak columnBreak)
		{
			Symbol peek = _symbols.Peek();
			string containerName = peek.FullName();
			_writer.WriteLine();
			_writer.WriteLine(containerName + ".AddColumnBreak()");
		}

		public override void Process(Obmevel.Report.Flow.RowBreak rowBreak)
		{
			Symbol peek = _symbols.Peek();
			string containerName = peek.FullName();
			_writer.WriteLine();
			_writer.WriteLine(containerName + ".AddRowBreak()");
		}

		/// <summary>
		/// Lists use slot 17 with one counter for items; StartNumber is written unless 1 and
		/// Interval unless 5.
		/// </summary>
		public override void Process(Obmevel.Report.List.List list)
		{
			Symbol peek = _symbols.Peek();
			Symbol symbol = new ContentSymbol("list", ++_indexes[17], new Symbol[] { new Symbol("item", 0) });
			_symbols.Push(symbol);
			string containerName = peek.FullName();
			string listName = symbol.FullName();
			_writer.WriteLine();
			if (list.Panel == null)
				_writer.WriteLine("Dim " + listName + " As Obmevel.Report.List.IList = " + containerName + ".AddList()");
			else
			{
				PropertyCollection attachedValues = list.Panel.AttachedProperties[list];
				float left = attachedValues.GetValue("Left", 0F);
				float top = attachedValues.GetValue("Top", 0F);
				float angle = attachedValues.GetValue("Angle", 0F);
				if (angle == 0)
					_writer.WriteLine("Dim " + listName + " As Obmevel.Report.List.IList = " + containerName + ".AddList(" + FormatValue(left) + ", " + FormatValue(top) + ")");
				else
					_writer.WriteLine("Dim " + listName + " As Obmevel.Report.List.IList = " + containerName + ".AddList(" + FormatValue(left) + ", " + FormatValue(top) + ", " + FormatValue(angle) + ")");
			}
			if (list.Width.Type != WidthType.Max)
				SaveWidth(listName, list.Width);
			if (list.Height.Type != HeightType.Auto)
				SaveHeight(listName, list.Height);
			if (list.KeepSolid && (list.Height.Type == HeightType.Auto))
				_writer.WriteLine(listName + ".KeepSolid = " + FormatValue(true));
			if (list.StartNumber != 1)
				_writer.WriteLine(listName + ".StartNumber = " + FormatValue(list.StartNumber));
			if (list.Interval != 5)
				_writer.WriteLine(listName + ".Interval = " + FormatValue(list.Interval));
			// Bullets are always written, since their style and template lines have no omission
			// rule.
			SaveListBullets(listName + ".Bullets", list.Bullets);
			SaveBorders(listName + ".Borders", list.Borders, false);
			SaveSpacings(listName + ".Spacings", list.Spacings, false);
			SavePaddings(listName + ".Paddings", list.Paddings, false);
			SaveBackground(listName + ".Background", list.Background, false);
		}

		public override void Exit(Obmevel.Report.List.List list)
		{
			_symbols.Pop();
		}

		/// <summary>
		/// List items are numbered and pushed, so their content is added to list1_item1 and so on
		/// until Exit pops them.
		/// </summary>
		public override void Process(Obmevel.Report.List.Item item)
		{
			Symbol peek = _symbols.Peek();
			Symbol symbol = ((ContentSymbol) peek).Content[0];
			symbol.Id++;
			string containerName = peek.FullName();
			string itemName = containerName + "_" + symbol.FullName();
			_symbols.Push(new Symbol(containerName + "_" + symbol.Name, symbol.Id));
			_writer.WriteLine();
			_writer.WriteLine("Dim " + itemName + " As Obmevel.Report.List.IItem = " + containerName + ".AddItem()");
			if (item.KeepSolid)
				_writer.WriteLine(itemName + ".KeepSolid = " + FormatValue(true));
			if (item.KeepWithNext)
				_writer.WriteLine(itemName + ".KeepWithNext = " + FormatValue(true));
		}

		public override void Exit(Obmevel.Report.List.Item item)
		{
			_symbols.Pop();
		}

		/// <summary>
		/// Bullet type is written unless None; style and template always; glyph, indent and offsets
		/// only when they differ from 0, 15, 0 and 0.
		/// </summary>
		private void SaveListBullets(string objectName, Obmevel.Report.List.Bullets bullets)
		{
			if (bullets.Type != BulletType.None)
				_writer.WriteLine(objectName + ".Type = Obmevel.Report.BulletType." + bullets.Type);
			_writer.WriteLine(objectName + ".Style = style" + _gc.Styles[bullets.Style]);
			_writer.WriteLine(objectName + ".Template = " + FormatValue(EscapeString(bullets.Template)));
			if (bullets.Glyph != 0)
				_writer.WriteLine(objectName + ".Glyph = " + FormatValue(bullets.Glyph));
			if (bullets.Indent != 15)
				_writer.WriteLine(objectName + ".Indent = " + FormatValue(bullets.Indent));
			if (bullets.OffsetX != 0)
				_writer.WriteLine(objectName + ".OffsetX = " + FormatValue(bullets.OffsetX));
			if (bullets.OffsetY != 0)
				_writer.WriteLine(objectName + ".OffsetY = " + FormatValue(bullets.OffsetY));
		}

		/// <summary>
		/// Trees use slot 18 with a single node counter fixed at -1, so the node met directly under
		/// the tree is named tree1_node and bound to the tree's Root instead of being added.
		/// </summary>
		public override void Process(Obmevel.Report.Tree.Tree tree)
		{
			Symbol peek = _symbols.Peek();
			Symbol symbol = new ContentSymbol("tree", ++_indexes[18], new Symbol[] { new Symbol("node", -1) });
			_symbols.Push(symbol);
			string containerName = peek.FullName();
			string treeName = symbol.FullName();
			_writer.WriteLine();
			if (tree.Panel == null)
				_writer.WriteLine("Dim " + treeName + " As Obmevel.Report.Tree.ITree = " + containerName + ".AddTree()");
			else
			{
				PropertyCollection attachedValues = tree.Panel.AttachedProperties[tree];
				float left = attachedValues.GetValue("Left", 0F);
				float top = attachedValues.GetValue("Top", 0F);
				float angle = attachedValues.GetValue("Angle", 0F);
				if (angle == 0)
					_writer.WriteLine("Dim " + treeName + " As Obmevel.Report.Tree.ITree = " + containerName + ".AddTree(" + FormatValue(left) + ", " + FormatValue(top) + ")");
				else
					_writer.WriteLine("Dim " + treeName + " As Obmevel.Report.Tree.ITree = " + containerName + ".AddTree(" + FormatValue(left) + ", " + FormatValue(top) + ", " + FormatValue(angle) + ")");
			}
			if (tree.Width.Type != WidthType.Max)
				SaveWidth(treeName, tree.Width);
			if (tree.Height.Type != HeightType.Auto)
				SaveHeight(treeName, tree.Height);
			if (tree.KeepSolid && (tree.Height.Type == HeightType.Auto))
				_writer.WriteLine(treeName + ".KeepSolid = " + FormatValue(true));
			SaveBorders(treeName + ".Borders", tree.Borders, false);
			SaveSpacings(treeName + ".Spacings", tree.Spacings, false);
			SavePaddings(treeName + ".Paddings", tree.Paddings, false);
			SaveBackground(treeName + ".Background", tree.Background, false);
		}

		public override void Exit(Obmevel.Report.Tree.Tree tree)
		{
			_symbols.Pop();
		}

		/// <summary>
		/// Under the tree the counter stays -1 and the node becomes Root. Each node pushes a
		/// ContentSymbol whose child slot 0 has an empty name, so its child nodes are named by
		/// appending _1, _2 and so on, e.g. tree1_node_1 and its first child tree1_node_1_1, all
		/// created with AddNode.
		/// </summary>
		public override void Process(Obmevel.Report.Tree.Node node)
		{
			Symbol peek = _symbols.Peek();
			Symbol symbol = ((ContentSymbol) peek).Content[0];
			// Only counters at or above 0 advance; -1 marks the root position.
			if (symbol.Id > -1)
				symbol.Id++;
			string containerName = peek.FullName();
			string nodeName = containerName + "_" + symbol.FullName();
			// Slot 0 of the pushed symbol numbers child nodes; slot 1 is the caption, fixed at -1.
			_symbols.Push(new ContentSymbol(containerName + "_" + symbol.Name, symbol.Id, new Symbol[] { new Symbol("", 0), new Symbol("caption", -1) }));
			_writer.WriteLine();
			// The -1 id marks the root, bound through .Root instead of AddNode.
			if (symbol.Id == -1)
				_writer.WriteLine("Dim " + nodeName + " As Obmevel.Report.Tree.INode = " + containerName + ".Root");
			else
				_writer.WriteLine("Dim " + nodeName + " As Obmevel.Report.Tree.INode = " + containerName + ".AddNode()");
			// Lines pen, KeepSolid, Indent unless 10 and Interval unless 5 are all optional lines.
			if (node.Lines.Pen != null)
				_writer.WriteLine(nodeName + ".Lines.Pen = pen" + _gc.Pens[node.Lines.Pen]);
			if (node.KeepSolid)
				_writer.WriteLine(nodeName + ".KeepSolid = " + FormatValue(true));
			if (node.Indent != 10)
				_writer.WriteLine(nodeName + ".Indent = " + FormatValue(node.Indent));
			if (node.Interval != 5)
				_writer.WriteLine(nodeName + ".Interval = " + FormatValue(node.Interval));
		}

		public override void Exit(Obmevel.Report.Tree.Node node)
		{
			_symbols.Pop();
		}

		/// <summary>
		/// Captions use the node's child slot 1, fixed at -1, so a node's caption is named e.g.
		/// tree1_node_1_caption and taken from the node's Caption property.
		/// </summary>
		public override void Process(Obmevel.Report.Tree.Caption caption)
		{
			Symbol peek = _symbols.Peek();
			Symbol symbol = ((ContentSymbol) peek).Content[1];
			string containerName = peek.FullName();
			string captionName = containerName + "_" + symbol.FullName();
			_symbols.Push(new Symbol(containerName + "_" + symbol.Name, symbol.Id));
			_writer.WriteLine();
			_writer.WriteLine("Dim " + captionName + " As Obmevel.Report.Tree.ICaption = " + containerName + ".Caption");
			if (caption.Width.Type != WidthType.Max)
				SaveWidth(captionName, caption.Width);
			if (caption.Height.Type != HeightType.Auto)
				SaveHeight(captionName, caption.Height);
			if (caption.Layout != Layout.Vertical)
				_writer.WriteLine(captionName + ".Layout = Obmevel.Report.Layout." + caption.Layout);
			if (caption.KeepSolid && (caption.Height.Type == HeightType.Auto))
				_writer.WriteLine(captionName + ".KeepSolid = " + FormatValue(true));
			SaveAlignment(captionName + ".Alignment", caption.Alignment, false);
			SaveBorders(captionName + ".Borders", caption.Borders, false);
			SaveSpacings(captionName + ".Spacings", caption.Spacings, false);
			SavePaddings(captionName + ".Paddings", caption.Paddings, false);
			SaveBackground(captionName + ".Background", caption.Background, false);
		}

		public override void Exit(Obmevel.Report.Tree.Caption caption)
		{
			_symbols.Pop();
		}

		/// <summary>
		/// Sites use slot 19 and push their symbol; the shapes below add themselves to the site on
		/// top of the stack through its Shapes collection.
		/// </summary>
		public override void Process(Site site)
		{
			Symbol peek = _symbols.Peek();
			Symbol symbol = new Symbol("site", ++_indexes[19]);
			// Pushing the site lets the following shapes find it with Peek.
			_symbols.Push(symbol);
			string containerName = peek.FullName();
			string siteName = symbol.FullName();
			_writer.WriteLine();
			if (site.Panel == null)
				_writer.WriteLine("Dim " + siteName + " As Obmevel.Report.ISite = " + containerName + ".AddSite()");
			else
			{
				PropertyCollection attachedValues = site.Panel.AttachedProperties[site];
				float left = attachedValues.GetValue("Left", 0F);
				float top = attachedValues.GetValue("Top", 0F);
				float angle = attachedValues.GetValue("Angle", 0F);
				if (angle == 0)
					_writer.WriteLine("Dim " + siteName + " As Obmevel.Report.ISite = " + containerName + ".AddSite(" + FormatValue(left) + ", " + FormatValue(top) + ")");
				else
					_writer.WriteLine("Dim " + siteName + " As Obmevel.Report.ISite = " + containerName + ".AddSite(" + FormatValue(left) + ", " + FormatValue(top) + ", " + FormatValue(angle) + ")");
			}
			if (site.Width.Type != WidthType.Max)
				SaveWidth(siteName, site.Width);
			if (site.Height.Type != HeightType.Auto)
				SaveHeight(siteName, site.Height);
			SaveBorders(siteName + ".Borders", site.Borders, false);
			SaveSpacings(siteName + ".Spacings", site.Spacings, false);
			SavePaddings(siteName + ".Paddings", site.Paddings, false);
			SaveBackground(siteName + ".Background", site.Background, false);
		}

		public override void Exit(Site site)
		{
			_symbols.Pop();
		}

		/// <summary>
		/// Labels are leaves from slot 20; position and text are always written, angle only when
		/// non-zero, font and brush only when set.
		/// </summary>
		public override void Process(Obmevel.Report.Shapes.Label label)
		{
			Symbol peek = _symbols.Peek();
			Symbol symbol = new Symbol("label", ++_indexes[20]);
			// The site is on top of the stack while its shapes are processed, so its name prefixes
			// Shapes.AddLabel.
			string siteName = peek.FullName();
			string labelName = symbol.FullName();
			_writer.WriteLine();
			_writer.WriteLine("Dim " + labelName + " As Obmevel.Report.Shapes.ILabel = " + siteName + ".Shapes.AddLabel()");
			_writer.WriteLine(labelName + ".X = " + FormatValue(label.X));
			_writer.WriteLine(labelName + ".Y = " + FormatValue(label.Y));
			_writer.WriteLine(labelName + ".Text = " + FormatValue(EscapeString(label.Text)));
			if (label.Angle != 0)
				_writer.WriteLine(labelName + ".Angle = " + FormatValue(label.Angle));
			if (label.Font != null)
				_writer.WriteLine(labelName + ".Font = font" + _gc.Fonts[label.Font]);
			if (label.Brush != null)
				_writer.WriteLine(labelName + ".Brush = brush" + _gc.Brushes[label.Brush]);
		}

		/// <summary>
		/// Lines always write both endpoints and a pen only when set.
		/// </summary>
		public override void Process(Obmevel.Report.Shapes.Line line)
		{
			Symbol peek = _symbols.Peek();
			Symbol symbol = new Symbol("line", ++_indexes[21]);
			string siteName = peek.FullName();
			string lineName = symbol.FullName();
			_writer.WriteLine();
			_writer.WriteLine("Dim " + lineName + " As Obmevel.Report.Shapes.ILine = " + siteName + ".Shapes.AddLine()");
			_writer.WriteLine(lineName + ".X1 = " + FormatValue(line.X1));
			_writer.WriteLine(lineName + ".Y1 = " + FormatValue(line.Y1));
			_writer.WriteLine(lineName + ".X2 = " + FormatValue(line.X2));
			_writer.WriteLine(lineName + ".Y2 = " + FormatValue(line.Y2));
			if (line.Pen != null)
				_writer.WriteLine(lineName + ".Pen = pen" + _gc.Pens[line.Pen]);
		}

		/// <summary>
		/// Polylines write their points as one VB array literal built by FormatPoints, then a pen
		/// when set.
		/// </summary>
		public override void Process(Obmevel.Report.Shapes.Polyline polyline)
		{
			Symbol peek = _symbols.Peek();
			Symbol symbol = new Symbol("polyline", ++_indexes[22]);
			string siteName = peek.FullName();
			string polylineName = symbol.FullName();
			_writer.WriteLine();
			_writer.WriteLine("Dim " + polylineName + " As Obmevel.Report.Shapes.IPolyline = " + siteName + ".Shapes.AddPolyline()");
			_writer.WriteLine(polylineName + ".Points = " + FormatPoints(polyline.Points));
			if (polyline.Pen != null)
				_writer.WriteLine(polylineName + ".Pen = pen" + _gc.Pens[polyline.Pen]);
		}

		/// <summary>
		/// Polygons write their points, then pen and brush each only when set.
		/// </summary>
		public override void Process(Obmevel.Report.Shapes.Polygon polygon)
		{
			Symbol peek = _symbols.Peek();
			Symbol symbol = new Symbol("polygon", ++_indexes[23]);
			string siteName = peek.FullName();
			string polygonName = symbol.FullName();
			_writer.WriteLine();
			_writer.WriteLine("Dim " + polygonName + " As Obmevel.Report.Shapes.IPolygon = " + siteName + ".Shapes.AddPolygon()");
			_writer.WriteLine(polygonName + ".Points = " + FormatPoints(polygon.Points));
			if (polygon.Pen != null)
				_writer.WriteLine(polygonName + ".Pen = pen" + _gc.Pens[polygon.Pen]);
			if (polygon.Brush != null)
				_writer.WriteLine(polygonName + ".Brush = brush" + _gc.Brushes[polygon.Brush]);
		}

		/// <summary>
		/// Rectangles always write position, size and corner radius; angle, pen and brush are
		/// optional.
		/// </summary>
		public override void Process(Obmevel.Report.Shapes.Rectangle rectangle)
		{
			Symbol peek = _symbols.Peek();
			Symbol symbol = new Symbol("rectangle", ++_indexes[24]);
			string siteName = peek.FullName();
			string rectangleName = symbol.FullName();
			_writer.WriteLine();
			_writer.WriteLine("Dim " + rectangleName + " As Obmevel.Report.Shapes.IRectangle = " + siteName + ".Shapes.AddRectangle()");
			_writer.WriteLine(rectangleName + ".X = " + FormatValue(rectangle.X));
			_writer.WriteLine(rectangleName + ".Y = " + FormatValue(rectangle.Y));
			_writer.WriteLine(rectangleName + ".Width = " + FormatValue(rectangle.Width));
			_writer.WriteLine(rectangleName + ".Height = " + FormatValue(rectangle.Height));
			_writer.WriteLine(rectangleName + ".Radius = " + FormatValue(rectangle.Radius));
			if (rectangle.Angle != 0)
				_writer.WriteLine(rectangleName + ".Angle = " + FormatValue(rectangle.Angle));
			if (rectangle.Pen != null)
				_writer.WriteLine(rectangleName + ".Pen = pen" + _gc.Pens[rectangle.Pen]);
			if (rectangle.Brush != null)
				_writer.WriteLine(rectangleName + ".Brush = brush" + _gc.Brushes[rectangle.Brush]);
		}

		public override void Process(Obmevel.Report.Shapes.Ellipse ellipse)
		{
			Symbol peek = _symbols.Peek();
			Symbol symbol = new Symbol("ellipse", ++_indexes[25]);
			string siteName = peek.FullName();
			string ellipseName = symbol.FullName();
			_writer.WriteLine();
			_writer.WriteLine("Dim " + ellipseName + " As Obmevel.Report.Shapes.IEllipse = " + siteName + ".Shapes.AddEllipse()");
			_writer.WriteLine(ellipseName + ".X = " + FormatValue(ellipse.X));
			_writer.WriteLine(ellipseName + ".Y = " + FormatValue(ellipse.Y));
			_writer.WriteLine(ellipseName + ".Width = " + FormatValue(ellipse.Width));
			_writer.WriteLine(ellipseName + ".Height = " + FormatValue(ellipse.Height));
			if (ellipse.Angle != 0)
				_writer.WriteLine(ellipseName + ".Angle = " + FormatValue(ellipse.Angle));
			if (ellipse.Pen != null)
				_writer.WriteLine(ellipseName + ".Pen = pen" + _gc.Pens[ellipse.Pen]);
			if (ellipse.Brush != null)
				_writer.WriteLine(ellipseName + ".Brush = brush" + _gc.Brushes[ellipse.Brush]);
		}

		/// <summary>
		/// Arcs always write their box and both angles; rotation only when non-zero; they take a
		/// pen but no brush.
		/// </summary>
		public override void Process(Obmevel.Report.Shapes.Arc arc)
		{
			Symbol peek = _symbols.Peek();
			Symbol symbol = new Symbol("arc", ++_indexes[26]);
			string siteName = peek.FullName();
			string arcName = symbol.FullName();
			_writer.WriteLine();
			_writer.WriteLine("Dim " + arcName + " As Obmevel.Report.Shapes.IArc = " + siteName + ".Shapes.AddArc()");
			_writer.WriteLine(arcName + ".X = " + FormatValue(arc.X));
			_writer.WriteLine(arcName + ".Y = " + FormatValue(arc.Y));
			_writer.WriteLine(arcName + ".Width = " + FormatValue(arc.Width));
			_writer.WriteLine(arcName + ".Height = " + FormatValue(arc.Height));
			_writer.WriteLine(arcName + ".StartAngle = " + FormatValue(arc.StartAngle));
			_writer.WriteLine(arcName + ".EndAngle = " + FormatValue(arc.EndAngle));
			if (arc.Angle != 0)
				_writer.WriteLine(arcName + ".Angle = " + FormatValue(arc.Angle));
			if (arc.Pen != null)
				_writer.WriteLine(arcName + ".Pen = pen" + _gc.Pens[arc.Pen]);
		}

		public override void Process(Obmevel.Report.Shapes.Pie pie)
		{
			Symbol peek = _symbols.Peek();
			Symbol symbol = new Symbol("pie", ++_indexes[27]);
			string siteName = peek.FullName();
			string pieName = symbol.FullName();
			_writer.WriteLine();
			_writer.WriteLine("Dim " + pieName + " As Obmevel.Report.Shapes.IPie = " + siteName + ".Shapes.AddPie()");
			_writer.WriteLine(pieName + ".X = " + FormatValue(pie.X));
			_writer.WriteLine(pieName + ".Y = " + FormatValue(pie.Y));
			_writer.WriteLine(pieName + ".Width = " + FormatValue(pie.Width));
			_writer.WriteLine(pieName + ".Height = " + FormatValue(pie.Height));
			_writer.WriteLine(pieName + ".StartAngle = " + FormatValue(pie.StartAngle));
			_writer.WriteLine(pieName + ".EndAngle = " + FormatValue(pie.EndAngle));
			if (pie.Angle != 0)
				_writer.WriteLine(pieName + ".Angle = " + FormatValue(pie.Angle));
			if (pie.Pen != null)
				_writer.WriteLine(pieName + ".Pen = pen" + _gc.Pens[pie.Pen]);
			if (pie.Brush != null)
				_writer.WriteLine(pieName + ".Brush = brush" + _gc.Brushes[pie.Brush]);
		}

		/// <summary>
		/// Paths write pen and brush first, then replay the path's command list in order as MoveTo,
		/// LineTo, CurveTo and ClosePath calls; a command type outside these four writes nothing.
		/// </summary>
		public override void Process(Obmevel.Report.Shapes.Path path)
		{
			Symbol peek = _symbols.Peek();
			Symbol symbol = new Symbol("path", ++_indexes[28]);
			string siteName = peek.FullName();
			string pathName = symbol.FullName();
			_writer.WriteLine();
			_writer.WriteLine("Dim " + pathName + " As Obmevel.Report.Shapes.IPath = " + siteName + ".Shapes.AddPath()");
			if (path.Pen != null)
				_writer.WriteLine(pathName + ".Pen = pen" + _gc.Pens[path.Pen]);
			if (path.Brush != null)
				_writer.WriteLine(pathName + ".Brush = brush" + _gc.Brushes[path.Brush]);
			foreach (Obmevel.Graphics.Path.ICommand command in path.Data.Commands)
			{
				switch (command.Type)
				{
					case Obmevel.Graphics.Path.CommandType.MoveTo:
						Obmevel.Graphics.Path.MoveToCommand moveToCommand = (Obmevel.Graphics.Path.MoveToCommand) command;
						_writer.WriteLine(pathName + ".MoveTo(" + FormatValue(moveToCommand.X) + ", " + FormatValue(moveToCommand.Y) + ")");
						break;
					case Obmevel.Graphics.Path.CommandType.LineTo:
						Obmevel.Graphics.Path.LineToCommand lineToCommand = (Obmevel.Graphics.Path.LineToCommand) command;
						_writer.WriteLine(pathName + ".LineTo(" + FormatValue(lineToCommand.X) + ", " + FormatValue(lineToCommand.Y) + ")");
						break;
					case Obmevel.Graphics.Path.CommandType.CurveTo:
						Obmevel.Graphics.Path.CurveToCommand curveToCommand = (Obmevel.Graphics.Path.CurveToCommand) command;
						_writer.WriteLine(pathName + ".CurveTo(" + FormatValue(curveToCommand.X1) + ", " + FormatValue(curveToCommand.Y1) + ", " + FormatValue(curveToCommand.X2) + ", " + FormatValue(curveToCommand.Y2) + ", " + FormatValue(curveToCommand.X3) + ", " + FormatValue(curveToCommand.Y3) + ")");
						break;
					case Obmevel.Graphics.Path.CommandType.ClosePath:
						_writer.WriteLine(pathName + ".ClosePath()");
						break;
				}
			}
		}

		/// <summary>
		/// Canvases use slot 29. After the box properties the canvas's recorded stream is replayed:
		/// each byte is an operation code followed by operands read with the reader, and each code
		/// becomes one method call or property assignment on canvasN.
		/// </summary>
		public override void Process(Canvas canvas)
		{
			Symbol peek = _symbols.Peek();
			Symbol symbol = new Symbol("canvas", ++_indexes[29]);
			string containerName = peek.FullName();
			string canvasName = symbol.FullName();
			_writer.WriteLine();
			if (canvas.Panel == null)
				_writer.WriteLine("Dim " + canvasName + " As Obmevel.Report.ICanvas = " + containerName + ".AddCanvas()");
			else
			{
				PropertyCollection attachedValues = canvas.Panel.AttachedProperties[canvas];
				float left = attachedValues.GetValue("Left", 0F);
				float top = attachedValues.GetValue("Top", 0F);
				float angle = attachedValues.GetValue("Angle", 0F);
				if (angle == 0)
					_writer.WriteLine("Dim " + canvasName + " As Obmevel.Report.ICanvas = " + containerName + ".AddCanvas(" + FormatValue(left) + ", " + FormatValue(top) + ")");
				else
					_writer.WriteLine("Dim " + canvasName + " As Obmevel.Report.ICanvas = " + containerName + ".AddCanvas(" + FormatValue(left) + ", " + FormatValue(top) + ", " + FormatValue(angle) + ")");
			}
			if (canvas.Width.Type != WidthType.Max)
				SaveWidth(canvasName, canvas.Width);
			if (canvas.Height.Type != HeightType.Auto)
				SaveHeight(canvasName, canvas.Height);
			SaveBorders(canvasName + ".Borders", canvas.Borders, false);
			SaveSpacings(canvasName + ".Spacings", canvas.Spacings, false);
			SavePaddings(canvasName + ".Paddings", canvas.Paddings, false);
			SaveBackground(canvasName + ".Background", canvas.Background, false);
			// The reader wraps the canvas's recorded stream.
			Canvas.Reader reader = new Canvas.Reader(canvas.Stream);
			// Rewinding makes the replay start at the first recorded operation whatever the
			// stream's current position is.
			reader.Stream.Position = 0;
			while (true)
			{
				// ReadByte returns -1 at end of stream, which ends the method.
				int code = reader.ReadByte();
				if (code == -1)
					return;
				// Operands are read inside the string concatenation, and C# evaluates those
				// operands left to right, so reads happen in argument order; reordering parts of a
				// line would give values to the wrong arguments. A byte with no case is skipped
				// without reading operands.
				switch (code)
				{
					// Resource codes carry an int index into the report's font, brush or pen list;
					// the object found there is mapped through _gc to its collected variable name.
					case 1:
						Obmevel.Graphics.Font font = _report.Fonts[reader.ReadInt()];
						_writer.WriteLine(canvasName + ".Font = font" + _gc.Fonts[font]);
						break;
					case 2:
						// Codes 2, 4 and 6 clear the font, brush or pen by assigning Nothing.
						_writer.WriteLine(canvasName + ".Font = Nothing");
						break;
					case 3:
						Obmevel.Graphics.Brush brush = _report.Brushes[reader.ReadInt()];
						_writer.WriteLine(canvasName + ".Brush = brush" + _gc.Brushes[brush]);
						break;
					case 4:
						_writer.WriteLine(canvasName + ".Brush = Nothing");
						break;
					case 5:
						Obmevel.Graphics.Pen pen = _report.Pens[reader.ReadInt()];
						_writer.WriteLine(canvasName + ".Pen = pen" + _gc.Pens[pen]);
						break;
					case 6:
						_writer.WriteLine(canvasName + ".Pen = Nothing");
						break;
					case 7:
						// Text position reads two floats, x then y.
						_writer.WriteLine(canvasName + ".TextPosition = New Obmevel.Graphics.Point(" + FormatValue(reader.ReadFloat()) + ", " + FormatValue(reader.ReadFloat()) + ")");
						break;
					case 8:
						_writer.WriteLine(canvasName + ".CharSpacing = " + FormatValue(reader.ReadFloat()));
						break;
					case 9:
						_writer.WriteLine(canvasName + ".AlternateFill = " + FormatValue(reader.ReadBoolean()));
						break;
					case 10:
						// Clip rectangles read four floats in argument order.
						_writer.WriteLine(canvasName + ".SaveClip(" + FormatValue(reader.ReadFloat()) + ", " + FormatValue(reader.ReadFloat()) + ", " + FormatValue(reader.ReadFloat()) + ", " + FormatValue(reader.ReadFloat()) + ")");
						break;
					case 11:
						_writer.WriteLine(canvasName + ".RestoreClip()");
						break;
					case 12:
						_writer.WriteLine(canvasName + ".SaveState()");
						break;
					case 13:
						_writer.WriteLine(canvasName + ".RestoreState()");
						break;
					case 14:
						// A transform reads six floats, written in the order of the Matrix
						// constructor arguments.
						_writer.WriteLine(canvasName + ".Transform(New Obmevel.Graphics.Matrix(" + FormatValue(reader.ReadFloat()) + ", " + FormatValue(reader.ReadFloat()) + ", " + FormatValue(reader.ReadFloat()) + ", " + FormatValue(reader.ReadFloat()) + ", " + FormatValue(reader.ReadFloat()) + ", " + FormatValue(reader.ReadFloat()) + "))");
						break;
					case 15:
						// String operands are read and escaped like any other text.
						_writer.WriteLine(canvasName + ".StartHyperlink(" + FormatValue(EscapeString(reader.ReadString())) + ")");
						break;
					case 16:
						// This hyperlink form reads an int followed by two floats.
						_writer.WriteLine(canvasName + ".StartHyperlink(" + FormatValue(reader.ReadInt()) + ", " + FormatValue(reader.ReadFloat()) + ", " + FormatValue(reader.ReadFloat()) + ")");
						break;
					case 17:
						_writer.WriteLine(canvasName + ".PauseHyperlink()");
						break;
					case 18:
						_writer.WriteLine(canvasName + ".ResumeHyperlink()");
						break;
					case 19:
						_writer.WriteLine(canvasName + ".EndHyperlink()");
						break;
					case 20:
						_writer.WriteLine(canvasName + ".HyperlinkArea(" + FormatValue(reader.ReadFloat()) + ", " + FormatValue(reader.ReadFloat()) + ", " + FormatValue(reader.ReadFloat()) + ", " + FormatValue(reader.ReadFloat()) + ")");
						break;
					case 21:
						_writer.WriteLine(canvasName + ".DrawString(" + FormatValue(reader.ReadFloat()) + ", " + FormatValue(reader.ReadFloat()) + ", " + FormatValue(EscapeString(reader.ReadString())) + ")");
						break;
					case 22:
						_writer.WriteLine(canvasName + ".DrawSpacing(" + FormatValue(reader.ReadFloat()) + ")");
						break;
					case 23:
						// The paint mode is stored as one byte after the coordinates and written
						// as the PaintMode member name for that value.
						_writer.WriteLine(canvasName + ".DrawRectangle(" + FormatValue(reader.ReadFloat()) + ", " + FormatValue(reader.ReadFloat()) + ", " + FormatValue(reader.ReadFloat()) + ", " + FormatValue(reader.ReadFloat()) + ", Obmevel.Graphics.PaintMode." + ((Obmevel.Graphics.PaintMode) reader.ReadByte()) + ")");
						break;
					case 24:
						_writer.WriteLine(canvasName + ".DrawRoundRect(" + FormatValue(reader.ReadFloat()) + ", " + FormatValue(reader.ReadFloat()) + ", " + FormatValue(reader.ReadFloat()) + ", " + FormatValue(reader.ReadFloat()) + ", " + FormatValue(reader.ReadFloat()) + ", " + FormatValue(reader.ReadFloat()) + ", Obmevel.Graphics.PaintMode." + ((Obmevel.Graphics.PaintMode) reader.ReadByte()) + ")");
						break;
					case 25:
						_writer.WriteLine(canvasName + ".DrawLine(" + FormatValue(reader.ReadFloat()) + ", " + FormatValue(reader.ReadFloat()) + ", " + FormatValue(reader.ReadFloat()) + ", " + FormatValue(reader.ReadFloat()) + ")");
						break;
					case 26:
						// Point lists are read as one unit and written through FormatPoints.
						_writer.WriteLine(canvasName + ".DrawLines(" + FormatPoints(reader.ReadPoints()) + ")");
						break;
					case 27:
						_writer.WriteLine(canvasName + ".DrawPolygon(" + FormatPoints(reader.ReadPoints()) + ", Obmevel.Graphics.PaintMode." + ((Obmevel.Graphics.PaintMode) reader.ReadByte()) + ")");
						break;
					case 28:
						_writer.WriteLine(canvasName + ".DrawEllipse(" + FormatValue(reader.ReadFloat()) + ", " + FormatValue(reader.ReadFloat()) + ", " + FormatValue(reader.ReadFloat()) + ", " + FormatValue(reader.ReadFloat()) + ", Obmevel.Graphics.PaintMode." + ((Obmevel.Graphics.PaintMode) reader.ReadByte()) + ")");
						break;
					case 29:
						_writer.WriteLine(canvasName + ".DrawArc(" + FormatValue(reader.ReadFloat()) + ", " + FormatValue(reader.ReadFloat()) + ", " + FormatValue(reader.ReadFloat()) + ", " + FormatValue(reader.ReadFloat()) + ", " + FormatValue(reader.ReadFloat()) + ", " + FormatValue(reader.ReadFloat()) + ", Obmevel.Graphics.PaintMode." + ((Obmevel.Graphics.PaintMode) reader.ReadByte()) + ")");
						break;
					case 30:
						_writer.WriteLine(canvasName + ".DrawPie(" + FormatValue(reader.ReadFloat()) + ", " + FormatValue(reader.ReadFloat()) + ", " + FormatValue(reader.ReadFloat()) + ", " + FormatValue(reader.ReadFloat()) + ", " + FormatValue(reader.ReadFloat()) + ", " + FormatValue(reader.ReadFloat()) + ", Obmevel.Graphics.PaintMode." + ((Obmevel.Graphics.PaintMode) reader.ReadByte()) + ")");
						break;
					case 31:
						_writer.WriteLine(canvasName + ".DrawChord(" + FormatValue(reader.ReadFloat()) + ", " + FormatValue(reader.ReadFloat()) + ", " + FormatValue(reader.ReadFloat()) + ", " + FormatValue(reader.ReadFloat()) + ", " + FormatValue(reader.ReadFloat()) + ", " + FormatValue(reader.ReadFloat()) + ", Obmevel.Graphics.PaintMode." + ((Obmevel.Graphics.PaintMode) reader.ReadByte()) + ")");
						break;
					case 32:
						// Curves read the points and then one more float.
						_writer.WriteLine(canvasName + ".DrawCurve(" + FormatPoints(reader.ReadPoints()) + ", " + FormatValue(reader.ReadFloat()) + ")");
						break;
					case 33:
						_writer.WriteLine(canvasName + ".DrawClosedCurve(" + FormatPoints(reader.ReadPoints()) + ", " + FormatValue(reader.ReadFloat()) + ", Obmevel.Graphics.PaintMode." + ((Obmevel.Graphics.PaintMode) reader.ReadByte()) + ")");
						break;
					case 34:
						_writer.WriteLine(canvasName + ".DrawBezier(" + FormatValue(reader.ReadFloat()) + ", " + FormatValue(reader.ReadFloat()) + ", " + FormatValue(reader.ReadFloat()) + ", " + FormatValue(reader.ReadFloat()) + ", " + FormatValue(reader.ReadFloat()) + ", " + FormatValue(reader.ReadFloat()) + ", " + FormatValue(reader.ReadFloat()) + ", " + FormatValue(reader.ReadFloat()) + ")");
						break;
					case 35:
						_writer.WriteLine(canvasName + ".DrawBeziers(" + FormatPoints(reader.ReadPoints()) + ", Obmevel.Graphics.PaintMode." + ((Obmevel.Graphics.PaintMode) reader.ReadByte()) + ")");
						break;
					case 36:
						// Shape building starts with a paint mode byte and continues with the
						// MoveTo, LineTo, CurveTo and ClosePath codes until EndShape.
						_writer.WriteLine(canvasName + ".StartShape(Obmevel.Graphics.PaintMode." + ((Obmevel.Graphics.PaintMode) reader.ReadByte()) + ")");
						break;
					case 37:
						_writer.WriteLine(canvasName + ".MoveTo(" + FormatValue(reader.ReadFloat()) + ", " + FormatValue(reader.ReadFloat()) + ")");
						break;
					case 38:
						_writer.WriteLine(canvasName + ".LineTo(" + FormatValue(reader.ReadFloat()) + ", " + FormatValue(reader.ReadFloat()) + ")");
						break;
					case 39:
						_writer.WriteLine(canvasName + ".CurveTo(" + FormatValue(reader.ReadFloat()) + ", " + FormatValue(reader.ReadFloat()) + ", " + FormatValue(reader.ReadFloat()) + ", " + FormatValue(reader.ReadFloat()) + ", " + FormatValue(reader.ReadFloat()) + ", " + FormatValue(reader.ReadFloat()) + ")");
						break;
					case 40:
						_writer.WriteLine(canvasName + ".ClosePath()");
						break;
					case 41:
						_writer.WriteLine(canvasName + ".EndShape()");
						break;
					// Image drawing reads the image index and four floats first, then a boolean
					// telling whether a transparent color follows; one more float is read last in
					// every branch.
					case 42:
						Obmevel.Graphics.Image image = _report.Images[reader.ReadInt()];
						float x = reader.ReadFloat();
						float y = reader.ReadFloat();
						float width = reader.ReadFloat();
						float height = reader.ReadFloat();
						if (reader.ReadBoolean())
						{
							// The color is read only when the flag was true, so the stream layout
							// depends on that boolean; a named color is written as a Colors
							// member.
							Obmevel.Graphics.Color transparentColor = reader.ReadColor();
							string name = transparentColor.Name;
							if (name != null)
								_writer.WriteLine(canvasName + ".DrawImage(image" + _gc.Images[image] + ", " + FormatValue(x) + ", " + FormatValue(y) + ", " + FormatValue(width) + ", " + FormatValue(height) + ", Obmevel.Graphics.Colors." + name + ", " + FormatValue(reader.ReadFloat()) + ")");
							else
								_writer.WriteLine(canvasName + ".DrawImage(image" + _gc.Images[image] + ", " + FormatValue(x) + ", " + FormatValue(y) + ", " + FormatValue(width) + ", " + FormatValue(height) + ", New Obmevel.Graphics.Color(" + FormatColor(transparentColor) + "), " + FormatValue(reader.ReadFloat()) + ")");
						}
						else
						{
							_writer.WriteLine(canvasName + ".DrawImage(image" + _gc.Images[image] + ", " + FormatValue(x) + ", " + FormatValue(y) + ", " + FormatValue(width) + ", " + FormatValue(height) + ", " + FormatValue(reader.ReadFloat()) + ")");
						}
						break;
				}
			}
		}

		/// <summary>
		/// Rotators use slot 30 and push their symbol; Backward is written only when true.
		/// </summary>
		public override void Process(Rotator rotator)
		{
			Symbol peek = _symbols.Peek();
			Symbol symbol = new Symbol("rotator", ++_indexes[30]);
			_symbols.Push(symbol);
			string containerName = peek.FullName();
			string rotatorName = symbol.FullName();
			_writer.WriteLine();
			_writer.WriteLine("Dim " + rotatorName + " As Obmevel.Report.IRotator = " + containerName + ".AddRotator()");
			if (rotator.Width.Type != WidthType.Max)
				SaveWidth(rotatorName, rotator.Width);
			if (rotator.Height.Type != HeightType.Auto)
				SaveHeight(rotatorName, rotator.Height);
			if (rotator.Backward)
				_writer.WriteLine(rotatorName + ".Backward = " + FormatValue(true));
			SaveAlignment(rotatorName + ".Alignment", rotator.Alignment, false);
			SaveBorders(rotatorName + ".Borders", rotator.Borders, false);
			SaveSpacings(rotatorName + ".Spacings", rotator.Spacings, false);
			SavePaddings(rotatorName + ".Paddings", rotator.Paddings, false);
			SaveBackground(rotatorName + ".Background", rotator.Background, false);
}

		public override void Exit(Rotator rotator)
		{
			_symbols.Pop();
		}

		/// <summary>
		/// Containers are declared through AddContainer with their escaped name and push their
		/// symbol for their content.
		/// </summary>
		public override void Process(Container container)
		{
			Symbol peek = _symbols.Peek();
			// The id comes from _gc.Containers rather than a counter, so containerN is the same
			// name a Condition refers to.
			Symbol symbol = new Symbol("container", _gc.Containers[container]);
			_symbols.Push(symbol);
			string containerName = peek.FullName();
			string containerRefName = symbol.FullName();
			_writer.WriteLine();
			_writer.WriteLine("Dim " + containerRefName + " As Obmevel.Report.IContainer = " + containerName + ".AddContainer(" + FormatValue(EscapeString(container.Name)) + ")");
			if (container.Width.Type != WidthType.Max)
				SaveWidth(containerRefName, container.Width);
			if (container.Height.Type != HeightType.Auto)
				SaveHeight(containerRefName, container.Height);
			SaveAlignment(containerRefName + ".Alignment", container.Alignment, false);
			SaveBorders(containerRefName + ".Borders", container.Borders, false);
			SaveSpacings(containerRefName + ".Spacings", container.Spacings, false);
			SavePaddings(containerRefName + ".Paddings", container.Paddings, false);
			SaveBackground(containerRefName + ".Background", container.Background, false);
		}

		public override void Exit(Container container)
		{
			_symbols.Pop();
		}

		/// <summary>
		/// Conditions use slot 31 and push their symbol for their content.
		/// </summary>
		public override void Process(Condition condition)
		{
			Symbol peek = _symbols.Peek();
			Symbol symbol = new Symbol("condition", ++_indexes[31]);
			_symbols.Push(symbol);
			string containerName = peek.FullName();
			string conditionName = symbol.FullName();
			_writer.WriteLine();
			// The condition refers to its container by the same collector id, followed by the Fit
			// value.
			_writer.WriteLine("Dim " + conditionName + " As Obmevel.Report.ICondition = " + containerName + ".AddCondition(container" + _gc.Containers[condition.Container] + ", " + FormatValue(condition.Fit) + ")");
		}

		public override void Exit(Condition condition)
		{
			_symbols.Pop();
		}

		/// <summary>
		/// Stretchers use slot 32; Clearance is written unless 0.
		/// </summary>
		public override void Process(Stretcher stretcher)
		{
			Symbol peek = _symbols.Peek();
			Symbol symbol = new Symbol("stretcher", ++_indexes[32]);
			string containerName = peek.FullName();
			string stretcherName = symbol.FullName();
			_writer.WriteLine();
			_writer.WriteLine("Dim " + stretcherName + " As Obmevel.Report.IStretcher = " + containerName + ".AddStretcher()");
			if (stretcher.Clearance != 0)
				_writer.WriteLine(stretcherName + ".Clearance = " + FormatValue(stretcher.Clearance));
		}

		/// <summary>
		/// Dummies and page breaks have no variable and write one call on the current container.
		/// </summary>
		public override void Process(Dummy dummy)
		{
			Symbol peek = _symbols.Peek();
			string containerName = peek.FullName();
			_writer.WriteLine();
			_writer.WriteLine(containerName + ".AddDummy()");
		}

		public override void Process(PageBreak pageBreak)
		{
			Symbol peek = _symbols.Peek();
			string containerName = peek.FullName();
			_writer.WriteLine();
			_writer.WriteLine(containerName + ".AddPageBreak()");
		}

		/// <summary>
		/// The table of contents is declared under the fixed name toc.
		/// </summary>
		public override void Process(Obmevel.Report.TOC.TOC toc)
		{
			Symbol peek = _symbols.Peek();
			string containerName = peek.FullName();
			string tocName = "toc";
			_writer.WriteLine();
			_writer.WriteLine("Dim " + tocName + " As Obmevel.Report.TOC.ITOC = " + containerName + ".AddTOC()");
			// Level numbering starts at 1 and rises with each level, giving toc_level1, toc_level2
			// and so on.
			int id = 1;
			foreach (Obmevel.Report.TOC.Level level in toc.Levels)
			{
				SaveTOCLevel(tocName, id++, level);
			}
		}

		/// <summary>
		/// Each level gets a style reference, a leader unless Spaces, and indents through
		/// SaveIndents.
		/// </summary>
		private void SaveTOCLevel(string tocName, int id, Obmevel.Report.TOC.Level level)
		{
			string levelName = tocName + "_level" + id;
			_writer.WriteLine();
			_writer.WriteLine("Dim " + levelName + " As Obmevel.Report.TOC.ILevel = " + tocName + ".AddLevel()");
			_writer.WriteLine(levelName + ".Style = style" + _gc.Styles[level.Style]);
			if (level.Leader != LeaderFormat.Spaces)
				_writer.WriteLine(levelName + ".Leader = Obmevel.Report.LeaderFormat." + level.Leader);
			SaveIndents(levelName + ".Indents", level.Indents, false);
		}

		/// <summary>
		/// Indexes are declared under the fixed name index; the alphabet goes first, then levels
		/// numbered from 1 as index_level1 and so on.
		/// </summary>
		public override void Process(Obmevel.Report.Index.Index index)
		{
			Symbol peek = _symbols.Peek();
			string containerName = peek.FullName();
			string indexName = "index";
			_writer.WriteLine();
			_writer.WriteLine("Dim " + indexName + " As Obmevel.Report.Index.IIndex = " + containerName + ".AddIndex()");
			SaveIndexAlphabet(indexName, index.Alphabet);
			int id = 1;
			foreach (Obmevel.Report.Index.Level level in index.Levels)
			{
				SaveIndexLevel(indexName, id++, level);
			}
		}

		/// <summary>
		/// The alphabet object is taken from the index's Alphabet property; Alignment is written
		/// unless Center.
		/// </summary>
		private void SaveIndexAlphabet(string indexName, Obmevel.Report.Index.IAlphabet alphabet)
		{
			string alphabetName = indexName + "_alphabet";
			_writer.WriteLine();
			_writer.WriteLine("Dim " + alphabetName + " As Obmevel.Report.Index.IAlphabet = " + indexName + ".Alphabet");
			_writer.WriteLine(alphabetName + ".Style = style" + _gc.Styles[alphabet.Style]);
			if (alphabet.Alignment != AlphabetAlignment.Center)
				_writer.WriteLine(alphabetName + ".Alignment = Obmevel.Report.AlphabetAlignment." + alphabet.Alignment);
			SaveIndents(alphabetName + ".Indents", alphabet.Indents, false);
		}

		private void SaveIndexLevel(string indexName, int id, Obmevel.Report.Index.Level level)
		{
			string levelName = indexName + "_level" + id;
			_writer.WriteLine();
			_writer.WriteLine("Dim " + levelName + " As Obmevel.Report.Index.ILevel = " + indexName + ".AddLevel()");
			_writer.WriteLine(levelName + ".Style = style" + _gc.Styles[level.Style]);
			SaveIndents(levelName + ".Indents", level.Indents, false);
		}

		/// <summary>
		/// General content alignment with the same omission rule as the text version: editing
		/// leaves out Top and Left, and creating writes both into a new ContentAlignment.
		/// </summary>
		private void SaveAlignment(string objectName, ContentAlignment alignment, bool create)
		{
			if (create)
			{
				_writer.WriteLine(objectName + " = New Obmevel.Report.ContentAlignment(Obmevel.Report.Alignment." + alignment.Horizontal + ", Obmevel.Report.Alignment." + alignment.Vertical + ")");
			}
			else
			{
				if (alignment.Vertical == Alignment.Top)
				{
					if (alignment.Horizontal != Alignment.Left)
						_writer.WriteLine(objectName + ".Horizontal = Obmevel.Report.Alignment." + alignment.Horizontal);
				}
				else
				{
					if (alignment.Horizontal == Alignment.Left)
						_writer.WriteLine(objectName + ".Vertical = Obmevel.Report.Alignment." + alignment.Vertical);
					else
					{
						_writer.WriteLine(objectName + ".Horizontal = Obmevel.Report.Alignment." + alignment.Horizontal);
						_writer.WriteLine(objectName + ".Vertical = Obmevel.Report.Alignment." + alignment.Vertical);
					}
				}
			}
		}

		/// <summary>
		/// Writes borders in the shortest form. If all four sides and all four corners share one
		/// non-null pen and the corners one radius, a single New Borders(penN, radius) is assigned
		/// and corners are not written again. If only the sides match, one pen is written and
		/// SaveCorners follows; otherwise each non-null side pen is written, then the corners.
		/// </summary>
		private void SaveBorders(string objectName, Borders borders, bool create)
		{
			// Equals is called on the left pen only after the null check; a null right, top or
			// bottom pen compares unequal and sends the borders to the per-side branch.
			if ((borders.Left.Pen != null) && (borders.Left.Pen.Equals(borders.Right.Pen)) &&
			    (borders.Left.Pen.Equals(borders.Top.Pen)) && (borders.Left.Pen.Equals(borders.Bottom.Pen)))
			{
				Corners corrners = borders.Corners;
				if (borders.Left.Pen.Equals(corrners.TopLeft.Pen))
				{
					// Radii are compared exactly, so one differing corner radius rules out the
					// combined form.
					if ((corrners.TopLeft.Radius == corrners.TopRight.Radius) &&
					    (corrners.TopLeft.Radius == corrners.BottomLeft.Radius) &&
					    (corrners.TopLeft.Radius == corrners.BottomRight.Radius))
					{
						if ((corrners.TopLeft.Pen.Equals(corrners.TopRight.Pen)) &&
						    (corrners.TopLeft.Pen.Equals(corrners.BottomLeft.Pen)) &&
						    (corrners.TopLeft.Pen.Equals(corrners.BottomRight.Pen)))
						{
							// This combined form is assigned even when create is false, replacing
							// the borders object.
							_writer.WriteLine(objectName + " = New Obmevel.Report.Borders(pen" + _gc.Pens[corrners.TopLeft.Pen] + ", " + FormatValue(corrners.TopLeft.Radius) + ")");
							return;
						}
					}
				}
				// With create true a new Borders object is built; otherwise the shared pen is set
				// through the All property of the existing one.
				if (create)
					_writer.WriteLine(objectName + " = New Obmevel.Report.Borders(pen" + _gc.Pens[borders.Left.Pen] + ")");
				else
					_writer.WriteLine(objectName + ".All = New Obmevel.Report.Border(pen" + _gc.Pens[borders.Left.Pen] + ")");
			}
			else
			{
				// Creating first assigns an empty Borders so the per-side assignments below have
				// an object to set.
				if (create)
					_writer.WriteLine(objectName + " = New Obmevel.Report.Borders()");
				if (borders.Left.Pen != null)
					_writer.WriteLine(objectName + ".Left.Pen = pen" + _gc.Pens[borders.Left.Pen]);
				if (borders.Right.Pen != null)
					_writer.WriteLine(objectName + ".Right.Pen = pen" + _gc.Pens[borders.Right.Pen]);
				if (borders.Top.Pen != null)
					_writer.WriteLine(objectName + ".Top.Pen = pen" + _gc.Pens[borders.Top.Pen]);
				if (borders.Bottom.Pen != null)
					_writer.WriteLine(objectName + ".Bottom.Pen = pen" + _gc.Pens[borders.Bottom.Pen]);
			}
			SaveCorners(objectName + ".Corners", borders.Corners);
		}

		/// <summary>
		/// Corners with one pen and one radius are written as a single .All assignment; otherwise
		/// each corner with a non-null pen writes its pen and, when non-zero, its radius, and a
		/// corner without a pen writes nothing.
		/// </summary>
		private void SaveCorners(string objectName, Corners corners)
		{
			if (corners.TopLeft.Pen != null)
			{
				if ((corners.TopLeft.Radius == corners.TopRight.Radius) && (corners.TopLeft.Radius == corners.BottomLeft.Radius) && (corners.TopLeft.Radius == corners.BottomRight.Radius))
				{
					if ((corners.TopLeft.Pen.Equals(corners.TopRight.Pen)) && (corners.TopLeft.Pen.Equals(corners.BottomLeft.Pen)) && (corners.TopLeft.Pen.Equals(corners.BottomRight.Pen)))
					{
						_writer.WriteLine(objectName + ".All = New Obmevel.Report.Corner(pen" + _gc.Pens[corners.TopLeft.Pen] + ", " + FormatValue(corners.TopLeft.Radius) + ")");
						return;
					}
				}
			}
			if (corners.TopLeft.Pen != null)
			{
				_writer.WriteLine(objectName + ".TopLeft.Pen = pen" + _gc.Pens[corners.TopLeft.Pen]);
				if (corners.TopLeft.Radius != 0)
					_writer.WriteLine(objectName + ".TopLeft.Radius = " + FormatValue(corners.TopLeft.Radius));
			}
			if (corners.TopRight.Pen != null)
			{
				_writer.WriteLine(objectName + ".TopRight.Pen = pen" + _gc.Pens[corners.TopRight.Pen]);
				if (corners.TopRight.Radius != 0)
					_writer.WriteLine(objectName + ".TopRight.Radius = " + FormatValue(corners.TopRight.Radius));
			}
			if (corners.BottomLeft.Pen != null)
			{
				_writer.WriteLine(objectName + ".BottomLeft.Pen = pen" + _gc.Pens[corners.BottomLeft.Pen]);
				if (corners.BottomLeft.Radius != 0)
					_writer.WriteLine(objectName + ".BottomLeft.Radius = " + FormatValue(corners.BottomLeft.Radius));
			}
			if (corners.BottomRight.Pen != null)
			{
				_writer.WriteLine(objectName + ".BottomRight.Pen = pen" + _gc.Pens[corners.BottomRight.Pen]);
				if (corners.BottomRight.Radius != 0)
					_writer.WriteLine(objectName + ".BottomRight.Radius = " + FormatValue(corners.BottomRight.Radius));
			}
		}

		/// <summary>
		/// Creating builds one constructor with one, two or four values depending on symmetry;
		/// editing assigns .All, .Horizontal and .Vertical, or each side, skipping zeros. For
		/// example Left=Right=5 and Top=Bottom=2 give .Horizontal = 5 and .Vertical = 2 when
		/// editing, or New Spacings(5, 2) when creating.
		/// </summary>
		private void SaveSpacings(string objectName, Spacings spacings, bool create)
		{
			if (create)
			{
				// Symmetric values pick the one- or two-argument constructor, e.g. all sides 3
				// give New Spacings(3).
				if ((spacings.Left == spacings.Right) && (spacings.Top == spacings.Bottom))
				{
					if (spacings.Left == spacings.Top)
						_writer.WriteLine(objectName + " = New Obmevel.Report.Spacings(" + FormatValue(spacings.Left) + ")");
					else
						_writer.WriteLine(objectName + " = New Obmevel.Report.Spacings(" + FormatValue(spacings.Left) + ", " + FormatValue(spacings.Top) + ")");
				}
				else
				{
					// Asymmetric spacings pass all four sides in the order left, right, top,
					// bottom.
					_writer.WriteLine(objectName + " = New Obmevel.Report.Spacings(" + FormatValue(spacings.Left) + ", " + FormatValue(spacings.Right) + ", " + FormatValue(spacings.Top) + ", " + FormatValue(spacings.Bottom) + ")");
				}
			}
			else
			{
				if ((spacings.Left == spacings.Right) && (spacings.Top == spacings.Bottom))
				{
					if (spacings.Left == spacings.Top)
					{
						// A uniform spacing of zero writes no line in the editing form.
						if (spacings.Left != 0)
							_writer.WriteLine(objectName + ".All = " + FormatValue(spacings.Left));
					}
					else
					{
						if (spacings.Left != 0)
							_writer.WriteLine(objectName + ".Horizontal = " + FormatValue(spacings.Left));
						if (spacings.Top != 0)
							_writer.WriteLine(objectName + ".Vertical = " + FormatValue(spacings.Top));
					}
				}
				else
				{
					// Sides are written individually with zeros skipped, e.g. Left 2 and Top 4
					// with the others 0 give .Left = 2 and .Top = 4.
					if (spacings.Left != 0)
						_writer.WriteLine(objectName + ".Left = " + FormatValue(spacings.Left));
					if (spacings.Right != 0)
						_writer.WriteLine(objectName + ".Right = " + FormatValue(spacings.Right));
					if (spacings.Top != 0)
						_writer.WriteLine(objectName + ".Top = " + FormatValue(spacings.Top));
					if (spacings.Bottom != 0)
						_writer.WriteLine(objectName + ".Bottom = " + FormatValue(spacings.Bottom));
				}
			}
		}

		/// <summary>
		/// Left and right only: equal values use the one-argument form or .All, unequal ones two
		/// arguments or separate assignments, with zeros skipped when editing.
		/// </summary>
		private void SaveHorizontalSpacings(string objectName, HorizontalSpacings spacings, bool create)
		{
			if (create)
			{
				if (spacings.Left == spacings.Right)
					_writer.WriteLine(objectName + " = New Obmevel.Report.HorizontalSpacings(" + FormatValue(spacings.Left) + ")");
				else
					_writer.WriteLine(objectName + " = New Obmevel.Report.HorizontalSpacings(" + FormatValue(spacings.Left) + ", " + FormatValue(spacings.Right) + ")");
			}
			else
			{
				if (spacings.Left == spacings.Right)
				{
					if (spacings.Left != 0)
						_writer.WriteLine(objectName + ".All = " + FormatValue(spacings.Left));
				}
				else
				{
					if (spacings.Left != 0)
						_writer.WriteLine(objectName + ".Left = " + FormatValue(spacings.Left));
					if (spacings.Right != 0)
						_writer.WriteLine(objectName + ".Right = " + FormatValue(spacings.Right));
				}
			}
		}

		/// <summary>
		/// Top and bottom only; when editing, equal non-zero values become one .All assignment,
		/// unequal ones separate Top and Bottom lines, and zeros are skipped.
		/// </summary>
		private void SaveVerticalSpacings(string objectName, VerticalSpacings spacings, bool create)
		{
			if (create)
			{
				if (spacings.Top == spacings.Bottom)
					_writer.WriteLine(objectName + " = New Obmevel.Report.HorizontalSpacings(" + FormatValue(spacings.Top) + ")");
				else
					_writer.WriteLine(objectName + " = New Obmevel.Report.HorizontalSpacings(" + FormatValue(spacings.Top) + ", " + FormatValue(spacings.Bottom) + ")");
			}
			else
			{
				if (spacings.Top == spacings.Bottom)
				{
					if (spacings.Top != 0)
						_writer.WriteLine(objectName + ".All = " + FormatValue(spacings.Top));
				}
				else
				{
					if (spacings.Top != 0)
						_writer.WriteLine(objectName + ".Top = " + FormatValue(spacings.Top));
					if (spacings.Bottom != 0)
						_writer.WriteLine(objectName + ".Bottom = " + FormatValue(spacings.Bottom));
				}
			}
		}

		/// <summary>
		/// Paddings follow the spacing rules exactly, e.g. all sides 4 give .All = 4 when editing
		/// and New Paddings(4) when creating.
		/// </summary>
		private void SavePaddings(string objectName, Paddings paddings, bool create)
		{
			if (create)
			{
				if ((paddings.Left == paddings.Right) && (paddings.Top == paddings.Bottom))
				{
					if (paddings.Left == paddings.Top)
						_writer.WriteLine(objectName + " = New Obmevel.Report.Paddings(" + FormatValue(paddings.Left) + ")");
					else
						_writer.WriteLine(objectName + " = New Obmevel.Report.Paddings(" + FormatValue(paddings.Left) + ", " + FormatValue(paddings.Top) + ")");
				}
				else
				{
					_writer.WriteLine(objectName + " = New Obmevel.Report.Paddings(" + FormatValue(paddings.Left) + ", " + FormatValue(paddings.Right) + ", " + FormatValue(paddings.Top) + ", " + FormatValue(paddings.Bottom) + ")");
				}
			}
			else
			{
				if ((paddings.Left == paddings.Right) && (paddings.Top == paddings.Bottom))
				{
					if (paddings.Left == paddings.Top)
					{
						if (paddings.Left != 0)
							_writer.WriteLine(objectName + ".All = " + FormatValue(paddings.Left));
					}
					else
					{
						if (paddings.Left != 0)
							_writer.WriteLine(objectName + ".Horizontal = " + FormatValue(paddings.Left));
						if (paddings.Top != 0)
							_writer.WriteLine(objectName + ".Vertical = " + FormatValue(paddings.Top));
					}
				}
				else
				{
					if (paddings.Left != 0)
						_writer.WriteLine(objectName + ".Left = " + FormatValue(paddings.Left));
					if (paddings.Right != 0)
						_writer.WriteLine(objectName + ".Right = " + FormatValue(paddings.Right));
					if (paddings.Top != 0)
						_writer.WriteLine(objectName + ".Top = " + FormatValue(paddings.Top));
					if (paddings.Bottom != 0)
						_writer.WriteLine(objectName + ".Bottom = " + FormatValue(paddings.Bottom));
				}
			}
		}

		/// <summary>
		/// Indents follow the same four-sided rules, e.g. Left=Right=0 and Top=Bottom=3 write only
		/// .Vertical = 3 when editing.
		/// </summary>
		private void SaveIndents(string objectName, Indents indents, bool create)
		{
			if (create)
			{
				if ((indents.Left == indents.Right) && (indents.Top == indents.Bottom))
				{
					if (indents.Left == indents.Top)
						_writer.WriteLine(objectName + " = New Obmevel.Report.Indents(" + FormatValue(indents.Left) + ")");
					else
						_writer.WriteLine(objectName + " = New Obmevel.Report.Indents(" + FormatValue(indents.Left) + ", " + FormatValue(indents.Top) + ")");
				}
				else
				{
					_writer.WriteLine(objectName + " = New Obmevel.Report.Indents(" + FormatValue(indents.Left) + ", " + FormatValue(indents.Right) + ", " + FormatValue(indents.Top) + ", " + FormatValue(indents.Bottom) + ")");
				}
			}
			else
			{
				if ((indents.Left == indents.Right) && (indents.Top == indents.Bottom))
				{
					if (indents.Left == indents.Top)
					{
						if (indents.Left != 0)
							_writer.WriteLine(objectName + ".All = " + FormatValue(indents.Left));
					}
					else
					{
						if (indents.Left != 0)
							_writer.WriteLine(objectName + ".Horizontal = " + FormatValue(indents.Left));
						if (indents.Top != 0)
							_writer.WriteLine(objectName + ".Vertical = " + FormatValue(indents.Top));
					}
				}
				else
				{
					if (indents.Left != 0)
						_writer.WriteLine(objectName + ".Left = " + FormatValue(indents.Left));
					if (indents.Right != 0)
						_writer.WriteLine(objectName + ".Right = " + FormatValue(indents.Right));
					if (indents.Top != 0)
						_writer.WriteLine(objectName + ".Top = " + FormatValue(indents.Top));
					if (indents.Bottom != 0)
						_writer.WriteLine(objectName + ".Bottom = " + FormatValue(indents.Bottom));
				}
			}
		}

		/// <summary>
		/// Editing assigns a brush only when one is set; creating always assigns a new background,
		/// with or without a brush.
		/// </summary>
		private void SaveBackground(string objectName, Background background, bool create)
		{
			if (create)
			{
				if (background.Brush != null)
					_writer.WriteLine(objectName + " = New Obmevel.Report.Background(brush" + _gc.Brushes[background.Brush] + ")");
				else
					_writer.WriteLine(objectName + " = New Obmevel.Report.Background()");
			}
			else
			{
				if (background.Brush != null)
					_writer.WriteLine(objectName + ".Brush = brush" + _gc.Brushes[background.Brush]);
			}
		}

		/// <summary>
		/// Writes the width object matching its type; a relative width carries min and max only
		/// when a constraint exists, e.g. value 50 with constraint 10 to 80 gives New
		/// RelativeWidth(50, 10, 80).
		/// </summary>
		private void SaveWidth(string objectName, Width width)
		{
			switch (width.Type)
			{
				case WidthType.Fixed:
					// The width is cast to FixedWidth to reach its value.
					_writer.WriteLine(objectName + ".Width = New Obmevel.Report.FixedWidth(" + FormatValue(((FixedWidth) width).Value) + ")");
					break;
				case WidthType.Relative:
					RelativeWidth relativeWidth = (RelativeWidth) width;
					if (relativeWidth.Constraint != null)
						_writer.WriteLine(objectName + ".Width = New Obmevel.Report.RelativeWidth(" + FormatValue(relativeWidth.Value) + ", " + FormatValue(relativeWidth.Constraint.Min) + ", " + FormatValue(relativeWidth.Constraint.Max) + ")");
					else
						_writer.WriteLine(objectName + ".Width = New Obmevel.Report.RelativeWidth(" + FormatValue(relativeWidth.Value) + ")");
					break;
				case WidthType.Max:
					_writer.WriteLine(objectName + ".Width = New Obmevel.Report.MaxWidth()");
					break;
				case WidthType.Auto:
					_writer.WriteLine(objectName + ".Width = New Obmevel.Report.AutoWidth()");
					break;
			}
		}

		/// <summary>
		/// Height counterpart of SaveWidth, with the same four types and the same constraint rule.
		/// </summary>
		private void SaveHeight(string objectName, Height height)
		{
			switch (height.Type)
			{
				case HeightType.Fixed:
					_writer.WriteLine(objectName + ".Height = New Obmevel.Report.FixedHeight(" + FormatValue(((FixedHeight) height).Value) + ")");
					break;
				case HeightType.Relative:
					RelativeHeight relativeHeight = (RelativeHeight) height;
					if (relativeHeight.Constraint != null)
						_writer.WriteLine(objectName + ".Height = New Obmevel.Report.RelativeHeight(" + FormatValue(relativeHeight.Value) + ", " + FormatValue(relativeHeight.Constraint.Min) + ", " + FormatValue(relativeHeight.Constraint.Max) + ")");
					else
						_writer.WriteLine(objectName + ".Height = New Obmevel.Report.RelativeHeight(" + FormatValue(relativeHeight.Value) + ")");
					break;
				case HeightType.Max:
					_writer.WriteLine(objectName + ".Height = New Obmevel.Report.MaxHeight()");
					break;
				case HeightType.Auto:
					_writer.WriteLine(objectName + ".Height = New Obmevel.Report.AutoHeight()");
					break;
			}
		}

		/// <summary>
		/// Turns an already escaped string into a VB literal by adding the outer quotes; null
		/// becomes Nothing.
		/// </summary>
		private string FormatValue(string value)
		{
			if (value == null)
				return "Nothing";
			// The value is not escaped here; callers pass it through EscapeString first.
			return "\"" + value + "\"";
		}

		private string FormatValue(int value)
		{
			// Integers use plain ToString with no suffix.
			return value.ToString();
		}

		/// <summary>
		/// Integral floats are written without a suffix, e.g. 2.0 gives 2, while others get F so VB
		/// reads a Single literal, e.g. 2.5 gives 2.5F; digits use Converter.NumberFormatInfo
		/// rather than the current culture.
		/// </summary>
		private string FormatValue(float value)
		{
			if ((int) value == value)
				return value.ToString(Converter.NumberFormatInfo);
			return value.ToString(Converter.NumberFormatInfo) + "F";
		}

		private string FormatValue(bool value)
		{
			if (value)
				return "True";
			return "False";
		}

		private string FormatValue(Obmevel.Graphics.Point value)
		{
			// Points are written as a full Point constructor call.
			return "New Obmevel.Graphics.Point(" + FormatValue(value.X) + ", " + FormatValue(value.Y) + ")";
		}

		/// <summary>
		/// Writes a DateTime constructor call from its six calendar and clock parts; anything below
		/// a second is not written.
		/// </summary>
		private string FormatValue(DateTime value)
		{
			return "New DateTime(" + FormatValue(value.Year) + ", " + FormatValue(value.Month) + ", " + FormatValue(value.Day) + ", " + FormatValue(value.Hour) + ", " + FormatValue(value.Minute) + ", " + FormatValue(value.Second) + ")";
		}

		/// <summary>
		/// Fully opaque colors leave out alpha, e.g. A=255, R=0, G=128, B=0 gives 0, 128, 0, while
		/// any other alpha writes all four components.
		/// </summary>
		private string FormatColor(Obmevel.Graphics.Color color)
		{
			if (color.A == 255)
				return color.R + ", " + color.G + ", " + color.B;
			return color.A + ", " + color.R + ", " + color.G + ", " + color.B;
		}

		/// <summary>
		/// Unlike FormatValue(Point), this returns only the two coordinates for use inside another
		/// constructor.
		/// </summary>
		private string FormatPoint(Obmevel.Graphics.Point point)
		{
			return FormatValue(point.X) + ", " + FormatValue(point.Y);
		}

		/// <summary>
		/// Builds a VB array literal of Point constructors; count drops on each point so the
		/// separator follows all but the last, e.g. three points give two commas, and an empty
		/// array gives empty braces.
		/// </summary>
		private string FormatPoints(Obmevel.Graphics.Point[] points)
		{
			string result = "New Obmevel.Graphics.Point() { ";
			int count = points.Length;
			foreach (Obmevel.Graphics.Point point in points)
			{
				result += "New Obmevel.Graphics.Point(" + FormatPoint(point) + ")";
				if (count-- > 1)
					result += ", ";
			}
			result += " }";
			return result;
		}

		private string FormatRectangle(Obmevel.Graphics.Rectangle rectangle)
		{
			return FormatValue(rectangle.X) + ", " + FormatValue(rectangle.Y) + ", " + FormatValue(rectangle.Width) + ", " + FormatValue(rectangle.Height);
		}

		/// <summary>
		/// Matrix elements are written in the order M11, M12, M21, M22, OffsetX, OffsetY.
		/// </summary>
		private string FormatMatrix(Obmevel.Graphics.Matrix matrix)
		{
			return FormatValue(matrix.M11) + ", " + FormatValue(matrix.M12) + ", " + FormatValue(matrix.M21) + ", " + FormatValue(matrix.M22) + ", " + FormatValue(matrix.OffsetX) + ", " + FormatValue(matrix.OffsetY);
		}

		/// <summary>
		/// Regular fonts write only name and size; otherwise each set style flag is appended,
		/// joined with Or, e.g. bold and underline give Obmevel.Graphics.FontStyle.Bold Or
		/// Obmevel.Graphics.FontStyle.Underline as the third argument.
		/// </summary>
		private string FormatFont(Obmevel.Graphics.Font font)
		{
			string result = FormatValue(font.Name) + ", " + FormatValue(font.Size);
			// Regular is tested against Style directly; the individual flag properties are checked
			// only for other styles.
			if (font.Style == FontStyle.Regular)
				return result;
			result += ", ";
			// The separator starts empty so the first flag has no leading Or.
			string separator = "";
			if (font.Bold)
			{
				result += separator + "Obmevel.Graphics.FontStyle.Bold";
				separator = " Or ";
			}
			if (font.Italic)
			{
				result += separator + "Obmevel.Graphics.FontStyle.Italic";
				separator = " Or ";
			}
			if (font.Strikeout)
			{
				result += separator + "Obmevel.Graphics.FontStyle.Strikeout";
				separator = " Or ";
			}
			if (font.DoubleStrikeout)
			{
				result += separator + "Obmevel.Graphics.FontStyle.DoubleStrikeout";
				separator = " Or ";
			}
			if (font.Underline)
			{
				result += separator + "Obmevel.Graphics.FontStyle.Underline";
				separator = " Or ";
			}
			if (font.DoubleUnderline)
				result += separator + "Obmevel.Graphics.FontStyle.DoubleUnderline";
			return result;
		}
		
		/// <summary>
		/// Rewrites a string for use between VB quotes: tab, carriage return and line feed close
		/// the literal and concatenate vbTab, vbCr or vbLf, and a quote is doubled. For example a,
		/// tab, b becomes a" + vbTab + "b, which FormatValue wraps into a valid expression. Null
		/// stays null.
		/// </summary>
		private String EscapeString(string text)
		{
			if (text == null)
				return null;
			CharBuffer buffer = new CharBuffer(50);
			foreach (char ch in text)
			{
				switch (ch)
				{
					case '\t':
						buffer.Add("\" + vbTab + \"");
						break;
					case '\r':
						buffer.Add("\" + vbCr + \"");
						break;
					case '\n':
						buffer.Add("\" + vbLf + \"");
						break;
					// Doubling a quote is how VB writes one inside a string literal.
					case '\"':
						buffer.Add("\"\"");
						break;
					default:
						buffer.Add(ch);
						break;
				}
			}
			return buffer.ToString();
		}
	}
}
