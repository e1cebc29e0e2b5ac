/*
 * Turns an in-memory Report into C# source text that rebuilds the same report through its public
 * API, writing one statement per line to a TextWriter. Write runs a fixed order: document info,
 * PDF, XPS and printing preferences, attachments, shared resources, bookmarks, then sections.
 * Resources are gathered first by a GeneralCollector pass and declared as numbered variables such
 * as image1, pen2 or style3, so later statements can name them through the collector's id maps.
 * Sections are written by letting the report walk this class as a Visitor: each Process call
 * declares one element and, for containers, pushes a Symbol naming it, and the matching Exit pops
 * it so children know their parent's variable name. Values equal to an element's default are
 * mostly left out to keep the output short.
 */
using System.IO;
using System.Collections;
using System.Collections.Generic;
using Obmevel.Utils;
using Obmevel.Graphics;
using Obmevel.Report.Section;
using Obmevel.Report.Segment;
using Obmevel.Report.QuickText;
using Obmevel.Report.QuickList;
using Obmevel.Report.QuickTable;
using Obmevel.Report.Text;
using Obmevel.Report.Text.Atoms;
using Obmevel.Report.Preferences.PDF;
using Obmevel.Report.Band;
using Obmevel.Report.Table;
using Obmevel.Report.Grid;
using Obmevel.Report.Bookmarks;
using Obmevel.Report.Flow;
using Obmevel.Report.List;
using Obmevel.Report.Tree;
using Obmevel.Report.Shapes;
using Obmevel.Report.TOC;
using Obmevel.Report.Index;
using DateTime = System.DateTime;

namespace Obmevel.Report.IO.CS {
    /// <summary>
    /// Visitor that writes construction code. One instance holds the state of a run in its fields:
    /// Write sets the output, SaveResources fills the collector, and SaveSections creates the
    /// counters and name stack that the Process and Exit overrides read while the report traversal
    /// calls them.
    /// </summary>
    internal class Writer: Visitor {
        /// <summary>
        /// Source report, set once in the constructor and read by every Save method and by the
        /// canvas replay, which resolves resource indexes through its Fonts, Brushes, Pens and
        /// Images lists.
        /// </summary>
        private Report _report;
        /// <summary>
        /// Section currently being written, set in Process(Section). Process(Page) compares a
        /// page's size, borders, spacings, paddings and background against it, so only page-level
        /// overrides are written.
        /// </summary>
        private Section.Section _section;
        /// <summary>
        /// Output target, assigned by Write before any Save method runs; every generated line goes
        /// here.
        /// </summary>
        private TextWriter _writer;
        /// <summary>
        /// Resource collector filled by SaveResources. Its dictionaries map each image, metafile,
        /// pen, brush, font, style and container to the number used in its variable name, so
        /// lookups such as _gc.Pens[pen] rely on the collector having found every resource the
        /// sections refer to.
        /// </summary>
        private Collectors.GeneralCollector _gc;
        /// <summary>
        /// Per-kind counters for element names. Each element kind uses its own slot and
        /// pre-increments it, so the first segment is segment1 and the next segment anywhere in the
        /// report is segment2. Created in SaveSections and never reset, which keeps names unique
        /// across all sections.
        /// </summary>
        private int[] _indexes;
        /// <summary>
        /// Stack of names of the elements currently open during the traversal. The top is the
        /// parent of the element being written; each Process that pushes is balanced by its Exit
        /// popping, and elements that push nothing also pop nothing.
        /// </summary>
        private Stack<Symbol> _symbols;

        public Writer(Report report) {
            _report = report;
        }

        /// <summary>
        /// Entry point. The writer is stored first because every Save method writes through the
        /// field. Flush pushes buffered text out, but the writer is not closed here, so the caller
        /// keeps ownership of it.
        /// </summary>
        public void Write(TextWriter writer) {
            _writer = writer;
            SaveReport();
            _writer.Flush();
        }

        /// <summary>
        /// The generated code starts by declaring the report variable, so every later statement can
        /// refer to report. The order of the calls below matters: resources must be declared before
        /// sections use their variables.
        /// </summary>
        private void SaveReport() {
            _writer.WriteLine("Obmevel.Report.Report report = new Obmevel.Report.Report();");
            SaveInfo();
            SavePreferences();
            SaveAttachments();
            // SaveResources also creates _gc, which SaveSections and every visitor method depend
            // on, so it has to run before SaveSections.
            SaveResources();
            SaveBookmarks();
            SaveSections();
        }

        /// <summary>
        /// Writes the document information. Each string property is written only when non-empty, so
        /// a null or empty title produces no line and the rebuilt report keeps its own default.
        /// Values go through EscapeString and then FormatValue, so quotes, backslashes and line
        /// breaks become valid C# string literals.
        /// </summary>
        private void SaveInfo() {
            IInfo info = _report.Info;
            _writer.WriteLine();
            if(!string.IsNullOrEmpty(info.Title)) {
                _writer.WriteLine("report.Info.Title = " + FormatValue(EscapeString(info.Title)) + ";");
            }

            if(!string.IsNullOrEmpty(info.Subject)) {
                _writer.WriteLine("report.Info.Subject = " + FormatValue(EscapeString(info.Subject)) + ";");
            }

            if(!string.IsNullOrEmpty(info.Author)) {
                _writer.WriteLine("report.Info.Author = " + FormatValue(EscapeString(info.Author)) + ";");
            }

            if(!string.IsNullOrEmpty(info.Manager)) {
                _writer.WriteLine("report.Info.Manager = " + FormatValue(EscapeString(info.Manager)) + ";");
            }

            if(!string.IsNullOrEmpty(info.Company)) {
                _writer.WriteLine("report.Info.Company = " + FormatValue(EscapeString(info.Company)) + ";");
            }

            if(!string.IsNullOrEmpty(info.Creator)) {
                _writer.WriteLine("report.Info.Creator = " + FormatValue(EscapeString(info.Creator)) + ";");
            }

            if(!string.IsNullOrEmpty(info.Copyright)) {
                _writer.WriteLine("report.Info.Copyright = " + FormatValue(EscapeString(info.Copyright)) + ";");
            }

            if(!string.IsNullOrEmpty(info.Category)) {
                _writer.WriteLine("report.Info.Category = " + FormatValue(EscapeString(info.Category)) + ";");
            }

            if(!string.IsNullOrEmpty(info.Keywords)) {
                _writer.WriteLine("report.Info.Keywords = " + FormatValue(EscapeString(info.Keywords)) + ";");
            }

            if(!string.IsNullOrEmpty(info.Comments)) {
                _writer.WriteLine("report.Info.Comments = " + FormatValue(EscapeString(info.Comments)) + ";");
            }

            // Created is always written; Modified only when it differs. A report whose two
            // timestamps are equal to the second therefore yields just the Created line.
            _writer.WriteLine("report.Info.Created = " + FormatValue(info.Created) + ";");
            if(!info.Modified.Equals(info.Created)) {
                _writer.WriteLine("report.Info.Modified = " + FormatValue(info.Modified) + ";");
            }

            // Custom properties live on the concrete Info class, so the interface is cast. Each
            // key and value pair becomes one AddProperty call, in enumeration order, with both
            // strings escaped.
            foreach(KeyValuePair<string, string> property in ((Info)info).Properties) {
                SaveInfoProperty(property);
            }
        }

        private void SaveInfoProperty(KeyValuePair<string, string> property) {
            _writer.WriteLine("report.Info.AddProperty(" + FormatValue(EscapeString(property.Key)) + ", " + FormatValue(EscapeString(property.Value)) + ");");
        }

        /// <summary>
        /// Writes the three preference groups. Each call picks its overload by the static type of
        /// the property, so the PDF, XPS and printing writers stay separate methods with the same
        /// name.
        /// </summary>
        private void SavePreferences() {
            _writer.WriteLine();
            SavePreferences(_report.Preferences.PDF);
            SavePreferences(_report.Preferences.XPS);
            SavePreferences(_report.Preferences.Printing);
        }

        /// <summary>
        /// PDF preferences in a fixed order: info flags, viewer flags, then encryption, which may
        /// write no lines at all.
        /// </summary>
        private void SavePreferences(Obmevel.Report.Preferences.PDF.IPreferences preferences) {
            SaveInfo(preferences.Info);
            SaveViewer(preferences.Viewer);
            SaveEncryptor(preferences.Encryptor);
        }

        private void SaveInfo(Obmevel.Report.Preferences.PDF.IInfo info) {
            // Enum values are written by member name via ToString, so the generated code compiles
            // only if the same member exists in the referenced enum.
            _writer.WriteLine("report.Preferences.PDF.Info.AuthorType = Obmevel.Report.Preferences.PDF.AuthorType." + info.AuthorType.ToString() + ";");
            _writer.WriteLine("report.Preferences.PDF.Info.ShowCreator = " + FormatValue(info.ShowCreator) + ";");
        }

        /// <summary>
        /// All five viewer flags are written every time, default values included, so the output
        /// does not depend on the viewer's defaults.
        /// </summary>
        private void SaveViewer(Obmevel.Report.Preferences.PDF.IViewer viewer) {
            _writer.WriteLine("report.Preferences.PDF.Viewer.HideToolbar = " + FormatValue(viewer.HideToolbar) + ";");
            _writer.WriteLine("report.Preferences.PDF.Viewer.HideMenubar = " + FormatValue(viewer.HideMenubar) + ";");
            _writer.WriteLine("report.Preferences.PDF.Viewer.HideWindowUI = " + FormatValue(viewer.HideWindowUI) + ";");
            _writer.WriteLine("report.Preferences.PDF.Viewer.FitWindow = " + FormatValue(viewer.FitWindow) + ";");
            _writer.WriteLine("report.Preferences.PDF.Viewer.CenterWindow = " + FormatValue(viewer.CenterWindow) + ";");
        }

        private void SaveEncryptor(Obmevel.Report.Preferences.PDF.IEncryptor encryptor) {
            // Encryption is written only when something needs it: an owner or user password is
            // set, or the concrete Permissions object reports restrictions. With none of these, no
            // Cipher, password or permission line appears, and the rebuilt report stays
            // unencrypted.
            if(encryptor.Password.Owner != null || encryptor.Password.User != null || ((Permissions)encryptor.Permissions).Restricted()) {
                _writer.WriteLine("report.Preferences.PDF.Encryptor.Cipher = Obmevel.Report.Preferences.PDF.Cipher." + encryptor.Cipher.ToString() + ";");
                SavePassword(encryptor.Password);
                SavePermissions(encryptor.Permissions);
            }
        }

        /// <summary>
        /// Each password is written only when non-null. Both strings are escaped like any other
        /// text, so special characters survive in the generated literal.
        /// </summary>
        private void SavePassword(Obmevel.Report.Preferences.PDF.IPassword password) {
            if(password.Owner != null) {
                _writer.WriteLine("report.Preferences.PDF.Encryptor.Password.Owner = " + FormatValue(EscapeString(password.Owner)) + ";");
            }

            if(password.User != null) {
                _writer.WriteLine("report.Preferences.PDF.Encryptor.Password.User = " + FormatValue(EscapeString(password.User)) + ";");
            }
        }

        /// <summary>
        /// All four permission flags are written whatever their values, once SaveEncryptor has
        /// decided encryption is in use.
        /// </summary>
        private void SavePermissions(Obmevel.Report.Preferences.PDF.IPermissions permissions) {
            _writer.WriteLine("report.Preferences.PDF.Encryptor.Permissions.Add = " + FormatValue(permissions.Add) + ";");
            _writer.WriteLine("report.Preferences.PDF.Encryptor.Permissions.Copy = " + FormatValue(permissions.Copy) + ";");
            _writer.WriteLine("report.Preferences.PDF.Encryptor.Permissions.Modify = " + FormatValue(permissions.Modify) + ";");
            _writer.WriteLine("report.Preferences.PDF.Encryptor.Permissions.Print = " + FormatValue(permissions.Print) + ";");
        }

        /// <summary>
        /// XPS preferences carry only the creator type, written through the XPS info overload.
        /// </summary>
        private void SavePreferences(Obmevel.Report.Preferences.XPS.IPreferences preferences) {
            SaveInfo(preferences.Info);
        }

        private void SaveInfo(Obmevel.Report.Preferences.XPS.IInfo info) {
            _writer.WriteLine("report.Preferences.XPS.Info.CreatorType = Obmevel.Report.Preferences.XPS.CreatorType." + info.CreatorType.ToString() + ";");
        }

        /// <summary>
        /// Printing preferences: paper size and orientation as enum member names, plus the
        /// fit-to-margins flag, all written every time.
        /// </summary>
        private void SavePreferences(Obmevel.Report.Preferences.Printing.IPreferences preferences) {
            _writer.WriteLine("report.Preferences.Printing.PaperSize = Obmevel.Report.Preferences.Printing.PaperSize." + preferences.PaperSize.ToString() + ";");
            _writer.WriteLine("report.Preferences.Printing.PaperOrientation = Obmevel.Report.Preferences.Printing.PaperOrientation." + preferences.PaperOrientation.ToString() + ";");
            _writer.WriteLine("report.Preferences.Printing.FitToMargins = " + FormatValue(preferences.FitToMargins) + ";");
        }

        /// <summary>
        /// A blank separator line is written only when there is at least one attachment, so the
        /// output has no empty groups; each resource kind below follows the same pattern.
        /// </summary>
        private void SaveAttachments() {
            if(_report.Attachments.Count > 0) {
                _writer.WriteLine();
            }

            foreach(Obmevel.Report.Attachments.Attachment attachment in _report.Attachments) {
                SaveAttachment(attachment);
            }
        }

        /// <summary>
        /// When an AttachmentSaver is present and returns a non-null path, that path goes into the
        /// AttachFile call and the method returns. With no saver, or a null path, a fixed relative
        /// path is written instead. All four string arguments pass through EscapeString and
        /// FormatValue, so a null name or description becomes the bare literal null.
        /// </summary>
        private void SaveAttachment(Obmevel.Report.Attachments.Attachment attachment) {
            if(_report.AttachmentSaver != null) {
                string path = _report.AttachmentSaver.Save(attachment.Content, attachment.Name, attachment.MimeType, attachment.Description);
                if(path != null) {
                    _writer.WriteLine("report.AttachFile(" + FormatValue(EscapeString(path)) + ", " + FormatValue(EscapeString(attachment.Name)) + ", " + FormatValue(EscapeString(attachment.MimeType)) + ", " + FormatValue(EscapeString(attachment.Description)) + ");");
                    return;
                }
            }

            _writer.WriteLine("report.AttachFile(" + FormatValue($"../Attachments/attachment") + ", " + FormatValue(EscapeString(attachment.Name)) + ", " + FormatValue(EscapeString(attachment.MimeType)) + ", " + FormatValue(EscapeString(attachment.Description)) + ");");
        }

        /// <summary>
        /// Runs a GeneralCollector over the report to gather every shared resource with its number,
        /// then declares each kind in a fixed order. Images come before brushes because texture
        /// brushes name imageN, and fonts and brushes come before styles because each style names
        /// fontN and brushN; reordering these groups would make the generated code refer to
        /// variables that are declared later.
        /// </summary>
        private void SaveResources() {
            // The collector is kept in a field because the visitor methods later translate
            // resources to variable numbers through it.
            _gc = new Collectors.GeneralCollector();
            _report.Process(_gc);
            if(_gc.Images.Count > 0) {
                _writer.WriteLine();
            }

            // Each pair is a resource and its collected number; the number becomes the variable
            // suffix, so an image with number 3 is declared as image3 and later referenced by that
            // name.
            foreach(KeyValuePair<Obmevel.Graphics.Image, int> image in _gc.Images) {
                SaveImage(image.Key, image.Value);
            }

            if(_gc.Metafiles.Count > 0) {
                _writer.WriteLine();
            }

            foreach(KeyValuePair<Obmevel.Graphics.Metafile, int> metafile in _gc.Metafiles) {
                SaveMetafile(metafile.Key, metafile.Value);
            }

            if(_gc.Pens.Count > 0) {
                _writer.WriteLine();
            }

            foreach(KeyValuePair<Obmevel.Graphics.Pen, int> pen in _gc.Pens) {
                SavePen(pen.Key, pen.Value);
            }

            if(_gc.Brushes.Count > 0) {
                _writer.WriteLine();
            }

            foreach(KeyValuePair<Obmevel.Graphics.Brush, int> brush in _gc.Brushes) {
                SaveBrush(brush.Key, brush.Value);
            }

            if(_gc.Fonts.Count > 0) {
                _writer.WriteLine();
            }

            foreach(KeyValuePair<Obmevel.Graphics.Font, int> font in _gc.Fonts) {
                SaveFont(font.Key, font.Value);
            }

            if(_gc.Styles.Count > 0) {
                _writer.WriteLine();
            }

            foreach(KeyValuePair<Style, int> style in _gc.Styles) {
                SaveStyle(style.Key, style.Value);
            }
        }

        /// <summary>
        /// Images use the same rule as attachments. A non-null path from ImageSaver wins. Otherwise
        /// a relative path named by the id is written.
        /// </summary>
        private void SaveImage(Obmevel.Graphics.Image image, int id) {
            // The saver may store the image elsewhere; only a non-null returned path is used as
            // the constructor argument, and a null result falls through to the id-based path.
            if(_report.ImageSaver != null) {
                string path = _report.ImageSaver.Save(image);
                if(path != null) {
                    _writer.WriteLine("Obmevel.Graphics.Image image" + id + " = new Obmevel.Graphics.Image(" + FormatValue(EscapeString(path)) + ");");
                    return;
                }
            }

            // Example: an image numbered 4 with no saver path is written as new
            // Obmevel.Graphics.Image("../Images/image4").
            _writer.WriteLine("Obmevel.Graphics.Image image" + id + " = new Obmevel.Graphics.Image(" + FormatValue($"../Images/image{id}") + ");");
        }

        /// <summary>
        /// Metafiles follow the image rule: a non-null path from MetafileSaver is written escaped,
        /// otherwise a relative path ending in metafile plus the id, such as ../Metafiles/metafile2
        /// for number 2.
        /// </summary>
        private void SaveMetafile(Obmevel.Graphics.Metafile metafile, int id) {
            if(_report.MetafileSaver != null) {
                string path = _report.MetafileSaver.Save(metafile);
                if(path != null) {
                    _writer.WriteLine("Obmevel.Graphics.Metafile metafile" + id + " = new Obmevel.Graphics.Metafile(" + FormatValue(EscapeString(path)) + ");");
                    return;
                }
            }

            _writer.WriteLine("Obmevel.Graphics.Metafile metafile" + id + " = new Obmevel.Graphics.Metafile(" + FormatValue($"../Metafiles/metafile{id}") + ");");
        }

        /// <summary>
        /// Picks the shortest constructor that reproduces the pen. Solid style, Flat cap, Miter
        /// join and miter limit 10 form the set that the short forms rely on; with them a width-1
        /// pen with a named colour becomes a reference to Pens.&lt;Name&gt;, and other widths add
        /// only the width argument. Any other style, cap, join or limit writes the full
        /// six-argument constructor.
        /// </summary>
        private void SavePen(Obmevel.Graphics.Pen pen, int id) {
            // Name is null for colours without a predefined name; such colours are written as new
            // Color(...) from raw channels through FormatColor.
            string colorName = pen.Color.Name;
            if(pen.Style == DashStyle.Solid &&
                pen.Cap == LineCap.Flat &&
                pen.Join == LineJoin.Miter &&
                pen.MiterLimit == 10) {

                if(pen.Width == 1) {
                    if(colorName != null) {
                        _writer.WriteLine("Obmevel.Graphics.Pen pen" + id + " = Obmevel.Graphics.Pens." + colorName + ";");
                    } else {
                        _writer.WriteLine("Obmevel.Graphics.Pen pen" + id + " = new Obmevel.Graphics.Pen(new Obmevel.Graphics.Color(" + FormatColor(pen.Color) + "));");
                    }
                } else {
                    // Example: a solid pen of width 2 with named colour X becomes new
                    // Pen(Colors.X, 2), since FormatValue writes whole floats without the F
                    // suffix; width 1.5 would give 1.5F.
                    if(colorName != null) {
                        _writer.WriteLine("Obmevel.Graphics.Pen pen" + id + " = new Obmevel.Graphics.Pen(Obmevel.Graphics.Colors." + colorName + ", " + FormatValue(pen.Width) + ");");
                    } else {
                        _writer.WriteLine("Obmevel.Graphics.Pen pen" + id + " = new Obmevel.Graphics.Pen(new Obmevel.Graphics.Color(" + FormatColor(pen.Color) + "), " + FormatValue(pen.Width) + ");");
                    }
                }
            } else {
                if(colorName != null) {
                    _writer.WriteLine("Obmevel.Graphics.Pen pen" + id + " = new Obmevel.Graphics.Pen(Obmevel.Graphics.Colors." + colorName + ", " + FormatValue(pen.Width) + ", Obmevel.Graphics.DashStyle." + pen.Style.ToString() + ", Obmevel.Graphics.LineCap." + pen.Cap.ToString() + ", Obmevel.Graphics.LineJoin." + pen.Join.ToString() + ", " + FormatValue(pen.MiterLimit) + ");");
                } else {
                    _writer.WriteLine("Obmevel.Graphics.Pen pen" + id + " = new Obmevel.Graphics.Pen(new Obmevel.Graphics.Color(" + FormatColor(pen.Color) + "), " + FormatValue(pen.Width) + ", Obmevel.Graphics.DashStyle." + pen.Style.ToString() + ", Obmevel.Graphics.LineCap." + pen.Cap.ToString() + ", Obmevel.Graphics.LineJoin." + pen.Join.ToString() + ", " + FormatValue(pen.MiterLimit) + ");");
                }
            }
        }

        /// <summary>
        /// Dispatches on brush.Type and casts to the matching concrete class, so the Type value
        /// must agree with the runtime type or the cast throws.
        /// </summary>
        private void SaveBrush(Obmevel.Graphics.Brush brush, int id) {
            switch(brush.Type) {
                // Named solid colours reuse the shared Brushes.<Name> entry; others build a
                // SolidColorBrush from raw channels.
                case BrushType.SolidColor: {
                        SolidColorBrush collectedBrush = (SolidColorBrush)brush;
                        string colorName = collectedBrush.Color.Name;
                        if(colorName != null) {
                            _writer.WriteLine("Obmevel.Graphics.Brush brush" + id + " = Obmevel.Graphics.Brushes." + colorName + ";");
                        } else {
                            _writer.WriteLine("Obmevel.Graphics.SolidColorBrush brush" + id + " = new Obmevel.Graphics.SolidColorBrush(new Obmevel.Graphics.Color(" + FormatColor(collectedBrush.Color) + "));");
                        }
                    }
                    break;
                case BrushType.Hatch: {
                        HatchBrush collectedBrush = (HatchBrush)brush;
                        string foreColorName = collectedBrush.ForeColor.Name;
                        string backColorName = collectedBrush.BackColor.Name;
                        // Four branches cover each mix of named and unnamed foreground and
                        // background colours, so every colour that has a name is written by name
                        // and the rest by channels.
                        if(foreColorName != null && backColorName != null) {
                            _writer.WriteLine("Obmevel.Graphics.HatchBrush brush" + id + " = new Obmevel.Graphics.HatchBrush(Obmevel.Graphics.HatchStyle." + collectedBrush.Style.ToString() + ", Obmevel.Graphics.Colors." + foreColorName + ", Obmevel.Graphics.Colors." + backColorName + ");");
                        } else if(foreColorName != null) {
                            _writer.WriteLine("Obmevel.Graphics.HatchBrush brush" + id + " = new Obmevel.Graphics.HatchBrush(Obmevel.Graphics.HatchStyle." + collectedBrush.Style.ToString() + ", Obmevel.Graphics.Colors." + foreColorName + ", new Obmevel.Graphics.Color(" + FormatColor(collectedBrush.BackColor) + "));");
                        } else if(backColorName != null) {
                            _writer.WriteLine("Obmevel.Graphics.HatchBrush brush" + id + " = new Obmevel.Graphics.HatchBrush(Obmevel.Graphics.HatchStyle." + collectedBrush.Style.ToString() + ", new Obmevel.Graphics.Color(" + FormatColor(collectedBrush.ForeColor) + "), Obmevel.Graphics.Colors." + backColorName + ");");
                        } else {
                            _writer.WriteLine("Obmevel.Graphics.HatchBrush brush" + id + " = new Obmevel.Graphics.HatchBrush(Obmevel.Graphics.HatchStyle." + collectedBrush.Style.ToString() + ", new Obmevel.Graphics.Color(" + FormatColor(collectedBrush.ForeColor) + "), new Obmevel.Graphics.Color(" + FormatColor(collectedBrush.BackColor) + "));");
                        }
                    }
                    break;
                case BrushType.LinearGradient: {
                        LinearGradientBrush collectedBrush = (LinearGradientBrush)brush;
                        // A blend of exactly two stops is written through the two-colour
                        // constructor, using stop 0 as the first colour and stop 1 as the second.
                        // Any other stop count starts from an empty ColorBlend and replays each
                        // stop with Blend.Add through SaveBlend.
                        if(collectedBrush.Blend.Count == 2) {
                            Obmevel.Graphics.Color color1 = collectedBrush.Blend[0].Color;
                            Obmevel.Graphics.Color color2 = collectedBrush.Blend[1].Color;
                            string colorName1 = color1.Name;
                            string colorName2 = color2.Name;

                            // An angle of exactly 0 omits the angle argument; any other angle is
                            // appended after the two colours.
                            if(collectedBrush.Angle == 0) {
                                if(colorName1 != null && colorName2 != null) {
                                    _writer.WriteLine("Obmevel.Graphics.LinearGradientBrush brush" + id + " = new Obmevel.Graphics.LinearGradientBrush(Obmevel.Graphics.Colors." + colorName1 + ", Obmevel.Graphics.Colors." + colorName2 + ");");
                                } else if(colorName1 != null) {
                                    _writer.WriteLine("Obmevel.Graphics.LinearGradientBrush brush" + id + " = new Obmevel.Graphics.LinearGradientBrush(Obmevel.Graphics.Colors." + colorName1 + ", new Obmevel.Graphics.Color(" + FormatColor(color2) + "));");
                                } else if(colorName2 != null) {
                                    _writer.WriteLine("Obmevel.Graphics.LinearGradientBrush brush" + id + " = new Obmevel.Graphics.LinearGradientBrush(new Obmevel.Graphics.Color(" + FormatColor(color1) + "), Obmevel.Graphics.Colors." + colorName2 + ");");
                                } else {
                                    _writer.WriteLine("Obmevel.Graphics.LinearGradientBrush brush" + id + " = new Obmevel.Graphics.LinearGradientBrush(new Obmevel.Graphics.Color(" + FormatColor(color1) + "), new Obmevel.Graphics.Color(" + FormatColor(color2) + "));");
                                }
                            } else {
                                if(colorName1 != null && colorName2 != null) {
                                    _writer.WriteLine("Obmevel.Graphics.LinearGradientBrush brush" + id + " = new Obmevel.Graphics.LinearGradientBrush(Obmevel.Graphics.Colors." + colorName1 + ", Obmevel.Graphics.Colors." + colorName2 + ", " + FormatValue(collectedBrush.Angle) + ");");
                                } else if(colorName1 != null) {
                                    _writer.WriteLine("Obmevel.Graphics.LinearGradientBrush brush" + id + " = new Obmevel.Graphics.LinearGradientBrush(Obmevel.Graphics.Colors." + colorName1 + ", new Obmevel.Graphics.Color(" + FormatColor(color2) + "), " + FormatValue(collectedBrush.Angle) + ");");
                                } else if(colorName2 != null) {
                                    _writer.WriteLine("Obmevel.Graphics.LinearGradientBrush brush" + id + " = new Obmevel.Graphics.LinearGradientBrush(new Obmevel.Graphics.Color(" + FormatColor(color1) + "), Obmevel.Graphics.Colors." + colorName2 + ", " + FormatValue(collectedBrush.Angle) + ");");
                                } else {
                                    _writer.WriteLine("Obmevel.Graphics.LinearGradientBrush brush" + id + " = new Obmevel.Graphics.LinearGradientBrush(new Obmevel.Graphics.Color(" + FormatColor(color1) + "), new Obmevel.Graphics.Color(" + FormatColor(color2) + "), " + FormatValue(collectedBrush.Angle) + ");");
                                }
                            }
                        } else {
                            // Example: three stops at angle 45 produce new LinearGradientBrush(new
                            // ColorBlend(), 45) followed by three brushN.Blend.Add(color, offset)
                            // lines, one per stop.
                            _writer.WriteLine("Obmevel.Graphics.LinearGradientBrush brush" + id + " = new Obmevel.Graphics.LinearGradientBrush(new Obmevel.Graphics.ColorBlend(), " + FormatValue(collectedBrush.Angle) + ");");
                            SaveBlend(collectedBrush.Blend, id);
                        }
                    }
                    break;
                case BrushType.LinearGradientDirect: {
                        LinearGradientDirectBrush collectedBrush = (LinearGradientDirectBrush)brush;
                        // Direct linear gradients always use the explicit form: an empty blend,
                        // the rectangle and the transform matrix, followed by one Blend.Add per
                        // stop.
                        _writer.WriteLine("Obmevel.Graphics.LinearGradientDirectBrush brush" + id + " = new Obmevel.Graphics.LinearGradientDirectBrush(new Obmevel.Graphics.ColorBlend(), new Obmevel.Graphics.Rectangle(" + FormatRectangle(collectedBrush.Rectangle) + "), new Obmevel.Graphics.Matrix(" + FormatMatrix(collectedBrush.Transform) + "));");
                        SaveBlend(collectedBrush.Blend, id);
                    }
                    break;
                case BrushType.RadialGradient: {
                        RadialGradientBrush collectedBrush = (RadialGradientBrush)brush;
                        // Radial gradients use the same two-stop shortcut and angle rule as linear
                        // ones; the extra geometry is written afterwards.
                        if(collectedBrush.Blend.Count == 2) {
                            Obmevel.Graphics.Color color1 = collectedBrush.Blend[0].Color;
                            Obmevel.Graphics.Color color2 = collectedBrush.Blend[1].Color;
                            string colorName1 = color1.Name;
                            string colorName2 = color2.Name;

                            if(collectedBrush.Angle == 0) {
                                if(colorName1 != null && colorName2 != null) {
                                    _writer.WriteLine("Obmevel.Graphics.RadialGradientBrush brush" + id + " = new Obmevel.Graphics.RadialGradientBrush(Obmevel.Graphics.Colors." + colorName1 + ", Obmevel.Graphics.Colors." + colorName2 + ");");
                                } else if(colorName1 != null) {
                                    _writer.WriteLine("Obmevel.Graphics.RadialGradientBrush brush" + id + " = new Obmevel.Graphics.RadialGradientBrush(Obmevel.Graphics.Colors." + colorName1 + ", new Obmevel.Graphics.Color(" + FormatColor(color2) + "));");
                                } else if(colorName2 != null) {
                                    _writer.WriteLine("Obmevel.Graphics.RadialGradientBrush brush" + id + " = new Obmevel.Graphics.RadialGradientBrush(new Obmevel.Graphics.Color(" + FormatColor(color1) + "), Obmevel.Graphics.Colors." + colorName2 + ");");
                                } else {
                                    _writer.WriteLine("Obmevel.Graphics.RadialGradientBrush brush" + id + " = new Obmevel.Graphics.RadialGradientBrush(new Obmevel.Graphics.Color(" + FormatColor(color1) + "), new Obmevel.Graphics.Color(" + FormatColor(color2) + "));");
                                }
                            } else {
                                if(colorName1 != null && colorName2 != null) {
                                    _writer.WriteLine("Obmevel.Graphics.RadialGradientBrush brush" + id + " = new Obmevel.Graphics.RadialGradientBrush(Obmevel.Graphics.Colors." + colorName1 + ", Obmevel.Graphics.Colors." + colorName2 + ", " + FormatValue(collectedBrush.Angle) + ");");
                                } else if(colorName1 != null) {
                                    _writer.WriteLine("Obmevel.Graphics.RadialGradientBrush brush" + id + " = new Obmevel.Graphics.RadialGradientBrush(Obmevel.Graphics.Colors." + colorName1 + ", new Obmevel.Graphics.Color(" + FormatColor(color2) + "), " + FormatValue(collectedBrush.Angle) + ");");
                                } else if(colorName2 != null) {
                                    _writer.WriteLine("Obmevel.Graphics.RadialGradientBrush brush" + id + " = new Obmevel.Graphics.RadialGradientBrush(new Obmevel.Graphics.Color(" + FormatColor(color1) + "), Obmevel.Graphics.Colors." + colorName2 + ", " + FormatValue(collectedBrush.Angle) + ");");
                                } else {
                                    _writer.WriteLine("Obmevel.Graphics.RadialGradientBrush brush" + id + " = new Obmevel.Graphics.RadialGradientBrush(new Obmevel.Graphics.Color(" + FormatColor(color1) + "), new Obmevel.Graphics.Color(" + FormatColor(color2) + "), " + FormatValue(collectedBrush.Angle) + ");");
                                }
                            }
                        } else {
                            _writer.WriteLine("Obmevel.Graphics.RadialGradientBrush brush" + id + " = new Obmevel.Graphics.RadialGradientBrush(new Obmevel.Graphics.ColorBlend(), " + FormatValue(collectedBrush.Angle) + ");");
                            SaveBlend(collectedBrush.Blend, id);
                        }

                        // Centre, radii and focus are each written only when they are not 0.5, so
                        // 0.5 is left to the constructed brush. Example: a centre at (0.5, 0.3)
                        // writes only the Center.Y line with 0.3F.
                        if(collectedBrush.Center.X != 0.5F) {
                            _writer.WriteLine("brush" + id + ".Center.X = " + FormatValue(collectedBrush.Center.X) + ";");
                        }

                        if(collectedBrush.Center.Y != 0.5F) {
                            _writer.WriteLine("brush" + id + ".Center.Y = " + FormatValue(collectedBrush.Center.Y) + ";");
                        }

                        if(collectedBrush.RadiusX != 0.5F) {
                            _writer.WriteLine("brush" + id + ".RadiusX = " + FormatValue(collectedBrush.RadiusX) + ";");
                        }

                        if(collectedBrush.RadiusY != 0.5F) {
                            _writer.WriteLine("brush" + id + ".RadiusY = " + FormatValue(collectedBrush.RadiusY) + ";");
                        }

                        if(collectedBrush.Focus.X != 0.5F) {
                            _writer.WriteLine("brush" + id + ".Focus.X = " + FormatValue(collectedBrush.Focus.X) + ";");
                        }

                        if(collectedBrush.Focus.Y != 0.5F) {
                            _writer.WriteLine("brush" + id + ".Focus.Y = " + FormatValue(collectedBrush.Focus.Y) + ";");
                        }
                    }
                    break;
                case BrushType.RadialGradientDirect: {
                        RadialGradientDirectBrush collectedBrush = (RadialGradientDirectBrush)brush;
                        // Direct radial gradients write centre, both radii, focus and transform in
                        // the constructor, then replay the stops through SaveBlend.
                        _writer.WriteLine("Obmevel.Graphics.RadialGradientDirectBrush brush" + id + " = new Obmevel.Graphics.RadialGradientDirectBrush(new Obmevel.Graphics.ColorBlend(), new Obmevel.Graphics.Point(" + FormatPoint(collectedBrush.Center) + "), " + FormatValue(collectedBrush.RadiusX) + ", " + FormatValue(collectedBrush.RadiusY) + ", new Obmevel.Graphics.Point(" + FormatPoint(collectedBrush.Focus) + "), new Obmevel.Graphics.Matrix(" + FormatMatrix(collectedBrush.Transform) + "));");
                        SaveBlend(collectedBrush.Blend, id);
                    }
                    break;
                case BrushType.Texture: {
                        TextureBrush collectedBrush = (TextureBrush)brush;
                        // Texture brushes use three forms: image only when both offsets are zero,
                        // the angle is 0 and both scales are 1; image, angle and scales when only
                        // the offsets are zero; and the full form with offsets otherwise. The
                        // image is referenced by its collected number, so it must already be
                        // declared by SaveResources.
                        if(collectedBrush.OffsetX == 0 && collectedBrush.OffsetY == 0) {
                            if(collectedBrush.Angle == 0 && collectedBrush.ScaleX == 1 && collectedBrush.ScaleY == 1) {
                                _writer.WriteLine("Obmevel.Graphics.TextureBrush brush" + id + " = new Obmevel.Graphics.TextureBrush(image" + _gc.Images[collectedBrush.Image] + ");");
                            } else {
                                _writer.WriteLine("Obmevel.Graphics.TextureBrush brush" + id + " = new Obmevel.Graphics.TextureBrush(image" + _gc.Images[collectedBrush.Image] + ", " + FormatValue(collectedBrush.Angle) + ", " + FormatValue(collectedBrush.ScaleX) + ", " + FormatValue(collectedBrush.ScaleY) + ");");
                            }
                        } else {
                            _writer.WriteLine("Obmevel.Graphics.TextureBrush brush" + id + " = new Obmevel.Graphics.TextureBrush(image" + _gc.Images[collectedBrush.Image] + ", " + FormatValue(collectedBrush.Angle) + ", " + FormatValue(collectedBrush.ScaleX) + ", " + FormatValue(collectedBrush.ScaleY) + ", " + FormatValue(collectedBrush.OffsetX) + ", " + FormatValue(collectedBrush.OffsetY) + ");");
                        }
                    }
                    break;
                case BrushType.TextureDirect: {
                        TextureDirectBrush collectedBrush = (TextureDirectBrush)brush;
                        // Direct texture brushes always write the image variable and the full
                        // transform matrix.
                        _writer.WriteLine("Obmevel.Graphics.TextureDirectBrush brush" + id + " = new Obmevel.Graphics.TextureDirectBrush(image" + _gc.Images[collectedBrush.Image] + ", new Obmevel.Graphics.Matrix(" + FormatMatrix(collectedBrush.Transform) + "));");
                    }
                    break;
            }
        }

        /// <summary>
        /// Replays each blend stop in enumeration order onto brushN.Blend, so the rebuilt blend
        /// keeps the original stop order.
        /// </summary>
        private void SaveBlend(ColorBlend blend, int id) {
            foreach(ColorBlend.Entry entry in blend) {
                SaveBlendEntry(entry, id);
            }
        }

        /// <summary>
        /// Named stop colours are written through Colors.&lt;Name&gt;, others through FormatColor.
        /// Offsets use FormatValue(float), so 0.5 becomes 0.5F and 1 stays 1.
        /// </summary>
        private void SaveBlendEntry(ColorBlend.Entry entry, int id) {
            string colorName = entry.Color.Name;
            if(colorName != null) {
                _writer.WriteLine("brush" + id + ".Blend.Add(Obmevel.Graphics.Colors." + colorName + ", " + FormatValue(entry.Offset) + ");");
            } else {
                _writer.WriteLine("brush" + id + ".Blend.Add(new Obmevel.Graphics.Color(" + FormatColor(entry.Color) + "), " + FormatValue(entry.Offset) + ");");
            }
        }

        /// <summary>
        /// A FontSaver, when present, may return a name that is passed as an extra escaped
        /// constructor argument after the formatted name, size and style; a null result falls back
        /// to the plain constructor.
        /// </summary>
        private void SaveFont(Obmevel.Graphics.Font font, int id) {
            if(_report.FontSaver != null) {
                string name = _report.FontSaver.Save(font);
                if(name != null) {
                    _writer.WriteLine("Obmevel.Graphics.Font font" + id + " = new Obmevel.Graphics.Font(" + FormatFont(font) + ", " + FormatValue(EscapeString(name)) + ");");
                    return;
                }
            }

            _writer.WriteLine("Obmevel.Graphics.Font font" + id + " = new Obmevel.Graphics.Font(" + FormatFont(font) + ");");
        }

        /// <summary>
        /// Declares styleN from the collected numbers of its font and brush, so both must be in the
        /// collector. Highlight, character spacing, word spacing and font variant are added only
        /// when they differ from null, 0, 0 and Normal.
        /// </summary>
        private void SaveStyle(Style style, int id) {
            string objectName = "style" + id;
            _writer.WriteLine("Obmevel.Report.Text.Style " + objectName + " = new Obmevel.Report.Text.Style(font" + _gc.Fonts[style.Font] + ", brush" + _gc.Brushes[style.Brush] + ");");
            if(style.Highlight != null) {
                _writer.WriteLine(objectName + ".Highlight = brush" + _gc.Brushes[style.Highlight] + ";");
            }

            if(style.CharSpacing != 0) {
                _writer.WriteLine(objectName + ".CharSpacing = " + FormatValue(style.CharSpacing) + ";");
            }

            if(style.WordSpacing != 0) {
                _writer.WriteLine(objectName + ".WordSpacing = " + FormatValue(style.WordSpacing) + ";");
            }

            if(style.FontVariant != FontVariant.Normal) {
                _writer.WriteLine(objectName + ".FontVariant = Obmevel.Report.FontVariant." + style.FontVariant.ToString() + ";");
            }
        }

        /// <summary>
        /// Bookmark levels are reached through the concrete Bookmarks class. With no levels,
        /// nothing is written, not even the separator line.
        /// </summary>
        private void SaveBookmarks() {
            Obmevel.Report.Bookmarks.LevelCollection levels = ((Bookmarks.Bookmarks)_report.Bookmarks).Levels;
            if(levels.Count == 0) {
                return;
            }

            _writer.WriteLine();
            foreach(Obmevel.Report.Bookmarks.Level level in levels) {
                SaveLevel(level);
            }
        }

        /// <summary>
        /// Only the Opened flag of each level is written, one AddLevel call per level in
        /// enumeration order.
        /// </summary>
        private void SaveLevel(Obmevel.Report.Bookmarks.Level level) {
            _writer.WriteLine("report.Bookmarks.AddLevel(" + FormatValue(level.Opened) + ");");
        }

        /// <summary>
        /// With no sections the traversal is skipped entirely and _indexes and _symbols stay unset;
        /// the visitor methods read both, so they are created here just before the traversal
        /// starts.
        /// </summary>
        private void SaveSections() {
            if(_report.Sections.Count == 0) {
                return;
            }

            // Counters start at zero and are pre-incremented, so the first element of each kind
            // gets number 1.
            _indexes = new int[35];
            _symbols = new Stack<Symbol>();
            // The report walks its element tree and calls the Process overloads below when
            // entering each element and the Exit overloads when leaving it.
            _report.Process(this);
        }

        /// <summary>
        /// Each section gets a fresh ContentSymbol with counters for its header, footer,
        /// stationery, decoration and page children, in that order; the Process methods for those
        /// children pick their counter by position 0 to 4. Example: in the second section the first
        /// page is named section2_page1.
        /// </summary>
        public override void Process(Section.Section section) {
            _section = section;
            _writer.WriteLine();
            Symbol symbol = new ContentSymbol(
                "section", ++_indexes[0],
                new Symbol[] { new Symbol("header", 0), new Symbol("footer", 0), new Symbol("stationery", 0), new Symbol("decoration", 0), new Symbol("page", 0) });
            _symbols.Push(symbol);
            string objectName = symbol.FullName();
            // AddSection is written before any property line so the variable exists for them. Page
            // layout values are then written with create=false, meaning only properties differing
            // from their defaults are set on the existing objects.
            _writer.WriteLine("Obmevel.Report.Section.ISection " + objectName + " = report.AddSection();");
            if(section.Flip) {
                _writer.WriteLine(objectName + ".Flip = " + FormatValue(true) + ";");
            }

            if(section.PageOrientation != PageOrientation.Portrait) {
                _writer.WriteLine(objectName + ".PageOrientation = Obmevel.Report.PageOrientation." + section.PageOrientation.ToString() + ";");
            }

            SavePageSize(objectName, section.PageSize);
            SaveAlignment(objectName + ".PageAlignment", section.PageAlignment, false);
            SaveBorders(objectName + ".PageBorders", section.PageBorders, false);
            SaveSpacings(objectName + ".PageSpacings", section.PageSpacings, false);
            SavePaddings(objectName + ".PagePaddings", section.PagePaddings, false);
            SaveBackground(objectName + ".PageBackground", section.PageBackground, false);
            // Page and line numbering are optional objects and are written only when present.
            if(section.PageNumbering != null) {
                SavePageNumbering(objectName + ".PageNumbering", section.PageNumbering);
            }

            if(section.LineNumbering != null) {
                SaveLineNumbering(objectName + ".LineNumbering", section.LineNumbering);
            }
        }

        /// <summary>
        /// Pops the section symbol pushed in Process(Section); _section keeps pointing at this
        /// section until the next one replaces it.
        /// </summary>
        public override void Exit(Section.Section section) {
            _symbols.Pop();
        }

        /// <summary>
        /// Predefined sizes are written by name from PageSizes; custom sizes by width and height,
        /// for example new PageSize(600, 800.5F).
        /// </summary>
        private void SavePageSize(string objectName, PageSize pageSize) {
            string predefinedSizeName = pageSize.Name;
            if(predefinedSizeName != null) {
                _writer.WriteLine(objectName + ".PageSize = Obmevel.Report.PageSizes." + predefinedSizeName + ";");
            } else {
                _writer.WriteLine(objectName + ".PageSize = new Obmevel.Report.PageSize(" + FormatValue(pageSize.Width) + ", " + FormatValue(pageSize.Height) + ");");
            }
        }

        /// <summary>
        /// Assigns a new PageNumbering to the section and sets its style by collected number.
        /// Template, format, first number and offsets are written only when they differ from "{0}",
        /// Arabic, 1 and 0; Continue and SkipFirst are always written.
        /// </summary>
        private void SavePageNumbering(string objectName, Obmevel.Report.Section.PageNumbering pn) {
            _writer.WriteLine(objectName + " = new Obmevel.Report.Section.PageNumbering();");
            _writer.WriteLine(objectName + ".Style = style" + _gc.Styles[pn.Style] + ";");
            if(pn.Template != "{0}") {
                _writer.WriteLine(objectName + ".Template = " + FormatValue(EscapeString(pn.Template)) + ";");
            }

            if(pn.Format != PageNumberFormat.Arabic) {
                _writer.WriteLine(objectName + ".Format = Obmevel.Report.PageNumberFormat." + pn.Format.ToString() + ";");
            }

            SavePageNumberAlignment(objectName + ".Alignment", pn.Alignment);
            if(pn.First != 1) {
                _writer.WriteLine(objectName + ".First = " + FormatValue(pn.First) + ";");
            }

            _writer.WriteLine(objectName + ".Continue = " + FormatValue(pn.Continue) + ";");
            _writer.WriteLine(objectName + ".SkipFirst = " + FormatValue(pn.SkipFirst) + ";");
            if(pn.OffsetX != 0) {
                _writer.WriteLine(objectName + ".OffsetX = " + FormatValue(pn.OffsetX) + ";");
            }

            if(pn.OffsetY != 0) {
                _writer.WriteLine(objectName + ".OffsetY = " + FormatValue(pn.OffsetY) + ";");
            }
        }

        /// <summary>
        /// The defaults here are Right and Bottom. Bottom with Right writes nothing; Bottom with
        /// another horizontal writes only Horizontal; Right with another vertical writes only
        /// Vertical; any other pair writes both lines.
        /// </summary>
        private void SavePageNumberAlignment(string objectName, PageNumberAlignment alignment) {
            if(alignment.Vertical == Obmevel.Report.Alignment.Bottom) {
                if(alignment.Horizontal != Obmevel.Report.Alignment.Right) {
                    _writer.WriteLine(objectName + ".Horizontal = Obmevel.Report.Alignment." + alignment.Horizontal.ToString() + ";");
                }
            } else {
                if(alignment.Horizontal == Obmevel.Report.Alignment.Right) {
                    _writer.WriteLine(objectName + ".Vertical = Obmevel.Report.Alignment." + alignment.Vertical.ToString() + ";");
                } else {
                    _writer.WriteLine(objectName + ".Horizontal = Obmevel.Report.Alignment." + alignment.Horizontal.ToString() + ";");
                    _writer.WriteLine(objectName + ".Vertical = Obmevel.Report.Alignment." + alignment.Vertical.ToString() + ";");
                }
            }
        }

        /// <summary>
        /// Same pattern as page numbering: a new object, its style by number, First only when not
        /// 1, Continue always, and offsets only when non-zero.
        /// </summary>
        private void SaveLineNumbering(string objectName, Obmevel.Report.Section.LineNumbering ln) {
            _writer.WriteLine(objectName + " = new Obmevel.Report.Section.LineNumbering();");
            _writer.WriteLine(objectName + ".Style = style" + _gc.Styles[ln.Style] + ";");
            if(ln.First != 1) {
                _writer.WriteLine(objectName + ".First = " + FormatValue(ln.First) + ";");
            }

            _writer.WriteLine(objectName + ".Continue = " + FormatValue(ln.Continue) + ";");
            if(ln.OffsetX != 0) {
                _writer.WriteLine(objectName + ".OffsetX = " + FormatValue(ln.OffsetX) + ";");
            }

            if(ln.OffsetY != 0) {
                _writer.WriteLine(objectName + ".OffsetY = " + FormatValue(ln.OffsetY) + ";");
            }
        }

        /// <summary>
        /// Section headers take counter 0 of the section's ContentSymbol. That counter is a shared
        /// Symbol object, so incrementing it is seen by the next header of the same section.
        /// Example: the first header of section1 is named section1_header1, and the pushed Symbol
        /// with name section1_header and id 1 gives its children the same parent name.
        /// </summary>
        public override void Process(Section.Header header) {
            Symbol symbol = _symbols.Peek();
            symbol = ((ContentSymbol)symbol).Content[0];
            symbol.Id++;
            string parentObjectName = _symbols.Peek().FullName();
            string objectName = _symbols.Peek().FullName() + "_" + symbol.FullName();
            _symbols.Push(new Symbol(parentObjectName + "_" + symbol.Name, symbol.Id));
            _writer.WriteLine();
            _writer.WriteLine("Obmevel.Report.Section.IHeader " + objectName + " = " + parentObjectName + ".AddHeader();");
            // A height of 0 is left out; Repeat is always written.
            if(header.Height != 0) {
                _writer.WriteLine(objectName + ".Height = " + FormatValue(header.Height) + ";");
            }

            _writer.WriteLine(objectName + ".Repeat = " + FormatValue(header.Repeat) + ";");
        }

        public override void Exit(Section.Header header) {
            _symbols.Pop();
        }

        /// <summary>
        /// Footers use counter 1 and otherwise follow the header steps, for example
        /// section1_footer2 for the second footer of the first section.
        /// </summary>
        public override void Process(Section.Footer footer) {
            Symbol symbol = _symbols.Peek();
            symbol = ((ContentSymbol)symbol).Content[1];
            symbol.Id++;
            string parentObjectName = _symbols.Peek().FullName();
            string objectName = _symbols.Peek().FullName() + "_" + symbol.FullName();
            _symbols.Push(new Symbol(parentObjectName + "_" + symbol.Name, symbol.Id));
            _writer.WriteLine();
            _writer.WriteLine("Obmevel.Report.Section.IFooter " + objectName + " = " + parentObjectName + ".AddFooter();");
            if(footer.Height != 0) {
                _writer.WriteLine(objectName + ".Height = " + FormatValue(footer.Height) + ";");
            }

            _writer.WriteLine(objectName + ".Repeat = " + FormatValue(footer.Repeat) + ";");
        }

        public override void Exit(Section.Footer footer) {
            _symbols.Pop();
        }

        /// <summary>
        /// Stationery uses counter 2; besides the declaration only Repeat is written.
        /// </summary>
        public override void Process(Section.Stationery stationery) {
            Symbol symbol = _symbols.Peek();
            symbol = ((ContentSymbol)symbol).Content[2];
            symbol.Id++;
            string parentObjectName = _symbols.Peek().FullName();
            string objectName = _symbols.Peek().FullName() + "_" + symbol.FullName();
            _symbols.Push(new Symbol(parentObjectName + "_" + symbol.Name, symbol.Id));
            _writer.WriteLine();
            _writer.WriteLine("Obmevel.Report.Section.IStationery " + objectName + " = " + parentObjectName + ".AddStationery();");
            _writer.WriteLine(objectName + ".Repeat = " + FormatValue(stationery.Repeat) + ";");
        }

        public override void Exit(Section.Stationery stationery) {
            _symbols.Pop();
        }

        /// <summary>
        /// Decorations use counter 3. Rear is written only when true and MasterRange only when it
        /// is not Page; each range is then replayed with AddRange in enumeration order.
        /// </summary>
        public override void Process(Section.Decoration decoration) {
            Symbol symbol = _symbols.Peek();
            symbol = ((ContentSymbol)symbol).Content[3];
            symbol.Id++;
            string parentObjectName = _symbols.Peek().FullName();
            string objectName = _symbols.Peek().FullName() + "_" + symbol.FullName();
            _symbols.Push(new Symbol(parentObjectName + "_" + symbol.Name, symbol.Id));
            _writer.WriteLine();
            _writer.WriteLine("Obmevel.Report.Section.IDecoration " + objectName + " = " + parentObjectName + ".AddDecoration();");
            if(decoration.Rear) {
                _writer.WriteLine(objectName + ".Rear = " + FormatValue(true) + ";");
            }

            if(decoration.MasterRange != MasterRange.Page) {
                _writer.WriteLine(objectName + ".MasterRange = Obmevel.Report.MasterRange." + decoration.MasterRange.ToString() + ";");
            }

            foreach(Obmevel.Report.Section.Range range in decoration.Ranges) {
                SaveRange(objectName, range);
            }
        }

        public override void Exit(Section.Decoration decoration) {
            _symbols.Pop();
        }

        /// <summary>
        /// Writes the start and end of one range as an AddRange call on the decoration variable.
        /// </summary>
        private void SaveRange(string objectName, Obmevel.Report.Section.Range range) {
            _writer.WriteLine(objectName + ".AddRange(" + FormatValue(range.Start) + ", " + FormatValue(range.End) + ");");
        }

        /// <summary>
        /// Pages use counter 4. Size and box properties are written only when they differ (by !=)
        /// from the section's page settings held in _section, so a page that inherits them produces
        /// just the AddPage line. Overrides use create=true because each is assigned a new object,
        /// such as page.Borders = new Borders(...).
        /// </summary>
        public override void Process(Section.Page page) {
            Symbol symbol = _symbols.Peek();
            symbol = ((ContentSymbol)symbol).Content[4];
            symbol.Id++;
            string parentObjectName = _symbols.Peek().FullName();
            string objectName = _symbols.Peek().FullName() + "_" + symbol.FullName();
            _symbols.Push(new Symbol(parentObjectName + "_" + symbol.Name, symbol.Id));
            _writer.WriteLine();
            _writer.WriteLine("Obmevel.Report.Section.IPage " + objectName + " = " + parentObjectName + ".AddPage();");
            if(page.Blank) {
                _writer.WriteLine(objectName + ".Blank = " + FormatValue(true) + ";");
            }

            // Only a differing dimension is written; a page taller than the section page but of
            // the same width gets only a Height line.
            if(page.Width != _section.PageSize.Width) {
                _writer.WriteLine(objectName + ".Width = " + FormatValue(page.Width) + ";");
            }

            if(page.Height != _section.PageSize.Height) {
                _writer.WriteLine(objectName + ".Height = " + FormatValue(page.Height) + ";");
            }

            if(page.Borders != _section.PageBorders) {
                SaveBorders(objectName + ".Borders", page.Borders, true);
            }

            if(page.Spacings != _section.PageSpacings) {
                SaveSpacings(objectName + ".Spacings", page.Spacings, true);
            }

            if(page.Paddings != _section.PagePaddings) {
                SavePaddings(objectName + ".Paddings", page.Paddings, true);
            }

            if(page.Background != _section.PageBackground) {
                SaveBackground(objectName + ".Background", page.Background, true);
            }
        }

        public override void Exit(Section.Page page) {
            _symbols.Pop();
        }

        /// <summary>
        /// Segments are named by the global segment counter, not by their parent: the third segment
        /// in the report is segment3 whichever section holds it, and the parent's name appears only
        /// before AddSegment. The symbol holds counters for its header at 0 and footer at 1.
        /// </summary>
        public override void Process(Segment.Segment segment) {
            Symbol parentSymbol = _symbols.Peek();
            Symbol symbol = new ContentSymbol("segment", ++_indexes[1], new Symbol[] { new Symbol("header", 0), new Symbol("footer", 0) });
            _symbols.Push(symbol);
            string parentObjectName = parentSymbol.FullName();
            string objectName = symbol.FullName();
            _writer.WriteLine();
            _writer.WriteLine("Obmevel.Report.Segment.ISegment " + objectName + " = " + parentObjectName + ".AddSegment();");
            // Stretch is written only when true.
            if(segment.Stretch) {
                _writer.WriteLine(objectName + ".Stretch= " + FormatValue(true) + ";");
            }

            SaveAlignment(objectName + ".Alignment", segment.Alignment, false);
            SaveBorders(objectName + ".Borders", segment.Borders, false);
            SaveSpacings(objectName + ".Spacings", segment.Spacings, false);
            SavePaddings(objectName + ".Paddings", segment.Paddings, false);
            SaveBackground(objectName + ".Background", segment.Background, false);
        }

        public override void Exit(Segment.Segment segment) {
            _symbols.Pop();
        }

        /// <summary>
        /// Segment headers use counter 0 of the enclosing segment, so the first is segment3_header1
        /// in segment3. Height is written only when not Auto and Layout only when not Vertical;
        /// Repeat is always written, followed by the box properties with create=false.
        /// </summary>
        public override void Process(Segment.Header header) {
            Symbol symbol = _symbols.Peek();
            symbol = ((ContentSymbol)symbol).Content[0];
            symbol.Id++;
            string parentObjectName = _symbols.Peek().FullName();
            string objectName = _symbols.Peek().FullName() + "_" + symbol.FullName();
            _symbols.Push(new Symbol(parentObjectName + "_" + symbol.Name, symbol.Id));
            _writer.WriteLine();
            _writer.WriteLine("Obmevel.Report.Segment.IHeader " + objectName + " = " + parentObjectName + ".AddHeader();");
            if(header.Height.Type != HeightType.Auto) {
                SaveHeight(objectName, header.Height);
            }

            if(header.Layout != Layout.Vertical) {
                _writer.WriteLine(objectName + ".Layout = Obmevel.Report.Layout." + header.Layout.ToString() + ";");
            }

            _writer.WriteLine(objectName + ".Repeat = " + FormatValue(header.Repeat) + ";");
            SaveAlignment(objectName + ".Alignment", header.Alignment, false);
            SaveBorders(objectName + ".Borders", header.Borders, false);
            SaveSpacings(objectName + ".Spacings", header.Spacings, false);
            SavePaddings(objectName + ".Paddings", header.Paddings, false);
            SaveBackground(objectName + ".Background", header.Background, false);
        }

        public override void Exit(Segment.Header header) {
            _symbols.Pop();
        }

        /// <summary>
        /// Segment footers use counter 1 and otherwise match the segment header steps.
        /// </summary>
        public override void Process(Segment.Footer footer) {
            Symbol symbol = _symbols.Peek();
            symbol = ((ContentSymbol)symbol).Content[1];
            symbol.Id++;
            string parentObjectName = _symbols.Peek().FullName();
            string objectName = _symbols.Peek().FullName() + "_" + symbol.FullName();
            _symbols.Push(new Symbol(parentObjectName + "_" + symbol.Name, symbol.Id));
            _writer.WriteLine();
            _writer.WriteLine("Obmevel.Report.Segment.IFooter " + objectName + " = " + parentObjectName + ".AddFooter();");
            if(footer.Height.Type != HeightType.Auto) {
                SaveHeight(objectName, footer.Height);
            }

            if(footer.Layout != Layout.Vertical) {
                _writer.WriteLine(objectName + ".Layout = Obmevel.Report.Layout." + footer.Layout.ToString() + ";");
            }

            _writer.WriteLine(objectName + ".Repeat = " + FormatValue(footer.Repeat) + ";");
            SaveAlignment(objectName + ".Alignment", footer.Alignment, false);
            SaveBorders(objectName + ".Borders", footer.Borders, false);
            SaveSpacings(objectName + ".Spacings", footer.Spacings, false);
            SavePaddings(objectName + ".Paddings", footer.Paddings, false);
            SaveBackground(objectName + ".Background", footer.Background, false);
        }

        public override void Exit(Segment.Footer footer) {
            _symbols.Pop();
        }

        /// <summary>
        /// Quick text is a leaf: it pushes no symbol and has no Exit override here. The content is
        /// escaped into the AddQuickText call; Indent, Interval and KeepSolid are written only when
        /// not 0, 0 and false, while Font and Brush are always written by collected number.
        /// </summary>
        public override void Process(QuickText.QuickText text) {
            Symbol parentSymbol = _symbols.Peek();
            Symbol symbol = new Symbol("quicktext", ++_indexes[2]);
            string parentObjectName = parentSymbol.FullName();
            string objectName = symbol.FullName();
            _writer.WriteLine();
            _writer.WriteLine("Obmevel.Report.QuickText.IQuickText " + objectName + " = " + parentObjectName + ".AddQuickText(" + FormatValue(EscapeString(text.Content)) + ");");
            if(text.Indent != 0) {
                _writer.WriteLine(objectName + ".Indent = " + FormatValue(text.Indent) + ";");
            }

            if(text.Interval != 0) {
                _writer.WriteLine(objectName + ".Interval = " + FormatValue(text.Interval) + ";");
            }

            if(text.KeepSolid) {
                _writer.WriteLine(objectName + ".KeepSolid = " + FormatValue(true) + ";");
            }

            _writer.WriteLine(objectName + ".Font = font" + _gc.Fonts[text.Font] + ";");
            _writer.WriteLine(objectName + ".Brush = brush" + _gc.Brushes[text.Brush] + ";");
            SaveTextAlignment(objectName + ".Alignment", text.Alignment, false);
            SaveSpacings(objectName + ".Spacings", text.Spacings, false);
        }

        /// <summary>
        /// Written as AddQuickImage with the collected image variable. A transparent colour, when
        /// set, always uses the raw-channel Color constructor even for named colours; Alpha is
        /// written only when it is not 1.
        /// </summary>
        public override void Process(QuickImage image) {
            Symbol parentSymbol = _symbols.Peek();
            Symbol symbol = new Symbol("quickimage", ++_indexes[3]);
            string parentObjectName = parentSymbol.FullName();
            string objectName = symbol.FullName();
            _writer.WriteLine();
            _writer.WriteLine("Obmevel.Report.IQuickImage " + objectName + " = " + parentObjectName + ".AddQuickImage(image" + _gc.Images[image.Value] + ");");
            if(image.TransparentColor != null) {
                _writer.WriteLine(objectName + ".TransparentColor = new Obmevel.Graphics.Color(" + FormatColor(image.TransparentColor) + ");");
            }

            if(image.Alpha != 1.0F) {
                _writer.WriteLine(objectName + ".Alpha = " + FormatValue(image.Alpha) + ";");
            }

            if(image.Stretch) {
                _writer.WriteLine(objectName + ".Stretch = " + FormatValue(true) + ";");
            }

            SaveSpacings(objectName + ".Spacings", image.Spacings, false);
        }

        /// <summary>
        /// Pushes a ContentSymbol whose single counter numbers the items. Interval is written only
        /// when it is not 5, KeepSolid and Numbered only when true.
        /// </summary>
        public override void Process(QuickList.QuickList list) {
            Symbol parentSymbol = _symbols.Peek();
            Symbol symbol = new ContentSymbol("quicklist", ++_indexes[4], new Symbol[] { new Symbol("item", 0) });
            _symbols.Push(symbol);
            string parentObjectName = parentSymbol.FullName();
            string objectName = symbol.FullName();
            _writer.WriteLine();
            _writer.WriteLine("Obmevel.Report.QuickList.IQuickList " + objectName + " = " + parentObjectName + ".AddQuickList();");
            if(list.Numbered) {
                _writer.WriteLine(objectName + ".Numbered = " + FormatValue(true) + ";");
            }

            if(list.Interval != 5.0F) {
                _writer.WriteLine(objectName + ".Interval = " + FormatValue(list.Interval) + ";");
            }

            if(list.KeepSolid) {
                _writer.WriteLine(objectName + ".KeepSolid = " + FormatValue(true) + ";");
            }

            _writer.WriteLine(objectName + ".Font = font" + _gc.Fonts[list.Font] + ";");
            _writer.WriteLine(objectName + ".Brush = brush" + _gc.Brushes[list.Brush] + ";");
            SaveSpacings(objectName + ".Spacings", list.Spacings, false);
        }

        public override void Exit(QuickList.QuickList list) {
            _symbols.Pop();
        }

        /// <summary>
        /// Items take the list's item counter but push nothing, giving quicklist1_item1,
        /// quicklist1_item2 and so on; the content string is escaped into AddItem.
        /// </summary>
        public override void Process(QuickList.Item item) {
            Symbol symbol = _symbols.Peek();
            symbol = ((ContentSymbol)symbol).Content[0];
            symbol.Id++;
            string parentObjectName = _symbols.Peek().FullName();
            string objectName = _symbols.Peek().FullName() + "_" + symbol.FullName();
            _writer.WriteLine("Obmevel.Report.QuickList.IItem " + objectName + " = " + parentObjectName + ".AddItem(" + FormatValue(EscapeString(item.Content)) + ");");
            if(item.KeepSolid) {
                _writer.WriteLine(objectName + ".KeepSolid = " + FormatValue(true) + ";");
            }

            if(item.KeepWithNext) {
                _writer.WriteLine(objectName + ".KeepWithNext = " + FormatValue(true) + ";");
            }
        }

        /// <summary>
        /// Quick tables hold four child slots: header, footer and divider start at -1 and are never
        /// incremented, so their names have no number, and rows start at 0 and are numbered from 1.
        /// Columns are written last, one AddColumn per width after a blank line.
        /// </summary>
        public override void Process(QuickTable.QuickTable table) {
            Symbol parentSymbol = _symbols.Peek();
            Symbol symbol = new ContentSymbol("quicktable", ++_indexes[5], new Symbol[] {
                new Symbol("header", -1), new Symbol("footer", -1), new Symbol("divider", -1), new Symbol("row", 0) });
            _symbols.Push(symbol);
            string parentObjectName = parentSymbol.FullName();
            string objectName = symbol.FullName();
            _writer.WriteLine();
            _writer.WriteLine("Obmevel.Report.QuickTable.IQuickTable " + objectName + " = " + parentObjectName + ".AddQuickTable();");
            if(table.KeepSolid) {
                _writer.WriteLine(objectName + ".KeepSolid = " + FormatValue(true) + ";");
            }

            if(table.Stretch) {
                _writer.WriteLine(objectName + ".Stretch = " + FormatValue(true) + ";");
            }

            SaveBorders(objectName + ".Borders", table.Borders, false);
            SaveSpacings(objectName + ".Spacings", table.Spacings, false);
            SavePaddings(objectName + ".Paddings", table.Paddings, false);
            SaveBackground(objectName + ".Background", table.Background, false);
            _writer.WriteLine();
            foreach(float column in table.Columns) {
                _writer.WriteLine(objectName + ".AddColumn(" + FormatValue(column) + ");");
            }
        }

        public override void Exit(QuickTable.QuickTable table) {
            _symbols.Pop();
        }

        /// <summary>
        /// An empty header is skipped, and Exit checks the same count so the stack stays balanced.
        /// The header is reached as a property, not added, and gets a fresh cell counter: its cells
        /// become quicktable1_header_cell1, quicktable1_header_cell2.
        /// </summary>
        public override void Process(QuickTable.Header header) {
            if(header.Cells.Count == 0) {
                return;
            }

            Symbol symbol = _symbols.Peek();
            symbol = ((ContentSymbol)symbol).Content[0];
            string parentObjectName = _symbols.Peek().FullName();
            string objectName = _symbols.Peek().FullName() + "_" + symbol.FullName();
            _symbols.Push(new ContentSymbol(parentObjectName + "_" + symbol.Name, symbol.Id, new Symbol[] { new Symbol("cell", 0) }));
            _writer.WriteLine();
            _writer.WriteLine("Obmevel.Report.QuickTable.IHeader " + objectName + " = " + parentObjectName + ".Header;");
            if(header.Height.Type != HeightType.Auto) {
                SaveHeight(objectName, header.Height);
            }

            if(header.Repeat) {
                _writer.WriteLine(objectName + ".Repeat = " + FormatValue(true) + ";");
            }
        }

        /// <summary>
        /// Pops only when Process pushed, that is when the header has cells.
        /// </summary>
        public override void Exit(QuickTable.Header header) {
            if(header.Cells.Count > 0) {
                _symbols.Pop();
            }
        }

        /// <summary>
        /// Footers use slot 1 and follow the header steps: skipped when empty, reached through the
        /// Footer property, cells numbered from 1.
        /// </summary>
        public override void Process(QuickTable.Footer footer) {
            if(footer.Cells.Count == 0) {
                return;
            }

            Symbol symbol = _symbols.Peek();
            symbol = ((ContentSymbol)symbol).Content[1];
            string parentObjectName = _symbols.Peek().FullName();
            string objectName = _symbols.Peek().FullName() + "_" + symbol.FullName();
            _symbols.Push(new ContentSymbol(parentObjectName + "_" + symbol.Name, symbol.Id, new Symbol[] { new Symbol("cell", 0) }));
            _writer.WriteLine();
            _writer.WriteLine("Obmevel.Report.QuickTable.IFooter " + objectName + " = " + parentObjectName + ".Footer;");
            if(footer.Height.Type != HeightType.Auto) {
                SaveHeight(objectName, footer.Height);
            }

            if(footer.Repeat) {
                _writer.WriteLine(objectName + ".Repeat = " + FormatValue(true) + ";");
            }
        }

        public override void Exit(QuickTable.Footer footer) {
            if(footer.Cells.Count > 0) {
                _symbols.Pop();
            }
        }

        /// <summary>
        /// Dividers use slot 2 and follow the same steps; Inner is written only when true.
        /// </summary>
        public override void Process(QuickTable.Divider divider) {
            if(divider.Cells.Count == 0) {
                return;
            }

            Symbol symbol = _symbols.Peek();
            symbol = ((ContentSymbol)symbol).Content[2];
            string parentObjectName = _symbols.Peek().FullName();
            string objectName = _symbols.Peek().FullName() + "_" + symbol.FullName();
            _symbols.Push(new ContentSymbol(parentObjectName + "_" + symbol.Name, symbol.Id, new Symbol[] { new Symbol("cell", 0) }));
            _writer.WriteLine();
            _writer.WriteLine("Obmevel.Report.QuickTable.IDivider " + objectName + " = " + parentObjectName + ".Divider;");
            if(divider.Height.Type != HeightType.Auto) {
                SaveHeight(objectName, divider.Height);
            }

            if(divider.Inner) {
                _writer.WriteLine(objectName + ".Inner = " + FormatValue(true) + ";");
            }
        }

        public override void Exit(QuickTable.Divider divider) {
            if(divider.Cells.Count > 0) {
                _symbols.Pop();
            }
        }

        /// <summary>
        /// Rows use slot 3 and push a symbol with a fresh cell counter, so cell numbers restart in
        /// each row, as in quicktable1_row2_cell1. KeepSolid is written only for rows with Auto
        /// height.
        /// </summary>
        public override void Process(QuickTable.Row row) {
            Symbol symbol = _symbols.Peek();
            symbol = ((ContentSymbol)symbol).Content[3];
            symbol.Id++;
            string parentObjectName = _symbols.Peek().FullName();
            string objectName = _symbols.Peek().FullName() + "_" + symbol.FullName();
            _symbols.Push(new ContentSymbol(parentObjectName + "_" + symbol.Name, symbol.Id, new Symbol[] { new Symbol("cell", 0) }));
            _writer.WriteLine();
            _writer.WriteLine("Obmevel.Report.QuickTable.IRow " + objectName + " = " + parentObjectName + ".AddRow();");
            if(row.Height.Type != HeightType.Auto) {
                SaveHeight(objectName, row.Height);
            }

            if(row.KeepSolid && row.Height.Type == HeightType.Auto) {
                _writer.WriteLine(objectName + ".KeepSolid = " + FormatValue(true) + ";");
            }

            if(row.KeepWithNext) {
                _writer.WriteLine(objectName + ".KeepWithNext = " + FormatValue(true) + ";");
            }
        }

        public override void Exit(QuickTable.Row row) {
            _symbols.Pop();
        }

        /// <summary>
        /// Text cells use counter 0 of whatever row, header, footer or divider symbol is on top,
        /// and push nothing. ColSpan 1, Indent 0 and Interval 0 are left out; font and brush are
        /// always written by number.
        /// </summary>
        public override void Process(QuickTable.TextCell cell) {
            Symbol symbol = _symbols.Peek();
            symbol = ((ContentSymbol)symbol).Content[0];
            symbol.Id++;
            string parentObjectName = _symbols.Peek().FullName();
            string objectName = _symbols.Peek().FullName() + "_" + symbol.FullName();
            _writer.WriteLine();
            _writer.WriteLine("Obmevel.Report.QuickTable.ITextCell " + objectName + " = " + parentObjectName + ".AddCell(" + FormatValue(EscapeString(cell.Content)) + ");");
            if(cell.ColSpan != 1) {
                _writer.WriteLine(objectName + ".ColSpan = " + FormatValue(cell.ColSpan) + ";");
            }

            if(cell.Indent != 0) {
                _writer.WriteLine(objectName + ".Indent = " + FormatValue(cell.Indent) + ";");
            }

            if(cell.Interval != 0) {
                _writer.WriteLine(objectName + ".Interval = " + FormatValue(cell.Interval) + ";");
            }

            _writer.WriteLine(objectName + ".Font = font" + _gc.Fonts[cell.Font] + ";");
            _writer.WriteLine(objectName + ".Brush = brush" + _gc.Brushes[cell.Brush] + ";");
            SaveAlignment(objectName + ".Alignment", cell.Alignment, false);
            SaveBorders(objectName + ".Borders", cell.Borders, false);
            SaveSpacings(objectName + ".Spacings", cell.Spacings, false);
            SavePaddings(objectName + ".Paddings", cell.Paddings, false);
            SaveBackground(objectName + ".Background", cell.Background, false);
        }

        /// <summary>
        /// Image cells share the same cell counter as text cells, so mixed cells in one row are
        /// numbered in visiting order. Transparent colour and alpha follow the quick image rules.
        /// </summary>
        public override void Process(QuickTable.ImageCell cell) {
            Symbol symbol = _symbols.Peek();
            symbol = ((ContentSymbol)symbol).Content[0];
            symbol.Id++;
            string parentObjectName = _symbols.Peek().FullName();
            string objectName = _symbols.Peek().FullName() + "_" + symbol.FullName();
            _writer.WriteLine();
            _writer.WriteLine("Obmevel.Report.QuickTable.IImageCell " + objectName + " = " + parentObjectName + ".AddCell(image" + _gc.Images[cell.Image] + ");");
            if(cell.ColSpan != 1) {
                _writer.WriteLine(objectName + ".ColSpan = " + FormatValue(cell.ColSpan) + ";");
            }

            if(cell.TransparentColor != null) {
                _writer.WriteLine(objectName + ".TransparentColor = new Obmevel.Graphics.Color(" + FormatColor(cell.TransparentColor) + ");");
            }

            if(cell.Alpha != 1.0F) {
                _writer.WriteLine(objectName + ".Alpha = " + FormatValue(cell.Alpha) + ";");
            }

            SaveAlignment(objectName + ".Alignment", cell.Alignment, false);
            SaveBorders(objectName + ".Borders", cell.Borders, false);
            SaveSpacings(objectName + ".Spacings", cell.Spacings, false);
            SavePaddings(objectName + ".Paddings", cell.Paddings, false);
            SaveBackground(objectName + ".Background", cell.Background, false);
        }

        /// <summary>
        /// Container cells push a Symbol so that elements added inside them name this cell as
        /// parent; for example, a text inside the second cell of row 1 is declared from
        /// quicktable1_row1_cell2.AddText().
        /// </summary>
        public override void Process(QuickTable.ContainerCell cell) {
            Symbol symbol = _symbols.Peek();
            symbol = ((ContentSymbol)symbol).Content[0];
            symbol.Id++;
            string parentObjectName = _symbols.Peek().FullName();
            string objectName = _symbols.Peek().FullName() + "_" + symbol.FullName();
            _symbols.Push(new Symbol(parentObjectName + "_" + symbol.Name, symbol.Id));
            _writer.WriteLine();
            _writer.WriteLine("Obmevel.Report.QuickTable.IContainerCell " + objectName + " = " + parentObjectName + ".AddCell();");
            if(cell.ColSpan != 1) {
                _writer.WriteLine(objectName + ".ColSpan = " + FormatValue(cell.ColSpan) + ";");
            }

            SaveAlignment(objectName + ".Alignment", cell.Alignment, false);
            SaveBorders(objectName + ".Borders", cell.Borders, false);
            SaveSpacings(objectName + ".Spacings", cell.Spacings, false);
            SavePaddings(objectName + ".Paddings", cell.Paddings, false);
            SaveBackground(objectName + ".Background", cell.Background, false);
        }

        public override void Exit(QuickTable.ContainerCell cell) {
            _symbols.Pop();
        }

        /// <summary>
        /// Texts are leaves named by their own counter. When the text sits in a panel, its attached
        /// Left, Top and Angle values, defaulting to 0, become AddText arguments, with the angle
        /// appended only when non-zero. Width is written only when not Max and Height only when not
        /// Auto; the style is always written by collected number, then alignment, indents, tabs and
        /// box properties.
        /// </summary>
        public override void Process(Text.Text text) {
            Symbol parentSymbol = _symbols.Peek();
            Symbol symbol = new Symbol("text", ++_indexes[6]);
            string parentObjectName = parentSymbol.FullName();
            string objectName = symbol.FullName();
            _writer.WriteLine();
            if(text.Panel == null) {
                _writer.WriteLine("Obmevel.Report.Text.IText " + objectName + " = " + parentObjectName + ".AddText();");
            } else {
                PropertyCollection properties = text.Panel.AttachedProperties[text];
                float left = properties.GetValue("Left", 0.0F);
                float top = properties.GetValue("Top", 0.0F);
                float angle = properties.GetValue("Angle", 0.0F);
                if(angle == 0) {
                    _writer.WriteLine("Obmevel.Report.Text.IText " + objectName + " = " + parentObjectName + ".AddText(" + FormatValue(left) + ", " + FormatValue(top) + ");");
                } else {
                    _writer.WriteLine("Obmevel.Report.Text.IText " + objectName + " = " + parentObjectName + ".AddText(" + FormatValue(left) + ", " + FormatValue(top) + ", " + FormatValue(angle) + ");");
                }
            }

            if(text.Width.Type != WidthType.Max) {
                SaveWidth(objectName, text.Width);
            }

            if(text.Height.Type != HeightType.Auto) {
                SaveHeight(objectName, text.Height);
            }

            _writer.WriteLine(objectName + ".Style = style" + _gc.Styles[text.Style] + ";");
            if(text.Heading != TextHeading.None) {
                _writer.WriteLine(objectName + ".Heading = Obmevel.Report.TextHeading." + text.Heading.ToString() + ";");
            }

            if(text.Interval != 0) {
                _writer.WriteLine(objectName + ".Interval = " + FormatValue(text.Interval) + ";");
            }

            SaveTextAlignment(objectName + ".Alignment", text.Alignment, false);
            SaveTextIndents(objectName + ".Indents", text.Indents, false);
            SaveTextTabs(objectName + ".Tabs", text.Tabs, false);
            SaveBorders(objectName + ".Borders", text.Borders, false);
            SaveSpacings(objectName + ".Spacings", text.Spacings, false);
            SavePaddings(objectName + ".Paddings", text.Paddings, false);
            SaveBackground(objectName + ".Background", text.Background, false);
            // Caption, numbering and first letter are optional and written only when present.
            if(text.Caption != null) {
                _writer.WriteLine(objectName + ".Caption = " + FormatValue(EscapeString(text.Caption)) + ";");
            }

            // KeepSolid is written only for texts with Auto height, the same check used for groups
            // and rows.
            if(text.KeepSolid && text.Height.Type == HeightType.Auto) {
                _writer.WriteLine(objectName + ".KeepSolid = " + FormatValue(true) + ";");
            }

            if(text.LineNumbering != null) {
                SaveTextLineNumbering(objectName + ".LineNumbering", text.LineNumbering);
            }

            if(text.FirstLetter != null) {
                SaveTextFirstLetter(objectName + ".FirstLetter", text.FirstLetter);
            }

            // The body comes last, so every formatting line precedes the content calls that build
            // the text.
            SaveTextBody(objectName, text);
        }

        /// <summary>
        /// With create=true a new TextAlignment is assigned with both values. Otherwise Left and
        /// Top are the defaults: Top with Left writes nothing, Top with another horizontal writes
        /// only Horizontal, Left with another vertical writes only Vertical, and any other pair,
        /// such as Right with Bottom, writes both lines.
        /// </summary>
        private void SaveTextAlignment(string objectName, TextAlignment alignment, bool create) {
            if(create) {
                _writer.WriteLine(objectName + " = new Obmevel.Report.TextAlignment(Obmevel.Report.Alignment." + alignment.Horizontal.ToString() + ", Obmevel.Report.Alignment." + alignment.Vertical.ToString() + ");");
            } else {
                if(alignment.Vertical == Obmevel.Report.Alignment.Top) {
                    if(alignment.Horizontal != Obmevel.Report.Alignment.Left) {
                        _writer.WriteLine(objectName + ".Horizontal = Obmevel.Report.Alignment." + alignment.Horizontal.ToString() + ";");
                    }
                } else {
                    if(alignment.Horizontal == Obmevel.Report.Alignment.Left) {
                        _writer.WriteLine(objectName + ".Vertical = Obmevel.Report.Alignment." + alignment.Vertical.ToString() + ";");
                    } else {
                        _writer.WriteLine(objectName + ".Horizontal = Obmevel.Report.Alignment." + alignment.Horizontal.ToString() + ";");
                        _writer.WriteLine(objectName + ".Vertical = Obmevel.Report.Alignment." + alignment.Vertical.ToString() + ";");
                    }
                }
            }
        }

        /// <summary>
        /// With create=true the single-argument Indents is used when First, Left and Right are
        /// equal, otherwise the three-argument form. Without create, each non-zero value is set on
        /// its own.
        /// </summary>
        private void SaveTextIndents(string objectName, Obmevel.Report.Text.Indents indents, bool create) {
            if(create) {
                if(indents.First == indents.Left && indents.First == indents.Right) {
                    _writer.WriteLine(objectName + " = new Obmevel.Report.Indents(" + FormatValue(indents.First) + ");");
                } else {
                    _writer.WriteLine(objectName + " = new Obmevel.Report.Indents(" + FormatValue(indents.First) + ", " + FormatValue(indents.Left) + ", " + FormatValue(indents.Right) + ");");
                }
            } else {
                if(indents.First != 0) {
                    _writer.WriteLine(objectName + ".First = " + FormatValue(indents.First) + ";");
                }

                if(indents.Left != 0) {
                    _writer.WriteLine(objectName + ".Left = " + FormatValue(indents.Left) + ";");
                }

                if(indents.Right != 0) {
                    _writer.WriteLine(objectName + ".Right = " + FormatValue(indents.Right) + ";");
                }
            }
        }

        /// <summary>
        /// A tab offset of 35 and the Spaces leader are left out as defaults. Each explicit tab is
        /// replayed with AddTab in order, the leader argument added only when it is not Spaces.
        /// </summary>
        private void SaveTextTabs(string objectName, Obmevel.Report.Text.Tabs tabs, bool create) {
            if(create) {
                _writer.WriteLine(objectName + " = new Obmevel.Report.Text.Tabs();");
            }

            if(tabs.Default.Offset != 35.0f) {
                _writer.WriteLine(objectName + ".Default.Offset = " + FormatValue(tabs.Default.Offset) + ";");
            }

            if(tabs.Default.Leader != LeaderFormat.Spaces) {
                _writer.WriteLine(objectName + ".Default.Leader = Obmevel.Report.LeaderFormat." + tabs.Default.Leader.ToString() + ";");
            }

            foreach(Obmevel.Report.Text.Tab tab in tabs.Content) {
                SaveTextTab(objectName, tab);
            }
        }

        private void SaveTextTab(string objectName, Obmevel.Report.Text.Tab tab) {
            if(tab.Leader == LeaderFormat.Spaces) {
                _writer.WriteLine(objectName + ".AddTab(" + FormatValue(tab.Offset) + ");");
            } else {
                _writer.WriteLine(objectName + ".AddTab(" + FormatValue(tab.Offset) + ", Obmevel.Report.LeaderFormat." + tab.Leader.ToString() + ");");
            }
        }

        /// <summary>
        /// Assigns a new numbering object, its style by number, then First only when not 1 and each
        /// offset only when non-zero.
        /// </summary>
        private void SaveTextLineNumbering(string objectName, Obmevel.Report.Text.LineNumbering ln) {
            _writer.WriteLine(objectName + " = new Obmevel.Report.Section.LineNumbering();");
            _writer.WriteLine(objectName + ".Style = style" + _gc.Styles[ln.Style] + ";");
            if(ln.First != 1) {
                _writer.WriteLine(objectName + ".First = " + FormatValue(ln.First) + ";");
            }

            if(ln.OffsetX != 0) {
                _writer.WriteLine(objectName + ".OffsetX = " + FormatValue(ln.OffsetX) + ";");
            }

            if(ln.OffsetY != 0) {
                _writer.WriteLine(objectName + ".OffsetY = " + FormatValue(ln.OffsetY) + ";");
            }
        }

        /// <summary>
        /// Assigns a new FirstLetter with its style by number, then its indents with create=false,
        /// so zero indents write nothing.
        /// </summary>
        private void SaveTextFirstLetter(string objectName, Obmevel.Report.Text.FirstLetter fl) {
            _writer.WriteLine(objectName + " = new Obmevel.Report.Text.FirstLetter();");
            _writer.WriteLine(objectName + ".Style = style" + _gc.Styles[fl.Style] + ";");
            SaveIndents(objectName + ".Indents", fl.Indents, false);
        }

        /// <summary>
        /// Rebuilds the text's content from its atom list. Consecutive Char atoms are collected in
        /// a buffer and written as one AddContent call; the buffer is flushed before any non-char
        /// atom, when the hyperlink or style changes, and at line breaks, so each call carries one
        /// style and one hyperlink. Example: "Hi" in the text's style then "yo" in another style
        /// gives AddContent("Hi") and AddContent("yo", styleN).
        /// </summary>
        private void SaveTextBody(string objectName, Text.Text text) {
            Style style = text.Style;
            // style starts as the text's own style and hyperlink as null, so leading characters in
            // that style without a link omit both arguments.
            Hyperlink hyperlink = null;
            CharBuffer buffer = new CharBuffer();
            foreach(Obmevel.Report.Text.Atoms.Atom atom in text.Atoms) {
                // Flushing here keeps any characters gathered so far ahead of the atom in the
                // generated order.
                if(atom.Type != AtomType.Char) {
                    if(buffer.Count > 0) {
                        SaveTextContent(objectName, text, buffer.ToString(), style, hyperlink);
                        buffer.Clear();
                    }
                }

                // Hyperlinks are compared by reference; a change flushes the pending run under the
                // old link before switching to the new one.
                if(hyperlink != atom.Hyperlink) {
                    if(buffer.Count > 0) {
                        SaveTextContent(objectName, text, buffer.ToString(), style, hyperlink);
                        buffer.Clear();
                    }

                    hyperlink = atom.Hyperlink;
                }

                // Image and Target atoms skip the style check, so they never change the current
                // style; characters before and after them in the same style stay one style run.
                if(atom.Type != AtomType.Image && atom.Type != AtomType.Target) {
                    if(style != atom.Style) {
                        if(buffer.Count > 0) {
                            SaveTextContent(objectName, text, buffer.ToString(), style, hyperlink);
                            buffer.Clear();
                        }

                        style = atom.Style;
                    }
                }

                switch(atom.Type) {
                    case AtomType.Char:
                        Obmevel.Report.Text.Atoms.Char character = (Obmevel.Report.Text.Atoms.Char)atom;
                        char chr = character.Value;
                        // Both \n and \r become AddLineBreak after flushing, so a \r\n pair writes
                        // two line-break calls.
                        if(chr == '\n' || chr == '\r') {
                            if(buffer.Count > 0) {
                                SaveTextContent(objectName, text, buffer.ToString(), style, hyperlink);
                                buffer.Clear();
                            }

                            _writer.WriteLine(objectName + ".AddLineBreak();");
                        } else {
                            buffer.Add(chr);
                        }
                        break;
                    // Merge codes, date-time fields, page numbers and leaders share one pattern:
                    // four variants for with or without a hyperlink and with or without a style
                    // that differs from the text's.
                    case AtomType.MergeCode:
                        Obmevel.Report.Text.Atoms.MergeCode mergeCode = (Obmevel.Report.Text.Atoms.MergeCode)atom;
                        if(hyperlink != null) {
                            if(style != text.Style) {
                                _writer.WriteLine(objectName + ".AddMergeCode(" + FormatValue(EscapeString(mergeCode.Name)) + ", style" + _gc.Styles[style] + ", new Obmevel.Report.Text.Hyperlink(" + FormatValue(EscapeString(hyperlink.Reference)) + "));");
                            } else {
                                _writer.WriteLine(objectName + ".AddMergeCode(" + FormatValue(EscapeString(mergeCode.Name)) + ", new Obmevel.Report.Text.Hyperlink(" + FormatValue(EscapeString(hyperlink.Reference)) + "));");
                            }
                        } else {
                            if(style != text.Style) {
                                _writer.WriteLine(objectName + ".AddMergeCode(" + FormatValue(EscapeString(mergeCode.Name)) + ", style" + _gc.Styles[style] + ");");
                            } else {
                                _writer.WriteLine(objectName + ".AddMergeCode(" + FormatValue(EscapeString(mergeCode.Name)) + ");");
                            }
                        }
                        break;
                    case AtomType.DateTime:
                        Obmevel.Report.Text.Atoms.DateTime dateTime = (Obmevel.Report.Text.Atoms.DateTime)atom;
                        if(hyperlink != null) {
                            if(style != text.Style) {
                                _writer.WriteLine(objectName + ".AddDateTime(" + FormatValue(EscapeString(dateTime.Format)) + ", style" + _gc.Styles[style] + ", new Obmevel.Report.Text.Hyperlink(" + FormatValue(EscapeString(hyperlink.Reference)) + "));");
                            } else {
                                _writer.WriteLine(objectName + ".AddDateTime(" + FormatValue(EscapeString(dateTime.Format)) + ", new Obmevel.Report.Text.Hyperlink(" + FormatValue(EscapeString(hyperlink.Reference)) + "));");
                            }
                        } else {
                            if(style != text.Style) {
                                _writer.WriteLine(objectName + ".AddDateTime(" + FormatValue(EscapeString(dateTime.Format)) + ", style" + _gc.Styles[style] + ");");
                            } else {
                                _writer.WriteLine(objectName + ".AddDateTime(" + FormatValue(EscapeString(dateTime.Format)) + ");");
                            }
                        }
                        break;
                    case AtomType.PageNumber:
                        Obmevel.Report.Text.Atoms.PageNumber pageNumber = (Obmevel.Report.Text.Atoms.PageNumber)atom;
                        if(hyperlink != null) {
                            if(style != text.Style) {
                                _writer.WriteLine(objectName + ".AddPageNumber(Obmevel.Report.PageNumberFormat." + pageNumber.Format.ToString() + ", style" + _gc.Styles[style] + ", new Obmevel.Report.Text.Hyperlink(" + FormatValue(EscapeString(hyperlink.Reference)) + "));");
                            } else {
                                _writer.WriteLine(objectName + ".AddPageNumber(Obmevel.Report.PageNumberFormat." + pageNumber.Format.ToString() + ", new Obmevel.Report.Text.Hyperlink(" + FormatValue(EscapeString(hyperlink.Reference)) + "));");
                            }
                        } else {
                            if(style != text.Style) {
                                _writer.WriteLine(objectName + ".AddPageNumber(Obmevel.Report.PageNumberFormat." + pageNumber.Format.ToString() + ", style" + _gc.Styles[style] + ");");
                            } else {
                                _writer.WriteLine(objectName + ".AddPageNumber(Obmevel.Report.PageNumberFormat." + pageNumber.Format.ToString() + ");");
                            }
                        }
                        break;
                    case AtomType.Leader:
                        Obmevel.Report.Text.Atoms.Leader leader = (Obmevel.Report.Text.Atoms.Leader)atom;
                        if(hyperlink != null) {
                            if(style != text.Style) {
                                _writer.WriteLine(objectName + ".AddLeader(Obmevel.Report.LeaderFormat." + leader.Format.ToString() + ", style" + _gc.Styles[style] + ", new Obmevel.Report.Text.Hyperlink(" + FormatValue(EscapeString(hyperlink.Reference)) + "));");
                            } else {
                                _writer.WriteLine(objectName + ".AddLeader(Obmevel.Report.LeaderFormat." + leader.Format.ToString() + ", new Obmevel.Report.Text.Hyperlink(" + FormatValue(EscapeString(hyperlink.Reference)) + "));");
                            }
                        } else {
                            if(style != text.Style) {
                                _writer.WriteLine(objectName + ".AddLeader(Obmevel.Report.LeaderFormat." + leader.Format.ToString() + ", style" + _gc.Styles[style] + ");");
                            } else {
                                _writer.WriteLine(objectName + ".AddLeader(Obmevel.Report.LeaderFormat." + leader.Format.ToString() + ");");
                            }
                        }
                        break;
                    // Targets are written with their escaped name and, when present, caption; they
                    // take no style or hyperlink argument.
                    case AtomType.Target:
                        Obmevel.Report.Text.Atoms.Target target = (Obmevel.Report.Text.Atoms.Target)atom;
                        if(target.Value.Caption != null) {
                            _writer.WriteLine(objectName + ".AddTarget(" + FormatValue(EscapeString(target.Value.Name)) + ", " + FormatValue(EscapeString(target.Value.Caption)) + ");");
                        } else {
                            _writer.WriteLine(objectName + ".AddTarget(" + FormatValue(EscapeString(target.Value.Name)) + ");");
                        }
                        break;
                    // Inline images always write size, indents and alignment; the Indents
                    // arguments are given in Left, Right, Top, Bottom order, and a hyperlink is
                    // added only when one is active.
                    case AtomType.Image:
                        Obmevel.Report.Text.Atoms.Image image = (Obmevel.Report.Text.Atoms.Image)atom;
                        if(hyperlink != null) {
                            _writer.WriteLine(objectName + ".AddContent(image" + _gc.Images[image.Value] + ", new Obmevel.Graphics.Size(" + FormatValue(image.Size.Width) + ", " + FormatValue(image.Size.Height) + "), new Obmevel.Report.Indents(" + FormatValue(image.Indents.Left) + ", " + FormatValue(image.Indents.Right) + ", " + FormatValue(image.Indents.Top) + ", " + FormatValue(image.Indents.Bottom) + "), Obmevel.Report.ImageAlignment." + image.Alignment.ToString() + ", new Obmevel.Report.Text.Hyperlink(" + FormatValue(EscapeString(hyperlink.Reference)) + "));");
                        } else {
                            _writer.WriteLine(objectName + ".AddContent(image" + _gc.Images[image.Value] + ", new Obmevel.Graphics.Size(" + FormatValue(image.Size.Width) + ", " + FormatValue(image.Size.Height) + "), new Obmevel.Report.Indents(" + FormatValue(image.Indents.Left) + ", " + FormatValue(image.Indents.Right) + ", " + FormatValue(image.Indents.Top) + ", " + FormatValue(image.Indents.Bottom) + "), Obmevel.Report.ImageAlignment." + image.Alignment.ToString() + ");");
                        }
                        break;
                }
            }

            // Characters still buffered after the last atom are written here; without this step a
            // trailing run of text would produce no call.
            if(buffer.Count > 0) {
                SaveTextContent(objectName, text, buffer.ToString(), style, hyperlink);
            }
        }

        /// <summary>
        /// Writes one content run, adding style and hyperlink arguments only when needed. The style
        /// is looked up in _gc.Styles, so every style met among the atoms must have been collected.
        /// </summary>
        private void SaveTextContent(string objectName, Text.Text text, string content, Style style, Hyperlink hyperlink) {
            if(hyperlink != null) {
                if(style != text.Style) {
                    _writer.WriteLine(objectName + ".AddContent(" + FormatValue(EscapeString(content)) + ", style" + _gc.Styles[style] + ", new Obmevel.Report.Text.Hyperlink(" + FormatValue(EscapeString(hyperlink.Reference)) + "));");
                } else {
                    _writer.WriteLine(objectName + ".AddContent(" + FormatValue(EscapeString(content)) + ", new Obmevel.Report.Text.Hyperlink(" + FormatValue(EscapeString(hyperlink.Reference)) + "));");
                }
            } else {
                if(style != text.Style) {
                    _writer.WriteLine(objectName + ".AddContent(" + FormatValue(EscapeString(content)) + ", style" + _gc.Styles[style] + ");");
                } else {
                    _writer.WriteLine(objectName + ".AddContent(" + FormatValue(EscapeString(content)) + ");");
                }
            }
        }

        /// <summary>
        /// Block images follow the text rules for panel placement, width and height. When Height is
        /// Auto the KeepRatio flag is written only if it is false; with any other height KeepRatio
        /// is not written.
        /// </summary>
        public override void Process(Image image) {
            Symbol parentSymbol = _symbols.Peek();
            Symbol symbol = new Symbol("img", ++_indexes[7]);
            string parentObjectName = parentSymbol.FullName();
            string objectName = symbol.FullName();
            _writer.WriteLine();
            if(image.Panel == null) {
                _writer.WriteLine("Obmevel.Report.IImage " + objectName + " = " + parentObjectName + ".AddImage(image" + _gc.Images[image.Value] + ");");
            } else {
                PropertyCollection properties = image.Panel.AttachedProperties[image];
                float left = properties.GetValue("Left", 0.0F);
                float top = properties.GetValue("Top", 0.0F);
                float angle = properties.GetValue("Angle", 0.0F);
                if(angle == 0) {
                    _writer.WriteLine("Obmevel.Report.IImage " + objectName + " = " + parentObjectName + ".AddImage(image" + _gc.Images[image.Value] + ", " + FormatValue(left) + ", " + FormatValue(top) + ");");
                } else {
                    _writer.WriteLine("Obmevel.Report.IImage " + objectName + " = " + parentObjectName + ".AddImage(image" + _gc.Images[image.Value] + ", " + FormatValue(left) + ", " + FormatValue(top) + ", " + FormatValue(angle) + ");");
                }
            }

            if(image.Width.Type != WidthType.Max) {
                SaveWidth(objectName, image.Width);
            }

            if(image.Height.Type != HeightType.Auto) {
                SaveHeight(objectName, image.Height);
            } else {
                if(!image.KeepRatio) {
                    _writer.WriteLine(objectName + ".KeepRatio = " + FormatValue(false) + ";");
                }
            }

            if(image.TransparentColor != null) {
                _writer.WriteLine(objectName + ".TransparentColor = new Obmevel.Graphics.Color(" + FormatColor(image.TransparentColor) + ");");
            }

            if(image.Alpha != 1.0F) {
                _writer.WriteLine(objectName + ".Alpha = " + FormatValue(image.Alpha) + ";");
            }

            SaveBorders(objectName + ".Borders", image.Borders, false);
            SaveSpacings(objectName + ".Spacings", image.Spacings, false);
            SavePaddings(objectName + ".Paddings", image.Paddings, false);
            SaveBackground(objectName + ".Background", image.Background, false);
        }

        /// <summary>
        /// Metafiles skip the Width line when it is Auto, not Max as most elements do, and write no
        /// height line.
        /// </summary>
        public override void Process(Metafile metafile) {
            Symbol parentSymbol = _symbols.Peek();
            Symbol symbol = new Symbol("mf", ++_indexes[8]);
            string parentObjectName = parentSymbol.FullName();
            string objectName = symbol.FullName();
            _writer.WriteLine();
            if(metafile.Panel == null) {
                _writer.WriteLine("Obmevel.Report.IMetafile " + objectName + " = " + parentObjectName + ".AddMetafile(metafile" + _gc.Metafiles[metafile.Value] + ");");
            } else {
                PropertyCollection properties = metafile.Panel.AttachedProperties[metafile];
                float left = properties.GetValue("Left", 0.0F);
                float top = properties.GetValue("Top", 0.0F);
                float angle = properties.GetValue("Angle", 0.0F);
                if(angle == 0) {
                    _writer.WriteLine("Obmevel.Report.IMetafile " + objectName + " = " + parentObjectName + ".AddMetafile(metafile" + _gc.Metafiles[metafile.Value] + ", " + FormatValue(left) + ", " + FormatValue(top) + ");");
                } else {
                    _writer.WriteLine("Obmevel.Report.IMetafile " + objectName + " = " + parentObjectName + ".AddMetafile(metafile" + _gc.Metafiles[metafile.Value] + ", " + FormatValue(left) + ", " + FormatValue(top) + ", " + FormatValue(angle) + ");");
                }
            }

            if(metafile.Width.Type != WidthType.Auto) {
                SaveWidth(objectName, metafile.Width);
            }

            SaveBorders(objectName + ".Borders", metafile.Borders, false);
            SaveSpacings(objectName + ".Spacings", metafile.Spacings, false);
            SavePaddings(objectName + ".Paddings", metafile.Paddings, false);
            SaveBackground(objectName + ".Background", metafile.Background, false);
        }

        /// <summary>
        /// Rules write their pen by collected number every time, then only vertical spacings, since
        /// a rule has no left and right spacing here.
        /// </summary>
        public override void Process(Rule rule) {
            Symbol parentSymbol = _symbols.Peek();
            Symbol symbol = new Symbol("rule", ++_indexes[9]);
            string parentObjectName = parentSymbol.FullName();
            string objectName = symbol.FullName();
            _writer.WriteLine();
            if(rule.Panel == null) {
                _writer.WriteLine("Obmevel.Report.IRule " + objectName + " = " + parentObjectName + ".AddRule();");
            } else {
                PropertyCollection properties = rule.Panel.AttachedProperties[rule];
                float left = properties.GetValue("Left", 0.0F);
                float top = properties.GetValue("Top", 0.0F);
                float angle = properties.GetValue("Angle", 0.0F);
                if(angle == 0) {
                    _writer.WriteLine("Obmevel.Report.IRule " + objectName + " = " + parentObjectName + ".AddRule(" + FormatValue(left) + ", " + FormatValue(top) + ");");
                } else {
                    _writer.WriteLine("Obmevel.Report.IRule " + objectName + " = " + parentObjectName + ".AddRule(" + FormatValue(left) + ", " + FormatValue(top) + ", " + FormatValue(angle) + ");");
                }
            }

            _writer.WriteLine(objectName + ".Pen = pen" + _gc.Pens[rule.Pen] + ";");
            SaveVerticalSpacings(objectName + ".Spacings", rule.Spacings, false);
        }

        /// <summary>
        /// Gaps write only a height, and only when it is not Auto.
        /// </summary>
        public override void Process(Gap gap) {
            Symbol parentSymbol = _symbols.Peek();
            Symbol symbol = new Symbol("gap", ++_indexes[10]);
            string parentObjectName = parentSymbol.FullName();
            string objectName = symbol.FullName();
            _writer.WriteLine();
            _writer.WriteLine("Obmevel.Report.IGap " + objectName + " = " + parentObjectName + ".AddGap();");
            if(gap.Height.Type != HeightType.Auto) {
                SaveHeight(objectName, gap.Height);
            }
        }

        /// <summary>
        /// Groups push their symbol so nested elements are added through groupN. Placement, width,
        /// height, layout and KeepSolid follow the same defaults as texts, with Vertical as the
        /// default layout.
        /// </summary>
        public override void Process(Group group) {
            Symbol parentSymbol = _symbols.Peek();
            Symbol symbol = new Symbol("group", ++_indexes[11]);
            _symbols.Push(symbol);
            string parentObjectName = parentSymbol.FullName();
            string objectName = symbol.FullName();
            _writer.WriteLine();
            if(group.Panel == null) {
                _writer.WriteLine("Obmevel.Report.IGroup " + objectName + " = " + parentObjectName + ".AddGroup();");
            } else {
                PropertyCollection properties = group.Panel.AttachedProperties[group];
                float left = properties.GetValue("Left", 0.0F);
                float top = properties.GetValue("Top", 0.0F);
                float angle = properties.GetValue("Angle", 0.0F);
                if(angle == 0) {
                    _writer.WriteLine("Obmevel.Report.IGroup " + objectName + " = " + parentObjectName + ".AddGroup(" + FormatValue(left) + ", " + FormatValue(top) + ");");
                } else {
                    _writer.WriteLine("Obmevel.Report.IGroup " + objectName + " = " + parentObjectName + ".AddGroup(" + FormatValue(left) + ", " + FormatValue(top) + ", " + FormatValue(angle) + ");");
                }
            }

            if(group.Width.Type != WidthType.Max) {
                SaveWidth(objectName, group.Width);
            }

            if(group.Height.Type != HeightType.Auto) {
                SaveHeight(objectName, group.Height);
            }

            if(group.Layout != Layout.Vertical) {
                _writer.WriteLine(objectName + ".Layout = Obmevel.Report.Layout." + group.Layout.ToString() + ";");
            }

            if(group.KeepSolid && group.Height.Type == HeightType.Auto) {
                _writer.WriteLine(objectName + ".KeepSolid = " + FormatValue(true) + ";");
            }

            SaveAlignment(objectName + ".Alignment", group.Alignment, false);
            SaveBorders(objectName + ".Borders", group.Borders, false);
            SaveSpacings(objectName + ".Spacings", group.Spacings, false);
            SavePaddings(objectName + ".Paddings", group.Paddings, false);
            SaveBackground(objectName + ".Background", group.Background, false);
        }

        public override void Exit(Group group) {
            _symbols.Pop();
        }

        /// <summary>
        /// Chains push their symbol and write only the declaration; their content follows as child
        /// elements.
        /// </summary>
        public override void Process(Chain chain) {
            Symbol parentSymbol = _symbols.Peek();
            Symbol symbol = new Symbol("chain", ++_indexes[12]);
            _symbols.Push(symbol);
            string parentObjectName = parentSymbol.FullName();
            string objectName = symbol.FullName();
            _writer.WriteLine();
            _writer.WriteLine("Obmevel.Report.IChain " + objectName + " = " + parentObjectName + ".AddChain();");
        }

        public override void Exit(Chain chain) {
            _symbols.Pop();
        }

        /// <summary>
        /// Bands hold header, footer and divider slots, all at -1, so they are named band1_header,
        /// band1_footer and band1_divider with no number. KeepSolid is considered only when Height
        /// is Auto, and Stretch is written only when true.
        /// </summary>
        public override void Process(Band.Band band) {
            Symbol parentSymbol = _symbols.Peek();
            Symbol symbol = new ContentSymbol("band", ++_indexes[13], new Symbol[] { new Symbol("header", -1), new Symbol("footer", -1), new Symbol("divider", -1) });
            _symbols.Push(symbol);
            string parentObjectName = parentSymbol.FullName();
            string objectName = symbol.FullName();
            _writer.WriteLine();
            if(band.Panel == null) {
                _writer.WriteLine("Obmevel.Report.Band.IBand " + objectName + " = " + parentObjectName + ".AddBand();");
            } else {
                PropertyCollection properties = band.Panel.AttachedProperties[band];
                float left = properties.GetValue("Left", 0.0F);
                float top = properties.GetValue("Top", 0.0F);
                float angle = properties.GetValue("Angle", 0.0F);
                if(angle == 0) {
                    _writer.WriteLine("Obmevel.Report.Band.IBand " + objectName + " = " + parentObjectName + ".AddBand(" + FormatValue(left) + ", " + FormatValue(top) + ");");
                } else {
                    _writer.WriteLine("Obmevel.Report.Band.IBand " + objectName + " = " + parentObjectName + ".AddBand(" + FormatValue(left) + ", " + FormatValue(top) + ", " + FormatValue(angle) + ");");
                }
            }

            if(band.Width.Type != WidthType.Max) {
                SaveWidth(objectName, band.Width);
            }

            if(band.Height.Type != HeightType.Auto) {
                SaveHeight(objectName, band.Height);
            } else {
                if(band.KeepSolid) {
                    _writer.WriteLine(objectName + ".KeepSolid = " + FormatValue(true) + ";");
                }
            }

            if(band.Stretch) {
                _writer.WriteLine(objectName + ".Stretch = " + FormatValue(true) + ";");
            }

            SaveAlignment(objectName + ".Alignment", band.Alignment, false);
            SaveBorders(objectName + ".Borders", band.Borders, false);
            SaveSpacings(objectName + ".Spacings", band.Spacings, false);
            SavePaddings(objectName + ".Paddings", band.Paddings, false);
            SaveBackground(objectName + ".Background", band.Background, false);
        }

        public override void Exit(Band.Band band) {
            _symbols.Pop();
        }

        /// <summary>
        /// An empty band header is skipped, matched by the same check in Exit. It pushes a plain
        /// Symbol, so nested elements name band1_header as their parent.
        /// </summary>
        public override void Process(Band.Header header) {
            if(header.Content.Count == 0) {
                return;
            }

            Symbol symbol = _symbols.Peek();
            symbol = ((ContentSymbol)symbol).Content[0];
            string parentObjectName = _symbols.Peek().FullName();
            string objectName = _symbols.Peek().FullName() + "_" + symbol.FullName();
            _symbols.Push(new Symbol(parentObjectName + "_" + symbol.Name, symbol.Id));
            _writer.WriteLine();
            _writer.WriteLine("Obmevel.Report.Band.IHeader " + objectName + " = " + parentObjectName + ".Header;");
            if(header.Height.Type != HeightType.Auto) {
                SaveHeight(objectName, header.Height);
            }

            if(header.Layout != Layout.Vertical) {
                _writer.WriteLine(objectName + ".Layout = Obmevel.Report.Layout." + header.Layout.ToString() + ";");
            }

            if(header.Repeat) {
                _writer.WriteLine(objectName + ".Repeat = " + FormatValue(true) + ";");
            }

            SaveAlignment(objectName + ".Alignment", header.Alignment, false);
            SaveBorders(objectName + ".Borders", header.Borders, false);
            SaveSpacings(objectName + ".Spacings", header.Spacings, false);
            SavePaddings(objectName + ".Paddings", header.Paddings, false);
            SaveBackground(objectName + ".Background", header.Background, false);
        }

        public override void Exit(Band.Header header) {
            if(header.Content.Count > 0) {
                _symbols.Pop();
            }
        }

        /// <summary>
        /// Band footers use slot 1 and follow the band header steps, including the empty-content
        /// skip.
        /// </summary>
        public override void Process(Band.Footer footer) {
            if(footer.Content.Count == 0) {
                return;
            }

            Symbol symbol = _symbols.Peek();
            symbol = ((ContentSymbol)symbol).Content[1];
            string parentObjectName = _symbols.Peek().FullName();
            string objectName = _symbols.Peek().FullName() + "_" + symbol.FullName();
            _symbols.Push(new Symbol(parentObjectName + "_" + symbol.Name, symbol.Id));
            _writer.WriteLine();
            _writer.WriteLine("Obmevel.Report.Band.IFooter " + objectName + " = " + parentObjectName + ".Footer;");
            if(footer.Height.Type != HeightType.Auto) {
                SaveHeight(objectName, footer.Height);
            }

            if(footer.Layout != Layout.Vertical) {
                _writer.WriteLine(objectName + ".Layout = Obmevel.Report.Layout." + footer.Layout.ToString() + ";");
            }

            if(footer.Repeat) {
                _writer.WriteLine(objectName + ".Repeat = " + FormatValue(true) + ";");
            }

            SaveAlignment(objectName + ".Alignment", footer.Alignment, false);
            SaveBorders(objectName + ".Borders", footer.Borders, false);
            SaveSpacings(objectName + ".Spacings", footer.Spacings, false);
            SavePaddings(objectName + ".Paddings", footer.Paddings, false);
            SaveBackground(objectName + ".Background", footer.Background, false);
        }

        public override void Exit(Band.Footer footer) {
            if(footer.Content.Count > 0) {
                _symbols.Pop();
            }
        }

        /// <summary>
        /// Band dividers use slot 2; Inner is written only when true and Layout only when not
        /// Vertical.
        /// </summary>
        public override void Process(Band.Divider divider) {
            if(divider.Content.Count == 0) {
                return;
            }

            Symbol symbol = _symbols.Peek();
            symbol = ((ContentSymbol)symbol).Content[2];
            string parentObjectName = _symbols.Peek().FullName();
            string objectName = _symbols.Peek().FullName() + "_" + symbol.FullName();
            _symbols.Push(new Symbol(parentObjectName + "_" + symbol.Name, symbol.Id));
            _writer.WriteLine();
            _writer.WriteLine("Obmevel.Report.Band.IDivider " + objectName + " = " + parentObjectName + ".Divider;");
            if(divider.Height.Type != HeightType.Auto) {
                SaveHeight(objectName, divider.Height);
            }

            if(divider.Layout != Layout.Vertical) {
                _writer.WriteLine(objectName + ".Layout = Obmevel.Report.Layout." + divider.Layout.ToString() + ";");
            }

            if(divider.Inner) {
                _writer.WriteLine(objectName + ".Inner = " + FormatValue(true) + ";");
            }

            SaveAlignment(objectName + ".Alignment", divider.Alignment, false);
            SaveBorders(objectName + ".Borders", divider.Borders, false);
            SaveSpacings(objectName + ".Spacings", divider.Spacings, false);
            SavePaddings(objectName + ".Paddings", divider.Paddings, false);
            SaveBackground(objectName + ".Background", divider.Background, false);
        }

        public override void Exit(Band.Divider divider) {
            if(divider.Content.Count > 0) {
                _symbols.Pop();
            }
        }

        /// <summary>
        /// Tables have the same slot layout as quick tables: header, footer and divider at -1 and
        /// rows counted from 1. Placement, width and height follow the shared rules, and KeepSolid
        /// is written only when Height is Auto.
        /// </summary>
        public override void Process(Table.Table table) {
            Symbol parentSymbol = _symbols.Peek();
            Symbol symbol = new ContentSymbol("table", ++_indexes[14], new Symbol[] {
                new Symbol("header", -1), new Symbol("footer", -1), new Symbol("divider", -1), new Symbol("row", 0) });
            _symbols.Push(symbol);
            string parentObjectName = parentSymbol.FullName();
            string objectName = symbol.FullName();
            _writer.WriteLine();
            if(table.Panel == null) {
                _writer.WriteLine("Obmevel.Report.Table.ITable " + objectName + " = " + parentObjectName + ".AddTable();");
            } else {
                PropertyCollection properties = table.Panel.AttachedProperties[table];
                float left = properties.GetValue("Left", 0.0F);
                float top = properties.GetValue("Top", 0.0F);
                float angle = properties.GetValue("Angle", 0.0F);
                if(angle == 0) {
                    _writer.WriteLine("Obmevel.Report.Table.ITable " + objectName + " = " + parentObjectName + ".AddTable(" + FormatValue(left) + ", " + FormatValue(top) + ");");
                } else {
                    _writer.WriteLine("Obmevel.Report.Table.ITable " + objectName + " = " + parentObjectName + ".AddTable(" + FormatValue(left) + ", " + FormatValue(top) + ", " + FormatValue(angle) + ");");
                }
            }

            if(table.Width.Type != WidthType.Max) {
                SaveWidth(objectName, table.Width);
            }

            if(table.Height.Type != HeightType.Auto) {
                SaveHeight(objectName, table.Height);
            } else {
                if(table.KeepSolid) {
                    _writer.WriteLine(objectName + ".KeepSolid = " + FormatValue(true) + ";");
                }
            }

            if(table.Stretch) {
                _writer.WriteLine(objectName + ".Stretch = " + FormatValue(true) + ";");
            }

            SaveBorders(objectName + ".Borders", table.Borders, false);
            SaveSpacings(objectName + ".Spacings", table.Spacings, false);
            SavePaddings(objectName + ".Paddings", table.Paddings, false);
            SaveBackground(objectName + ".Background", table.Background, false);
        }

        public override void Exit(Table.Table table) {
            _symbols.Pop();
        }

        /// <summary>
        /// Table headers, footers and dividers write only vertical spacings; cells inside get a
        /// fresh counter, for example table2_header_cell1.
        /// </summary>
        public override void Process(Table.Header header) {
            if(header.Cells.Count == 0) {
                return;
            }

            Symbol symbol = _symbols.Peek();
            symbol = ((ContentSymbol)symbol).Content[0];
            string parentObjectName = _symbols.Peek().FullName();
            string objectName = _symbols.Peek().FullName() + "_" + symbol.FullName();
            _symbols.Push(new ContentSymbol(parentObjectName + "_" + symbol.Name, symbol.Id, new Symbol[] { new Symbol("cell", 0) }));
            _writer.WriteLine();
            _writer.WriteLine("Obmevel.Report.Table.IHeader " + objectName + " = " + parentObjectName + ".Header;");
            if(header.Height.Type != HeightType.Auto) {
                SaveHeight(objectName, header.Height);
            }

            if(header.Repeat) {
                _writer.WriteLine(objectName + ".Repeat = " + FormatValue(true) + ";");
            }

            SaveVerticalSpacings(objectName + ".Spacings", header.Spacings, false);
        }

        public override void Exit(Table.Header header) {
            if(header.Cells.Count > 0) {
                _symbols.Pop();
            }
        }

        public override void Process(Table.Footer footer) {
            if(footer.Cells.Count == 0) {
                return;
            }

            Symbol symbol = _symbols.Peek();
            symbol = ((ContentSymbol)symbol).Content[1];
            string parentObjectName = _symbols.Peek().FullName();
            string objectName = _symbols.Peek().FullName() + "_" + symbol.FullName();
            _symbols.Push(new ContentSymbol(parentObjectName + "_" + symbol.Name, symbol.Id, new Symbol[] { new Symbol("cell", 0) }));
            _writer.WriteLine();
            _writer.WriteLine("Obmevel.Report.Table.IFooter " + objectName + " = " + parentObjectName + ".Footer;");
            if(footer.Height.Type != HeightType.Auto) {
                SaveHeight(objectName, footer.Height);
            }

            if(footer.Repeat) {
                _writer.WriteLine(objectName + ".Repeat = " + FormatValue(true) + ";");
            }

            SaveVerticalSpacings(objectName + ".Spacings", footer.Spacings, false);
        }

        public override void Exit(Table.Footer footer) {
            if(footer.Cells.Count > 0) {
                _symbols.Pop();
            }
        }

        public override void Process(Table.Divider divider) {
            if(divider.Cells.Count == 0) {
                return;
            }

            Symbol symbol = _symbols.Peek();
            symbol = ((ContentSymbol)symbol).Content[2];
            string parentObjectName = _symbols.Peek().FullName();
            string objectName = _symbols.Peek().FullName() + "_" + symbol.FullName();
            _symbols.Push(new ContentSymbol(parentObjectName + "_" + symbol.Name, symbol.Id, new Symbol[] { new Symbol("cell", 0) }));
            _writer.WriteLine();
            _writer.WriteLine("Obmevel.Report.Table.IDivider " + objectName + " = " + parentObjectName + ".Divider;");
            if(divider.Height.Type != HeightType.Auto) {
                SaveHeight(objectName, divider.Height);
            }

            if(divider.Inner) {
                _writer.WriteLine(objectName + ".Inner = " + FormatValue(true) + ";");
            }

            SaveVerticalSpacings(objectName + ".Spacings", divider.Spacings, false);
        }

        public override void Exit(Table.Divider divider) {
            if(divider.Cells.Count > 0) {
                _symbols.Pop();
            }
        }

        /// <summary>
        /// Table rows use slot 3 and restart the cell counter per row, as in table1_row3_cell1;
        /// KeepSolid is written only for Auto height.
        /// </summary>
        public override void Process(Table.Row row) {
            Symbol symbol = _symbols.Peek();
            symbol = ((ContentSymbol)symbol).Content[3];
            symbol.Id++;
            string parentObjectName = _symbols.Peek().FullName();
            string objectName = _symbols.Peek().FullName() + "_" + symbol.FullName();
            _symbols.Push(new ContentSymbol(parentObjectName + "_" + symbol.Name, symbol.Id, new Symbol[] { new Symbol("cell", 0) }));
            _writer.WriteLine();
            _writer.WriteLine("Obmevel.Report.Table.IRow " + objectName + " = " + parentObjectName + ".AddRow();");
            if(row.Height.Type != HeightType.Auto) {
                SaveHeight(objectName, row.Height);
            }

            if(row.KeepSolid && row.Height.Type == HeightType.Auto) {
                _writer.WriteLine(objectName + ".KeepSolid = " + FormatValue(true) + ";");
            }

            if(row.KeepWithNext) {
                _writer.WriteLine(objectName + ".KeepWithNext = " + FormatValue(true) + ";");
            }

            SaveVerticalSpacings(objectName + ".Spacings", row.Spacings, false);
        }

        public override void Exit(Table.Row row) {
            _symbols.Pop();
        }

        /// <summary>
        /// Table cells push their symbol so content inside names the cell as parent. They write
        /// horizontal spacings only, since rows carry the vertical ones.
        /// </summary>
        public override void Process(Table.Cell cell) {
            Symbol symbol = _symbols.Peek();
            symbol = ((ContentSymbol)symbol).Content[0];
            symbol.Id++;
            string parentObjectName = _symbols.Peek().FullName();
            string objectName = _symbols.Peek().FullName() + "_" + symbol.FullName();
            _symbols.Push(new Symbol(parentObjectName + "_" + symbol.Name, symbol.Id));
            _writer.WriteLine();
            _writer.WriteLine("Obmevel.Report.Table.ICell " + objectName + " = " + parentObjectName + ".AddCell();");
            if(cell.Width.Type != WidthType.Max) {
                SaveWidth(objectName, cell.Width);
            }

            if(cell.Height.Type != HeightType.Auto) {
                SaveHeight(objectName, cell.Height);
            }

            SaveAlignment(objectName + ".Alignment", cell.Alignment, false);
            SaveBorders(objectName + ".Borders", cell.Borders, false);
            SaveHorizontalSpacings(objectName + ".Spacings", cell.Spacings, false);
            SavePaddings(objectName + ".Paddings", cell.Paddings, false);
            SaveBackground(objectName + ".Background", cell.Background, false);
        }

        public override void Exit(Table.Cell cell) {
            _symbols.Pop();
        }

        /// <summary>
        /// Grid slots are ordered column, header, footer, divider, row; columns and rows are
        /// numbered from 1 while header, footer and divider keep the -1 id and no suffix.
        /// </summary>
        public override void Process(Grid.Grid grid) {
            Symbol parentSymbol = _symbols.Peek();
            Symbol symbol = new ContentSymbol("grid", ++_indexes[15], new Symbol[] {
                new Symbol("column", 0), new Symbol("header", -1), new Symbol("footer", -1), new Symbol("divider", -1), new Symbol("row", 0) });
            _symbols.Push(symbol);
            string parentObjectName = parentSymbol.FullName();
            string objectName = symbol.FullName();
            _writer.WriteLine();
            if(grid.Panel == null) {
                _writer.WriteLine("Obmevel.Report.Grid.IGrid " + objectName + " = " + parentObjectName + ".AddGrid();");
            } else {
                PropertyCollection properties = grid.Panel.AttachedProperties[grid];
                float left = properties.GetValue("Left", 0.0F);
                float top = properties.GetValue("Top", 0.0F);
                float angle = properties.GetValue("Angle", 0.0F);
                if(angle == 0) {
                    _writer.WriteLine("Obmevel.Report.Grid.IGrid " + objectName + " = " + parentObjectName + ".AddGrid(" + FormatValue(left) + ", " + FormatValue(top) + ");");
                } else {
                    _writer.WriteLine("Obmevel.Report.Grid.IGrid " + objectName + " = " + parentObjectName + ".AddGrid(" + FormatValue(left) + ", " + FormatValue(top) + ", " + FormatValue(angle) + ");");
                }
            }

            if(grid.Width.Type != WidthType.Max) {
                SaveWidth(objectName, grid.Width);
            }

            if(grid.Height.Type != HeightType.Auto) {
                SaveHeight(objectName, grid.Height);
            } else {
                if(grid.KeepSolid) {
                    _writer.WriteLine(objectName + ".KeepSolid = " + FormatValue(true) + ";");
                }
            }

            if(grid.Stretch) {
                _writer.WriteLine(objectName + ".Stretch = " + FormatValue(true) + ";");
            }

            SaveBorders(objectName + ".Borders", grid.Borders, false);
            SaveSpacings(objectName + ".Spacings", grid.Spacings, false);
            SavePaddings(objectName + ".Paddings", grid.Paddings, false);
            SaveBackground(objectName + ".Background", grid.Background, false);
        }

        public override void Exit(Grid.Grid grid) {
            _symbols.Pop();
        }

        /// <summary>
        /// Grid columns take slot 0 and push nothing; only width and horizontal spacings are
        /// written.
        /// </summary>
        public override void Process(Grid.Column column) {
            Symbol symbol = _symbols.Peek();
            symbol = ((ContentSymbol)symbol).Content[0];
            symbol.Id++;
            string parentObjectName = _symbols.Peek().FullName();
            string objectName = _symbols.Peek().FullName() + "_" + symbol.FullName();
            _writer.WriteLine();
            _writer.WriteLine("Obmevel.Report.Grid.IColumn " + objectName + " = " + parentObjectName + ".AddColumn();");
            if(column.Width.Type != WidthType.Max) {
                SaveWidth(objectName, column.Width);
            }

            SaveHorizontalSpacings(objectName + ".Spacings", column.Spacings, false);
        }

        /// <summary>
        /// Grid headers use slot 1, skip when empty, and give their cells a fresh counter.
        /// </summary>
        public override void Process(Grid.Header header) {
            if(header.Cells.Count == 0) {
                return;
            }

            Symbol symbol = _symbols.Peek();
            symbol = ((ContentSymbol)symbol).Content[1];
            string parentObjectName = _symbols.Peek().FullName();
            string objectName = _symbols.Peek().FullName() + "_" + symbol.FullName();
            _symbols.Push(new ContentSymbol(parentObjectName + "_" + symbol.Name, symbol.Id, new Symbol[] { new Symbol("cell", 0) }));
            _writer.WriteLine();
            _writer.WriteLine("Obmevel.Report.Grid.IHeader " + objectName + " = " + parentObjectName + ".Header;");
            if(header.Height.Type != HeightType.Auto) {
                SaveHeight(objectName, header.Height);
            }

            if(header.Repeat) {
                _writer.WriteLine(objectName + ".Repeat = " + FormatValue(true) + ";");
            }

            SaveVerticalSpacings(objectName + ".Spacings", header.Spacings, false);
        }

        public override void Exit(Grid.Header header) {
            if(header.Cells.Count > 0) {
                _symbols.Pop();
            }
        }

        /// <summary>
        /// Grid footers use slot 2 with the same steps as grid headers.
        /// </summary>
        public override void Process(Grid.Footer footer) {
            if(footer.Cells.Count == 0) {
                return;
            }

            Symbol symbol = _symbols.Peek();
            symbol = ((ContentSymbol)symbol).Content[2];
            string parentObjectName = _symbols.Peek().FullName();
            string objectName = _symbols.Peek().FullName() + "_" + symbol.FullName();
            _symbols.Push(new ContentSymbol(parentObjectName + "_" + symbol.Name, symbol.Id, new Symbol[] { new Symbol("cell", 0) }));
            _writer.WriteLine();
            _writer.WriteLine("Obmevel.Report.Grid.IFooter " + objectName + " = " + parentObjectName + ".Footer;");
            if(footer.Height.Type != HeightType.Auto) {
                SaveHeight(objectName, footer.Height);
            }

            if(footer.Repeat) {
                _writer.WriteLine(objectName + ".Repeat = " + FormatValue(true) + ";");
            }

            SaveVerticalSpacings(objectName + ".Spacings", footer.Spacings, false);
        }

        public override void Exit(Grid.Footer footer) {
            if(footer.Cells.Count > 0) {
                _symbols.Pop();
            }
        }

        /// <summary>
        /// Grid dividers use slot 3; Inner is written only when true.
        /// </summary>
        public override void Process(Grid.Divider divider) {
            if(divider.Cells.Count == 0) {
                return;
            }

            Symbol symbol = _symbols.Peek();
            symbol = ((ContentSymbol)symbol).Content[3];
            string parentObjectName = _symbols.Peek().FullName();
            string objectName = _symbols.Peek().FullName() + "_" + symbol.FullName();
            _symbols.Push(new ContentSymbol(parentObjectName + "_" + symbol.Name, symbol.Id, new Symbol[] { new Symbol("cell", 0) }));
            _writer.WriteLine();
            _writer.WriteLine("Obmevel.Report.Grid.IDivider " + objectName + " = " + parentObjectName + ".Divider;");
            if(divider.Height.Type != HeightType.Auto) {
                SaveHeight(objectName, divider.Height);
            }

            if(divider.Inner) {
                _writer.WriteLine(objectName + ".Inner = " + FormatValue(true) + ";");
            }

            SaveVerticalSpacings(objectName + ".Spacings", divider.Spacings, false);
        }

        public override void Exit(Grid.Divider divider) {
            if(divider.Cells.Count > 0) {
                _symbols.Pop();
            }
        }

        /// <summary>
        /// Grid rows use slot 4, so the first row of grid1 is grid1_row1 and its cells restart at
        /// cell1.
        /// </summary>
        public override void Process(Grid.Row row) {
            Symbol symbol = _symbols.Peek();
            symbol = ((ContentSymbol)symbol).Content[4];
            symbol.Id++;
            string parentObjectName = _symbols.Peek().FullName();
            string objectName = _symbols.Peek().FullName() + "_" + symbol.FullName();
            _symbols.Push(new ContentSymbol(parentObjectName + "_" + symbol.Name, symbol.Id, new Symbol[] { new Symbol("cell", 0) }));
            _writer.WriteLine();
            _writer.WriteLine("Obmevel.Report.Grid.IRow " + objectName + " = " + parentObjectName + ".AddRow();");
            if(row.Height.Type != HeightType.Auto) {
                SaveHeight(objectName, row.Height);
            }

            if(row.KeepSolid && row.Height.Type == HeightType.Auto) {
                _writer.WriteLine(objectName + ".KeepSolid = " + FormatValue(true) + ";");
            }

            if(row.KeepWithNext) {
                _writer.WriteLine(objectName + ".KeepWithNext = " + FormatValue(true) + ";");
            }

            SaveVerticalSpacings(objectName + ".Spacings", row.Spacings, false);
        }

        public override void Exit(Grid.Row row) {
            _symbols.Pop();
        }

        /// <summary>
        /// Grid cells write ColSpan and RowSpan only when they are not 1, and have no spacings
        /// line.
        /// </summary>
        public override void Process(Grid.Cell cell) {
            Symbol symbol = _symbols.Peek();
            symbol = ((ContentSymbol)symbol).Content[0];
            symbol.Id++;
            string parentObjectName = _symbols.Peek().FullName();
            string objectName = _symbols.Peek().FullName() + "_" + symbol.FullName();
            _symbols.Push(new Symbol(parentObjectName + "_" + symbol.Name, symbol.Id));
            _writer.WriteLine();
            _writer.WriteLine("Obmevel.Report.Grid.ICell " + objectName + " = " + parentObjectName + ".AddCell();");
            if(cell.Height.Type != HeightType.Auto) {
                SaveHeight(objectName, cell.Height);
            }

            if(cell.ColSpan != 1) {
                _writer.WriteLine(objectName + ".ColSpan = " + FormatValue(cell.ColSpan) + ";");
            }

            if(cell.RowSpan != 1) {
                _writer.WriteLine(objectName + ".RowSpan = " + FormatValue(cell.RowSpan) + ";");
            }

            SaveAlignment(objectName + ".Alignment", cell.Alignment, false);
            SaveBorders(objectName + ".Borders", cell.Borders, false);
            SavePaddings(objectName + ".Paddings", cell.Paddings, false);
            SaveBackground(objectName + ".Background", cell.Background, false);
        }

        public override void Exit(Grid.Cell cell) {
            _symbols.Pop();
        }

        /// <summary>
        /// Flows hold one column counter. Placement and size follow the shared rules, with
        /// KeepSolid written only for Auto height.
        /// </summary>
        public override void Process(Flow.Flow flow) {
            Symbol parentSymbol = _symbols.Peek();
            Symbol symbol = new ContentSymbol("flow", ++_indexes[16], new Symbol[] { new Symbol("column", 0) });
            _symbols.Push(symbol);
            string parentObjectName = parentSymbol.FullName();
            string objectName = symbol.FullName();
            _writer.WriteLine();
            if(flow.Panel == null) {
                _writer.WriteLine("Obmevel.Report.Flow.IFlow " + objectName + " = " + parentObjectName + ".AddFlow();");
            } else {
                PropertyCollection properties = flow.Panel.AttachedProperties[flow];
                float left = properties.GetValue("Left", 0.0F);
                float top = properties.GetValue("Top", 0.0F);
                float angle = properties.GetValue("Angle", 0.0F);
                if(angle == 0) {
                    _writer.WriteLine("Obmevel.Report.Flow.IFlow " + objectName + " = " + parentObjectName + ".AddFlow(" + FormatValue(left) + ", " + FormatValue(top) + ");");
                } else {
                    _writer.WriteLine("Obmevel.Report.Flow.IFlow " + objectName + " = " + parentObjectName + ".AddFlow(" + FormatValue(left) + ", " + FormatValue(top) + ", " + FormatValue(angle) + ");");
                }
            }

            if(flow.Width.Type != WidthType.Max) {
                SaveWidth(objectName, flow.Width);
            }

            if(flow.Height.Type != HeightType.Auto) {
                SaveHeight(objectName, flow.Height);
            } else {
                if(flow.KeepSolid) {
                    _writer.WriteLine(objectName + ".KeepSolid = " + FormatValue(true) + ";");
                }
            }

            SaveAlignment(objectName + ".Alignment", flow.Alignment, false);
            SaveBorders(objectName + ".Borders", flow.Borders, false);
            SaveSpacings(objectName + ".Spacings", flow.Spacings, false);
            SavePaddings(objectName + ".Paddings", flow.Paddings, false);
            SaveBackground(objectName + ".Background", flow.Background, false);
        }

        public override void Exit(Flow.Flow flow) {
            _symbols.Pop();
        }

        /// <summary>
        /// Flow columns push nothing, so the elements that follow are still added through the
        /// flow's variable.
        /// </summary>
        public override void Process(Flow.Column column) {
            Symbol symbol = _symbols.Peek();
            symbol = ((ContentSymbol)symbol).Content[0];
            symbol.Id++;
            string parentObjectName = _symbols.Peek().FullName();
            string objectName = _symbols.Peek().FullName() + "_" + symbol.FullName();
            _writer.WriteLine();
            _writer.WriteLine("Obmevel.Report.Flow.IColumn " + objectName + " = " + parentObjectName + ".AddColumn();");
            if(column.Width.Type != WidthType.Max) {
                SaveWidth(objectName, column.Width);
            }

            SaveAlignment(objectName + ".Alignment", column.Alignment, false);
            SaveBorders(objectName + ".Borders", column.Borders, false);
            SaveSpacings(objectName + ".Spacings", column.Spacings, false);
            SavePaddings(objectName + ".Paddings", column.Paddings, false);
            SaveBackground(objectName + ".Background", column.Background, false);
        }

        /// <summary>
        /// Breaks are written as calls on the element on top of the stack and push nothing.
        /// </summary>
        public override void Process(Flow.ColumnBreak columnBreak) {
            Symbol symbol = _symbols.Peek();
            string objectName = symbol.FullName();
            _writer.WriteLine();
            _writer.WriteLine(objectName + ".AddColumnBreak();");
        }

        public override void Process(Flow.RowBreak rowBreak) {
            Symbol symbol = _symbols.Peek();
            string objectName = symbol.FullName();
            _writer.WriteLine();
            _writer.WriteLine(objectName + ".AddRowBreak();");
        }

        /// <summary>
        /// Lists hold an item counter. StartNumber is written only when not 1 and Interval only
        /// when not 5; bullets are always written, since their style and template lines are
        /// unconditional.
        /// </summary>
        public override void Process(List.List list) {
            Symbol parentSymbol = _symbols.Peek();
            Symbol symbol = new ContentSymbol("list", ++_indexes[17], new Symbol[] { new Symbol("item", 0) });
            _symbols.Push(symbol);
            string parentObjectName = parentSymbol.FullName();
            string objectName = symbol.FullName();
            _writer.WriteLine();
            if(list.Panel == null) {
                _writer.WriteLine("Obmevel.Report.List.IList " + objectName + " = " + parentObjectName + ".AddList();");
            } else {
                PropertyCollection properties = list.Panel.AttachedProperties[list];
                float left = properties.GetValue("Left", 0.0F);
                float top = properties.GetValue("Top", 0.0F);
                float angle = properties.GetValue("Angle", 0.0F);
                if(angle == 0) {
                    _writer.WriteLine("Obmevel.Report.List.IList " + objectName + " = " + parentObjectName + ".AddList(" + FormatValue(left) + ", " + FormatValue(top) + ");");
                } else {
                    _writer.WriteLine("Obmevel.Report.List.IList " + objectName + " = " + parentObjectName + ".AddList(" + FormatValue(left) + ", " + FormatValue(top) + ", " + FormatValue(angle) + ");");
                }
            }

            if(list.Width.Type != WidthType.Max) {
                SaveWidth(objectName, list.Width);
            }

            if(list.Height.Type != HeightType.Auto) {
                SaveHeight(objectName, list.Height);
            } else {
                if(list.KeepSolid) {
                    _writer.WriteLine(objectName + ".KeepSolid = " + FormatValue(true) + ";");
                }
            }

            if(list.StartNumber != 1) {
                _writer.WriteLine(objectName + ".StartNumber = " + FormatValue(list.StartNumber) + ";");
            }

            if(list.Interval != 5) {
                _writer.WriteLine(objectName + ".Interval = " + FormatValue(list.Interval) + ";");
            }

            SaveListBullets(objectName + ".Bullets", list.Bullets);
            SaveBorders(objectName + ".Borders", list.Borders, false);
            SaveSpacings(objectName + ".Spacings", list.Spacings, false);
            SavePaddings(objectName + ".Paddings", list.Paddings, false);
            SaveBackground(objectName + ".Background", list.Background, false);
        }

        public override void Exit(List.List list) {
            _symbols.Pop();
        }

        /// <summary>
        /// List items push their symbol so content added inside them names the item, as in
        /// list1_item2.AddText().
        /// </summary>
        public override void Process(List.Item item) {
            Symbol symbol = _symbols.Peek();
            symbol = ((ContentSymbol)symbol).Content[0];
            symbol.Id++;
            string parentObjectName = _symbols.Peek().FullName();
            string objectName = _symbols.Peek().FullName() + "_" + symbol.FullName();
            _symbols.Push(new Symbol(parentObjectName + "_" + symbol.Name, symbol.Id));
            _writer.WriteLine();
            _writer.WriteLine("Obmevel.Report.List.IItem " + objectName + " = " + parentObjectName + ".AddItem();");
            if(item.KeepSolid) {
                _writer.WriteLine(objectName + ".KeepSolid = " + FormatValue(true) + ";");
            }

            if(item.KeepWithNext) {
                _writer.WriteLine(objectName + ".KeepWithNext = " + FormatValue(true) + ";");
            }
        }

        public override void Exit(List.Item item) {
            _symbols.Pop();
        }

        /// <summary>
        /// Bullet type is written only when not Disc, glyph only when non-zero, indent only when
        /// not 15, and offsets only when non-zero; style and template are always written.
        /// </summary>
        private void SaveListBullets(string objectName, Obmevel.Report.List.Bullets bullets) {
            if(bullets.Type != BulletType.Disc) {
                _writer.WriteLine(objectName + ".Type = Obmevel.Report.BulletType." + bullets.Type.ToString() + ";");
            }

            _writer.WriteLine(objectName + ".Style = style" + _gc.Styles[bullets.Style] + ";");
            _writer.WriteLine(objectName + ".Template = " + FormatValue(EscapeString(bullets.Template)) + ";");
            if(bullets.Glyph != 0) {
                _writer.WriteLine(objectName + ".Glyph = " + FormatValue(bullets.Glyph) + ";");
            }

            if(bullets.Indent != 15.0F) {
                _writer.WriteLine(objectName + ".Indent = " + FormatValue(bullets.Indent) + ";");
            }

            if(bullets.OffsetX != 0) {
                _writer.WriteLine(objectName + ".OffsetX = " + FormatValue(bullets.OffsetX) + ";");
            }

            if(bullets.OffsetY != 0) {
                _writer.WriteLine(objectName + ".OffsetY = " + FormatValue(bullets.OffsetY) + ";");
            }
        }

        /// <summary>
        /// Trees start with a node slot at -1, which Process(Tree.Node) uses to recognise the root.
        /// </summary>
        public override void Process(Tree.Tree tree) {
            Symbol parentSymbol = _symbols.Peek();
            Symbol symbol = new ContentSymbol("tree", ++_indexes[18], new Symbol[] { new Symbol("node", -1) });
            _symbols.Push(symbol);
            string parentObjectName = parentSymbol.FullName();
            string objectName = symbol.FullName();
            _writer.WriteLine();
            if(tree.Panel == null) {
                _writer.WriteLine("Obmevel.Report.Tree.ITree " + objectName + " = " + parentObjectName + ".AddTree();");
            } else {
                PropertyCollection properties = tree.Panel.AttachedProperties[tree];
                float left = properties.GetValue("Left", 0.0F);
                float top = properties.GetValue("Top", 0.0F);
                float angle = properties.GetValue("Angle", 0.0F);
                if(angle == 0) {
                    _writer.WriteLine("Obmevel.Report.Tree.ITree " + objectName + " = " + parentObjectName + ".AddTree(" + FormatValue(left) + ", " + FormatValue(top) + ");");
                } else {
                    _writer.WriteLine("Obmevel.Report.Tree.ITree " + objectName + " = " + parentObjectName + ".AddTree(" + FormatValue(left) + ", " + FormatValue(top) + ", " + FormatValue(angle) + ");");
                }
            }

            if(tree.Width.Type != WidthType.Max) {
                SaveWidth(objectName, tree.Width);
            }

            if(tree.Height.Type != HeightType.Auto) {
                SaveHeight(objectName, tree.Height);
            } else {
                if(tree.KeepSolid) {
                    _writer.WriteLine(objectName + ".KeepSolid = " + FormatValue(true) + ";");
                }
            }

            SaveBorders(objectName + ".Borders", tree.Borders, false);
            SaveSpacings(objectName + ".Spacings", tree.Spacings, false);
            SavePaddings(objectName + ".Paddings", tree.Paddings, false);
            SaveBackground(objectName + ".Background", tree.Background, false);
        }

        public override void Exit(Tree.Tree tree) {
            _symbols.Pop();
        }

        /// <summary>
        /// Nodes are named by nesting. The first node under the tree keeps id -1 and becomes
        /// tree1_node through .Root. A child of it takes the unnamed counter, giving tree1_node_1,
        /// and its own child tree1_node_1_1.
        /// </summary>
        public override void Process(Tree.Node node) {
            Symbol symbol = _symbols.Peek();
            symbol = ((ContentSymbol)symbol).Content[0];
            if(symbol.Id > -1) {
                symbol.Id++;
            }

            string parentObjectName = _symbols.Peek().FullName();
            string objectName = _symbols.Peek().FullName() + "_" + symbol.FullName();
            // The pushed symbol carries an unnamed counter for child nodes and a caption slot at
            // -1, so a node's caption is named like tree1_node_1_caption.
            _symbols.Push(new ContentSymbol(parentObjectName + "_" + symbol.Name, symbol.Id, new Symbol[] { new Symbol("", 0), new Symbol("caption", -1) }));
            _writer.WriteLine();
            // The -1 id marks the root, reached through the Root property; every other node is
            // added with AddNode.
            if(symbol.Id == -1) {
                _writer.WriteLine("Obmevel.Report.Tree.INode " + objectName + " = " + parentObjectName + ".Root;");
            } else {
                _writer.WriteLine("Obmevel.Report.Tree.INode " + objectName + " = " + parentObjectName + ".AddNode();");
            }

            // The lines pen is written only when set; Indent and Interval are compared against 10
            // and 5.
            if(node.Lines.Pen != null) {
                _writer.WriteLine(objectName + ".Lines.Pen = pen" + _gc.Pens[node.Lines.Pen] + ";");
            }

            if(node.KeepSolid) {
                _writer.WriteLine(objectName + ".KeepSolid = " + FormatValue(true) + ";");
            }

            if(node.Indent != 10) {
                _writer.WriteLine(objectName + ".Indent = " + FormatValue(node.Indent) + ";");
            }

            if(node.Interval != 5) {
                _writer.WriteLine(objectName + ".Interval = " + FormatValue(node.Interval) + ";");
            }
        }

        public override void Exit(Tree.Node node) {
            _symbols.Pop();
        }

        /// <summary>
        /// Captions are reached through the node's Caption property and pushed so their content
        /// names the caption as parent.
        /// </summary>
        public override void Process(Tree.Caption caption) {
            Symbol symbol = _symbols.Peek();
            symbol = ((ContentSymbol)symbol).Content[1];
            string parentObjectName = _symbols.Peek().FullName();
            string objectName = _symbols.Peek().FullName() + "_" + symbol.FullName();
            _symbols.Push(new Symbol(parentObjectName + "_" + symbol.Name, symbol.Id));
            _writer.WriteLine();
            _writer.WriteLine("Obmevel.Report.Tree.ICaption " + objectName + " = " + parentObjectName + ".Caption;");
            if(caption.Width.Type != WidthType.Max) {
                SaveWidth(objectName, caption.Width);
            }

            if(caption.Height.Type != HeightType.Auto) {
                SaveHeight(objectName, caption.Height);
            }

            if(caption.Layout != Layout.Vertical) {
                _writer.WriteLine(objectName + ".Layout = Obmevel.Report.Layout." + caption.Layout.ToString() + ";");
            }

            if(caption.KeepSolid && caption.Height.Type == HeightType.Auto) {
                _writer.WriteLine(objectName + ".KeepSolid = " + FormatValue(true) + ";");
            }

            SaveAlignment(objectName + ".Alignment", caption.Alignment, false);
            SaveBorders(objectName + ".Borders", caption.Borders, false);
            SaveSpacings(objectName + ".Spacings", caption.Spacings, false);
            SavePaddings(objectName + ".Paddings", caption.Paddings, false);
            SaveBackground(objectName + ".Background", caption.Background, false);
        }

        public override void Exit(Tree.Caption caption) {
            _symbols.Pop();
        }

        /// <summary>
        /// Sites push their symbol and follow the shared placement, size and box rules.
        /// </summary>
        public override void Process(Site site) {
            Symbol parentSymbol = _symbols.Peek();
            Symbol symbol = new Symbol("site", ++_indexes[19]);
            _symbols.Push(symbol);
            string parentObjectName = parentSymbol.FullName();
            string objectName = symbol.FullName();
            _writer.WriteLine();
            if(site.Panel == null) {
                _writer.WriteLine("Obmevel.Report.ISite " + objectName + " = " + parentObjectName + ".AddSite();");
            } else {
                PropertyCollection properties = site.Panel.AttachedProperties[site];
                float left = properties.GetValue("Left", 0.0F);
                float top = properties.GetValue("Top", 0.0F);
                float angle = properties.GetValue("Angle", 0.0F);
                if(angle == 0) {
                    _writer.WriteLine("Obmevel.Report.ISite " + objectName + " = " + parentObjectName + ".AddSite(" + FormatValue(left) + ", " + FormatValue(top) + ");");
                } else {
                    _writer.WriteLine("Obmevel.Report.ISite " + objectName + " = " + parentObjectName + ".AddSite(" + FormatValue(left) + ", " + FormatValue(top) + ", " + FormatValue(angle) + ");");
                }
            }

            if(site.Width.Type != WidthType.Max) {
                SaveWidth(objectName, site.Width);
            }

            if(site.Height.Type != HeightType.Auto) {
                SaveHeight(objectName, site.Height);
            }

            SaveBorders(objectName + ".Borders", site.Borders, false);
            SaveSpacings(objectName + ".Spacings", site.Spacings, false);
            SavePaddings(objectName + ".Paddings", site.Paddings, false);
            SaveBackground(objectName + ".Background", site.Background, false);
        }

        public override void Exit(Site site) {
            _symbols.Pop();
        }

        /// <summary>
        /// Shapes are added through the parent's Shapes collection and push nothing. Position and
        /// text are always written; Angle only when non-zero, Font and Brush only when set.
        /// </summary>
        public override void Process(Obmevel.Report.Shapes.Label label) {
            Symbol parentSymbol = _symbols.Peek();
            Symbol symbol = new Symbol("label", ++_indexes[20]);
            string parentObjectName = parentSymbol.FullName();
            string objectName = symbol.FullName();
            _writer.WriteLine();
            _writer.WriteLine("Obmevel.Report.Shapes.ILabel " + objectName + " = " + parentObjectName + ".Shapes.AddLabel();");
            _writer.WriteLine(objectName + ".X = " + FormatValue(label.X) + ";");
            _writer.WriteLine(objectName + ".Y = " + FormatValue(label.Y) + ";");
            _writer.WriteLine(objectName + ".Text = " + FormatValue(EscapeString(label.Text)) + ";");
            if(label.Angle != 0) {
                _writer.WriteLine(objectName + ".Angle = " + FormatValue(label.Angle) + ";");
            }

            if(label.Font != null) {
                _writer.WriteLine(objectName + ".Font = font" + _gc.Fonts[label.Font] + ";");
            }

            if(label.Brush != null) {
                _writer.WriteLine(objectName + ".Brush = brush" + _gc.Brushes[label.Brush] + ";");
            }
        }

        /// <summary>
        /// Lines always write both end points; the pen is written only when set.
        /// </summary>
        public override void Process(Obmevel.Report.Shapes.Line line) {
            Symbol parentSymbol = _symbols.Peek();
            Symbol symbol = new Symbol("line", ++_indexes[21]);
            string parentObjectName = parentSymbol.FullName();
            string objectName = symbol.FullName();
            _writer.WriteLine();
            _writer.WriteLine("Obmevel.Report.Shapes.ILine " + objectName + " = " + parentObjectName + ".Shapes.AddLine();");
            _writer.WriteLine(objectName + ".X1 = " + FormatValue(line.X1) + ";");
            _writer.WriteLine(objectName + ".Y1 = " + FormatValue(line.Y1) + ";");
            _writer.WriteLine(objectName + ".X2 = " + FormatValue(line.X2) + ";");
            _writer.WriteLine(objectName + ".Y2 = " + FormatValue(line.Y2) + ";");
            if(line.Pen != null) {
                _writer.WriteLine(objectName + ".Pen = pen" + _gc.Pens[line.Pen] + ";");
            }
        }

        /// <summary>
        /// Polylines write all points as one array literal built by FormatPoints.
        /// </summary>
        public override void Process(Obmevel.Report.Shapes.Polyline polyline) {
            Symbol parentSymbol = _symbols.Peek();
            Symbol symbol = new Symbol("polyline", ++_indexes[22]);
            string parentObjectName = parentSymbol.FullName();
            string objectName = symbol.FullName();
            _writer.WriteLine();
            _writer.WriteLine("Obmevel.Report.Shapes.IPolyline " + objectName + " = " + parentObjectName + ".Shapes.AddPolyline();");
            _writer.WriteLine(objectName + ".Points = " + FormatPoints(polyline.Points) + ";");
            if(polyline.Pen != null) {
                _writer.WriteLine(objectName + ".Pen = pen" + _gc.Pens[polyline.Pen] + ";");
            }
        }

        /// <summary>
        /// Polygons write their points, then pen and brush only when set.
        /// </summary>
        public override void Process(Obmevel.Report.Shapes.Polygon polygon) {
            Symbol parentSymbol = _symbols.Peek();
            Symbol symbol = new Symbol("polygon", ++_indexes[23]);
            string parentObjectName = parentSymbol.FullName();
            string objectName = symbol.FullName();
            _writer.WriteLine();
            _writer.WriteLine("Obmevel.Report.Shapes.IPolygon " + objectName + " = " + parentObjectName + ".Shapes.AddPolygon();");
            _writer.WriteLine(objectName + ".Points = " + FormatPoints(polygon.Points) + ";");
            if(polygon.Pen != null) {
                _writer.WriteLine(objectName + ".Pen = pen" + _gc.Pens[polygon.Pen] + ";");
            }

            if(polygon.Brush != null) {
                _writer.WriteLine(objectName + ".Brush = brush" + _gc.Brushes[polygon.Brush] + ";");
            }
        }

        /// <summary>
        /// Rectangles always write position, size and corner radius; Angle, pen and brush only when
        /// non-default.
        /// </summary>
        public override void Process(Obmevel.Report.Shapes.Rectangle rectangle) {
            Symbol parentSymbol = _symbols.Peek();
            Symbol symbol = new Symbol("rectangle", ++_indexes[24]);
            string parentObjectName = parentSymbol.FullName();
            string objectName = symbol.FullName();
            _writer.WriteLine();
            _writer.WriteLine("Obmevel.Report.Shapes.IRectangle " + objectName + " = " + parentObjectName + ".Shapes.AddRectangle();");
            _writer.WriteLine(objectName + ".X = " + FormatValue(rectangle.X) + ";");
            _writer.WriteLine(objectName + ".Y = " + FormatValue(rectangle.Y) + ";");
            _writer.WriteLine(objectName + ".Width = " + FormatValue(rectangle.Width) + ";");
            _writer.WriteLine(objectName + ".Height = " + FormatValue(rectangle.Height) + ";");
            _writer.WriteLine(objectName + ".Radius = " + FormatValue(rectangle.Radius) + ";");
            if(rectangle.Angle != 0) {
                _writer.WriteLine(objectName + ".Angle = " + FormatValue(rectangle.Angle) + ";");
            }

            if(rectangle.Pen != null) {
                _writer.WriteLine(objectName + ".Pen = pen" + _gc.Pens[rectangle.Pen] + ";");
            }

            if(rectangle.Brush != null) {
                _writer.WriteLine(objectName + ".Brush = brush" + _gc.Brushes[rectangle.Brush] + ";");
            }
        }

        /// <summary>
        /// Ellipses write their bounding box every time and angle, pen and brush only when set.
        /// </summary>
        public override void Process(Obmevel.Report.Shapes.Ellipse ellipse) {
            Symbol parentSymbol = _symbols.Peek();
            Symbol symbol = new Symbol("ellipse", ++_indexes[25]);
            string parentObjectName = parentSymbol.FullName();
            string objectName = symbol.FullName();
            _writer.WriteLine();
            _writer.WriteLine("Obmevel.Report.Shapes.IEllipse " + objectName + " = " + parentObjectName + ".Shapes.AddEllipse();");
            _writer.WriteLine(objectName + ".X = " + FormatValue(ellipse.X) + ";");
            _writer.WriteLine(objectName + ".Y = " + FormatValue(ellipse.Y) + ";");
            _writer.WriteLine(objectName + ".Width = " + FormatValue(ellipse.Width) + ";");
            _writer.WriteLine(objectName + ".Height = " + FormatValue(ellipse.Height) + ";");
            if(ellipse.Angle != 0) {
                _writer.WriteLine(objectName + ".Angle = " + FormatValue(ellipse.Angle) + ";");
            }

            if(ellipse.Pen != null) {
                _writer.WriteLine(objectName + ".Pen = pen" + _gc.Pens[ellipse.Pen] + ";");
            }

            if(ellipse.Brush != null) {
                _writer.WriteLine(objectName + ".Brush = brush" + _gc.Brushes[ellipse.Brush] + ";");
            }
        }

        /// <summary>
        /// Arcs always write the box and both angles; the rotation Angle only when non-zero, and
        /// only a pen since an arc is not filled.
        /// </summary>
        public override void Process(Obmevel.Report.Shapes.Arc arc) {
            Symbol parentSymbol = _symbols.Peek();
            Symbol symbol = new Symbol("arc", ++_indexes[26]);
            string parentObjectName = parentSymbol.FullName();
            string objectName = symbol.FullName();
            _writer.WriteLine();
            _writer.WriteLine("Obmevel.Report.Shapes.IArc " + objectName + " = " + parentObjectName + ".Shapes.AddArc();");
            _writer.WriteLine(objectName + ".X = " + FormatValue(arc.X) + ";");
            _writer.WriteLine(objectName + ".Y = " + FormatValue(arc.Y) + ";");
            _writer.WriteLine(objectName + ".Width = " + FormatValue(arc.Width) + ";");
            _writer.WriteLine(objectName + ".Height = " + FormatValue(arc.Height) + ";");
            _writer.WriteLine(objectName + ".StartAngle = " + FormatValue(arc.StartAngle) + ";");
            _writer.WriteLine(objectName + ".EndAngle = " + FormatValue(arc.EndAngle) + ";");
            if(arc.Angle != 0) {
                _writer.WriteLine(objectName + ".Angle = " + FormatValue(arc.Angle) + ";");
            }

            if(arc.Pen != null) {
                _writer.WriteLine(objectName + ".Pen = pen" + _gc.Pens[arc.Pen] + ";");
            }
        }

        /// <summary>
        /// Pies follow the arc rules and can also carry a brush.
        /// </summary>
        public override void Process(Obmevel.Report.Shapes.Pie pie) {
            Symbol parentSymbol = _symbols.Peek();
            Symbol symbol = new Symbol("pie", ++_indexes[27]);
            string parentObjectName = parentSymbol.FullName();
            string objectName = symbol.FullName();
            _writer.WriteLine();
            _writer.WriteLine("Obmevel.Report.Shapes.IPie " + objectName + " = " + parentObjectName + ".Shapes.AddPie();");
            _writer.WriteLine(objectName + ".X = " + FormatValue(pie.X) + ";");
            _writer.WriteLine(objectName + ".Y = " + FormatValue(pie.Y) + ";");
            _writer.WriteLine(objectName + ".Width = " + FormatValue(pie.Width) + ";");
            _writer.WriteLine(objectName + ".Height = " + FormatValue(pie.Height) + ";");
            _writer.WriteLine(objectName + ".StartAngle = " + FormatValue(pie.StartAngle) + ";");
            _writer.WriteLine(objectName + ".EndAngle = " + FormatValue(pie.EndAngle) + ";");
            if(pie.Angle != 0) {
                _writer.WriteLine(objectName + ".Angle = " + FormatValue(pie.Angle) + ";");
            }

            if(pie.Pen != null) {
                _writer.WriteLine(objectName + ".Pen = pen" + _gc.Pens[pie.Pen] + ";");
            }

            if(pie.Brush != null) {
                _writer.WriteLine(objectName + ".Brush = brush" + _gc.Brushes[pie.Brush] + ";");
            }
        }

        /// <summary>
        /// Paths write pen and brush when set, then replay their drawing commands.
        /// </summary>
        public override void Process(Obmevel.Report.Shapes.Path path) {
            Symbol parentSymbol = _symbols.Peek();
            Symbol symbol = new Symbol("path", ++_indexes[28]);
            string parentObjectName = parentSymbol.FullName();
            string objectName = symbol.FullName();
            _writer.WriteLine();
            _writer.WriteLine("Obmevel.Report.Shapes.IPath " + objectName + " = " + parentObjectName + ".Shapes.AddPath();");
            if(path.Pen != null) {
                _writer.WriteLine(objectName + ".Pen = pen" + _gc.Pens[path.Pen] + ";");
            }

            if(path.Brush != null) {
                _writer.WriteLine(objectName + ".Brush = brush" + _gc.Brushes[path.Brush] + ";");
            }

            // Each path command becomes the matching call in order; command types without a case
            // write nothing.
            foreach(Obmevel.Graphics.Path.ICommand command in path.Data.Commands) {
                switch(command.Type) {
                    case Obmevel.Graphics.Path.CommandType.MoveTo:
                        Obmevel.Graphics.Path.MoveToCommand moveToCommand = (Obmevel.Graphics.Path.MoveToCommand)command;
                        _writer.WriteLine(objectName + ".MoveTo(" + FormatValue(moveToCommand.X) + ", " + FormatValue(moveToCommand.Y) + ");");
                        break;
                    case Obmevel.Graphics.Path.CommandType.LineTo:
                        Obmevel.Graphics.Path.LineToCommand lineToCommand = (Obmevel.Graphics.Path.LineToCommand)command;
                        _writer.WriteLine(objectName + ".LineTo(" + FormatValue(lineToCommand.X) + ", " + FormatValue(lineToCommand.Y) + ");");
                        break;
                    case Obmevel.Graphics.Path.CommandType.CurveTo:
                        Obmevel.Graphics.Path.CurveToCommand curveToCommand = (Obmevel.Graphics.Path.CurveToCommand)command;
                        _writer.WriteLine(objectName + ".CurveTo(" + FormatValue(curveToCommand.X1) + ", " + FormatValue(curveToCommand.Y1) + ", " + FormatValue(curveToCommand.X2) + ", " + FormatValue(curveToCommand.Y2) + ", " + FormatValue(curveToCommand.X3) + ", " + FormatValue(curveToCommand.Y3) + ");");
                        break;
                    case Obmevel.Graphics.Path.CommandType.ClosePath:
                        _writer.WriteLine(objectName + ".ClosePath();");
                        break;
                }
            }
        }

        /// <summary>
        /// Replays the canvas drawing stream as calls: each byte selects one command and its
        /// operands follow in the stream. Operands are read inside the string concatenation, and C#
        /// evaluates them left to right, so arguments appear in the order they were read. Resource
        /// operands are indexes into the report's Fonts, Brushes, Pens and Images lists, translated
        /// to collected numbers for variable names.
        /// </summary>
        public override void Process(Canvas canvas) {
            Symbol parentSymbol = _symbols.Peek();
            Symbol symbol = new Symbol("canvas", ++_indexes[29]);
            string parentObjectName = parentSymbol.FullName();
            string objectName = symbol.FullName();
            _writer.WriteLine();
            if(canvas.Panel == null) {
                _writer.WriteLine("Obmevel.Report.ICanvas " + objectName + " = " + parentObjectName + ".AddCanvas();");
            } else {
                PropertyCollection properties = canvas.Panel.AttachedProperties[canvas];
                float left = properties.GetValue("Left", 0.0F);
                float top = properties.GetValue("Top", 0.0F);
                float angle = properties.GetValue("Angle", 0.0F);
                if(angle == 0) {
                    _writer.WriteLine("Obmevel.Report.ICanvas " + objectName + " = " + parentObjectName + ".AddCanvas(" + FormatValue(left) + ", " + FormatValue(top) + ");");
                } else {
                    _writer.WriteLine("Obmevel.Report.ICanvas " + objectName + " = " + parentObjectName + ".AddCanvas(" + FormatValue(left) + ", " + FormatValue(top) + ", " + FormatValue(angle) + ");");
                }
            }

            if(canvas.Width.Type != WidthType.Max) {
                SaveWidth(objectName, canvas.Width);
            }

            if(canvas.Height.Type != HeightType.Auto) {
                SaveHeight(objectName, canvas.Height);
            }

            SaveBorders(objectName + ".Borders", canvas.Borders, false);
            SaveSpacings(objectName + ".Spacings", canvas.Spacings, false);
            SavePaddings(objectName + ".Paddings", canvas.Paddings, false);
            SaveBackground(objectName + ".Background", canvas.Background, false);
            // The stream is rewound so the whole recording is replayed from its start wherever the
            // position was left.
            Canvas.Reader animationReader = new Canvas.Reader(canvas.Stream);
            animationReader.Stream.Position = 0;
            while(true) {
                // ReadByte returning -1 ends the stream and returns from Process, which is why all
                // box properties are written before the loop.
                int commandCode = animationReader.ReadByte();
                if(commandCode == -1) {
                    return;
                }

                // Codes without a case write nothing and the next byte is read as a new command.
                switch(commandCode) {
                    case 1:
                        _writer.WriteLine(objectName + ".Font = font" + _gc.Fonts[_report.Fonts[animationReader.ReadInt()]] + ";");
                        break;
                    case 2:
                        _writer.WriteLine(objectName + ".Font = null;");
                        break;
                    case 3:
                        _writer.WriteLine(objectName + ".Brush = brush" + _gc.Brushes[_report.Brushes[animationReader.ReadInt()]] + ";");
                        break;
                    case 4:
                        _writer.WriteLine(objectName + ".Brush = null;");
                        break;
                    case 5:
                        _writer.WriteLine(objectName + ".Pen = pen" + _gc.Pens[_report.Pens[animationReader.ReadInt()]] + ";");
                        break;
                    case 6:
                        _writer.WriteLine(objectName + ".Pen = null;");
                        break;
                    case 7:
                        _writer.WriteLine(objectName + ".TextPosition = new Obmevel.Graphics.Point(" + FormatValue(animationReader.ReadFloat()) + ", " + FormatValue(animationReader.ReadFloat()) + ");");
                        break;
                    case 8:
                        _writer.WriteLine(objectName + ".CharSpacing = " + FormatValue(animationReader.ReadFloat()) + ";");
                        break;
                    case 9:
                        _writer.WriteLine(objectName + ".AlternateFill = " + FormatValue(animationReader.ReadBoolean()) + ";");
                        break;
                    case 10:
                        _writer.WriteLine(objectName + ".SaveClip(" + FormatValue(animationReader.ReadFloat()) + ", " + FormatValue(animationReader.ReadFloat()) + ", " + FormatValue(animationReader.ReadFloat()) + ", " + FormatValue(animationReader.ReadFloat()) + ");");
                        break;
                    case 11:
                        _writer.WriteLine(objectName + ".RestoreClip();");
                        break;
                    case 12:
                        _writer.WriteLine(objectName + ".SaveState();");
                        break;
                    case 13:
                        _writer.WriteLine(objectName + ".RestoreState();");
                        break;
                    case 14:
                        _writer.WriteLine(objectName + ".Transform(new Obmevel.Graphics.Matrix(" + FormatValue(animationReader.ReadFloat()) + ", " + FormatValue(animationReader.ReadFloat()) + ", " + FormatValue(animationReader.ReadFloat()) + ", " + FormatValue(animationReader.ReadFloat()) + ", " + FormatValue(animationReader.ReadFloat()) + ", " + FormatValue(animationReader.ReadFloat()) + "));");
                        break;
                    case 15:
                        _writer.WriteLine(objectName + ".StartHyperlink(" + FormatValue(EscapeString(animationReader.ReadString())) + ");");
                        break;
                    case 16:
                        _writer.WriteLine(objectName + ".StartHyperlink(" + FormatValue(animationReader.ReadInt()) + ", " + FormatValue(animationReader.ReadFloat()) + ", " + FormatValue(animationReader.ReadFloat()) + ");");
                        break;
                    case 17:
                        _writer.WriteLine(objectName + ".PauseHyperlink();");
                        break;
                    case 18:
                        _writer.WriteLine(objectName + ".ResumeHyperlink();");
                        break;
                    case 19:
                        _writer.WriteLine(objectName + ".EndHyperlink();");
                        break;
                    case 20:
                        _writer.WriteLine(objectName + ".HyperlinkArea(" + FormatValue(animationReader.ReadFloat()) + ", " + FormatValue(animationReader.ReadFloat()) + ", " + FormatValue(animationReader.ReadFloat()) + ", " + FormatValue(animationReader.ReadFloat()) + ");");
                        break;
                    case 21:
                        _writer.WriteLine(objectName + ".DrawString(" + FormatValue(animationReader.ReadFloat()) + ", " + FormatValue(animationReader.ReadFloat()) + ", " + FormatValue(EscapeString(animationReader.ReadString())) + ");");
                        break;
                    case 22:
                        _writer.WriteLine(objectName + ".DrawSpacing(" + FormatValue(animationReader.ReadFloat()) + ");");
                        break;
                    case 23:
                        // Paint modes are stored as one byte and cast back to PaintMode so the
                        // member name can be written.
                        _writer.WriteLine(objectName + ".DrawRectangle(" + FormatValue(animationReader.ReadFloat()) + ", " + FormatValue(animationReader.ReadFloat()) + ", " + FormatValue(animationReader.ReadFloat()) + ", " + FormatValue(animationReader.ReadFloat()) + ", Obmevel.Graphics.PaintMode." + ((PaintMode)animationReader.ReadByte()).ToString() + ");");
                        break;
                    case 24:
                        _writer.WriteLine(objectName + ".DrawRoundRect(" + FormatValue(animationReader.ReadFloat()) + ", " + FormatValue(animationReader.ReadFloat()) + ", " + FormatValue(animationReader.ReadFloat()) + ", " + FormatValue(animationReader.ReadFloat()) + ", " + FormatValue(animationReader.ReadFloat()) + ", " + FormatValue(animationReader.ReadFloat()) + ", Obmevel.Graphics.PaintMode." + ((PaintMode)animationReader.ReadByte()).ToString() + ");");
                        break;
                    case 25:
                        _writer.WriteLine(objectName + ".DrawLine(" + FormatValue(animationReader.ReadFloat()) + ", " + FormatValue(animationReader.ReadFloat()) + ", " + FormatValue(animationReader.ReadFloat()) + ", " + FormatValue(animationReader.ReadFloat()) + ");");
                        break;
                    case 26:
                        _writer.WriteLine(objectName + ".DrawLines(" + FormatPoints(animationReader.ReadPoints()) + ");");
                        break;
                    case 27:
                        _writer.WriteLine(objectName + ".DrawPolygon(" + FormatPoints(animationReader.ReadPoints()) + ", Obmevel.Graphics.PaintMode." + ((PaintMode)animationReader.ReadByte()).ToString() + ");");
                        break;
                    case 28:
                        _writer.WriteLine(objectName + ".DrawEllipse(" + FormatValue(animationReader.ReadFloat()) + ", " + FormatValue(animationReader.ReadFloat()) + ", " + FormatValue(animationReader.ReadFloat()) + ", " + FormatValue(animationReader.ReadFloat()) + ", Obmevel.Graphics.PaintMode." + ((PaintMode)animationReader.ReadByte()).ToString() + ");");
                        break;
                    case 29:
                        _writer.WriteLine(objectName + ".DrawArc(" + FormatValue(animationReader.ReadFloat()) + ", " + FormatValue(animationReader.ReadFloat()) + ", " + FormatValue(animationReader.ReadFloat()) + ", " + FormatValue(animationReader.ReadFloat()) + ", " + FormatValue(animationReader.ReadFloat()) + ", " + FormatValue(animationReader.ReadFloat()) + ", Obmevel.Graphics.PaintMode." + ((PaintMode)animationReader.ReadByte()).ToString() + ");");
                        break;
                    case 30:
                        _writer.WriteLine(objectName + ".DrawPie(" + FormatValue(animationReader.ReadFloat()) + ", " + FormatValue(animationReader.ReadFloat()) + ", " + FormatValue(animationReader.ReadFloat()) + ", " + FormatValue(animationReader.ReadFloat()) + ", " + FormatValue(animationReader.ReadFloat()) + ", " + FormatValue(animationReader.ReadFloat()) + ", Obmevel.Graphics.PaintMode." + ((PaintMode)animationReader.ReadByte()).ToString() + ");");
                        break;
                    case 31:
                        _writer.WriteLine(objectName + ".DrawChord(" + FormatValue(animationReader.ReadFloat()) + ", " + FormatValue(animationReader.ReadFloat()) + ", " + FormatValue(animationReader.ReadFloat()) + ", " + FormatValue(animationReader.ReadFloat()) + ", " + FormatValue(animationReader.ReadFloat()) + ", " + FormatValue(animationReader.ReadFloat()) + ", Obmevel.Graphics.PaintMode." + ((PaintMode)animationReader.ReadByte()).ToString() + ");");
                        break;
                    case 32:
                        _writer.WriteLine(objectName + ".DrawCurve(" + FormatPoints(animationReader.ReadPoints()) + ", " + FormatValue(animationReader.ReadFloat()) + ");");
                        break;
                    case 33:
                        _writer.WriteLine(objectName + ".DrawClosedCurve(" + FormatPoints(animationReader.ReadPoints()) + ", " + FormatValue(animationReader.ReadFloat()) + ", Obmevel.Graphics.PaintMode." + ((PaintMode)animationReader.ReadByte()).ToString() + ");");
                        break;
                    case 34:
                        _writer.WriteLine(objectName + ".DrawBezier(" + FormatValue(animationReader.ReadFloat()) + ", " + FormatValue(animationReader.ReadFloat()) + ", " + FormatValue(animationReader.ReadFloat()) + ", " + FormatValue(animationReader.ReadFloat()) + ", " + FormatValue(animationReader.ReadFloat()) + ", " + FormatValue(animationReader.ReadFloat()) + ", " + FormatValue(animationReader.ReadFloat()) + ", " + FormatValue(animationReader.ReadFloat()) + ");");
                        break;
                    case 35:
                        _writer.WriteLine(objectName + ".DrawBeziers(" + FormatPoints(animationReader.ReadPoints()) + ", Obmevel.Graphics.PaintMode." + ((PaintMode)animationReader.ReadByte()).ToString() + ");");
                        break;
                    case 36:
                        _writer.WriteLine(objectName + ".StartShape(Obmevel.Graphics.PaintMode." + ((PaintMode)animationReader.ReadByte()).ToString() + ");");
                        break;
                    case 37:
                        _writer.WriteLine(objectName + ".MoveTo(" + FormatValue(animationReader.ReadFloat()) + ", " + FormatValue(animationReader.ReadFloat()) + ");");
                        break;
                    case 38:
                        _writer.WriteLine(objectName + ".LineTo(" + FormatValue(animationReader.ReadFloat()) + ", " + FormatValue(animationReader.ReadFloat()) + ");");
                        break;
                    case 39:
                        _writer.WriteLine(objectName + ".CurveTo(" + FormatValue(animationReader.ReadFloat()) + ", " + FormatValue(animationReader.ReadFloat()) + ", " + FormatValue(animationReader.ReadFloat()) + ", " + FormatValue(animationReader.ReadFloat()) + ", " + FormatValue(animationReader.ReadFloat()) + ", " + FormatValue(animationReader.ReadFloat()) + ");");
                        break;
                    case 40:
                        _writer.WriteLine(objectName + ".ClosePath();");
                        break;
                    case 41:
                        _writer.WriteLine(objectName + ".EndShape();");
                        break;
                    case 42:
                        // Image draws read the image index, x, y, width and height, a flag for an
                        // optional colour, the colour when the flag is set, then one more float
                        // written as the last argument in every variant.
                        Obmevel.Graphics.Image image = _report.Images[animationReader.ReadInt()];
                        float x = animationReader.ReadFloat();
                        float y = animationReader.ReadFloat();
                        float width = animationReader.ReadFloat();
                        float height = animationReader.ReadFloat();
                        if(animationReader.ReadBoolean()) {
                            Obmevel.Graphics.Color color = animationReader.ReadColor();
                            string colorName = color.Name;
                            if(colorName != null) {
                                _writer.WriteLine(objectName + ".DrawImage(image" + _gc.Images[image] + ", " + FormatValue(x) + ", " + FormatValue(y) + ", " + FormatValue(width) + ", " + FormatValue(height) + ", Obmevel.Graphics.Colors." + colorName + ", " + FormatValue(animationReader.ReadFloat()) + ");");
                            } else {
                                _writer.WriteLine(objectName + ".DrawImage(image" + _gc.Images[image] + ", " + FormatValue(x) + ", " + FormatValue(y) + ", " + FormatValue(width) + ", " + FormatValue(height) + ", new Obmevel.Graphics.Color(" + FormatColor(color) + "), " + FormatValue(animationReader.ReadFloat()) + ");");
                            }
                        } else {
                            _writer.WriteLine(objectName + ".DrawImage(image" + _gc.Images[image] + ", " + FormatValue(x) + ", " + FormatValue(y) + ", " + FormatValue(width) + ", " + FormatValue(height) + ", " + FormatValue(animationReader.ReadFloat()) + ");");
                        }
                        break;
                }
            }
        }

        /// <summary>
        /// Rotators push their symbol; Backward is written only when true.
        /// </summary>
        public override void Process(Rotator rotator) {
            Symbol parentSymbol = _symbols.Peek();
            Symbol symbol = new Symbol("rotator", ++_indexes[30]);
            _symbols.Push(symbol);
            string parentObjectName = parentSymbol.FullName();
            string objectName = symbol.FullName();
            _writer.WriteLine();
            _writer.WriteLine("Obmevel.Report.IRotator " + objectName + " = " + parentObjectName + ".AddRotator();");
            if(rotator.Width.Type != WidthType.Max) {
                SaveWidth(objectName, rotator.Width);
            }

            if(rotator.Height.Type != HeightType.Auto) {
                SaveHeight(objectName, rotator.Height);
            }

            if(rotator.Backward) {
                _writer.WriteLine(objectName + ".Backward = " + FormatValue(true) + ";");
            }

            SaveAlignment(objectName + ".Alignment", rotator.Alignment, false);
            SaveBorders(objectName + ".Borders", rotator.Borders, false);
            SaveSpacings(objectName + ".Spacings", rotator.Spacings, false);
            SavePaddings(objectName + ".Paddings", rotator.Paddings, false);
            SaveBackground(objectName + ".Background", rotator.Background, false);
        }

        public override void Exit(Rotator rotator) {
            _symbols.Pop();
        }

        /// <summary>
        /// Containers take their number from the collector instead of a counter, so
        /// Process(Condition) can name the same containerN from its own reference to the container.
        /// </summary>
        public override void Process(Container container) {
            Symbol parentSymbol = _symbols.Peek();
            Symbol symbol = new Symbol("container", _gc.Containers[container]);
            _symbols.Push(symbol);
            string parentObjectName = parentSymbol.FullName();
            string objectName = symbol.FullName();
            _writer.WriteLine();
            _writer.WriteLine("Obmevel.Report.IContainer " + objectName + " = " + parentObjectName + ".AddContainer(" + FormatValue(EscapeString(container.Name)) + ");");
            if(container.Width.Type != WidthType.Max) {
                SaveWidth(objectName, container.Width);
            }

            if(container.Height.Type != HeightType.Auto) {
                SaveHeight(objectName, container.Height);
            }

            SaveAlignment(objectName + ".Alignment", container.Alignment, false);
            SaveBorders(objectName + ".Borders", container.Borders, false);
            SaveSpacings(objectName + ".Spacings", container.Spacings, false);
            SavePaddings(objectName + ".Paddings", container.Paddings, false);
            SaveBackground(objectName + ".Background", container.Background, false);
        }

        public override void Exit(Container container) {
            _symbols.Pop();
        }

        /// <summary>
        /// Conditions push their symbol and name the container through the collector's number,
        /// together with the Fit value.
        /// </summary>
        public override void Process(Condition condition) {
            Symbol parentSymbol = _symbols.Peek();
            Symbol symbol = new Symbol("condition", ++_indexes[31]);
            _symbols.Push(symbol);
            string parentObjectName = parentSymbol.FullName();
            string objectName = symbol.FullName();
            _writer.WriteLine();
            _writer.WriteLine("Obmevel.Report.ICondition " + objectName + " = " + parentObjectName + ".AddCondition(container" + _gc.Containers[condition.Container] + ", " + FormatValue(condition.Fit) + ");");
        }

        public override void Exit(Condition condition) {
            _symbols.Pop();
        }

        /// <summary>
        /// Stretchers push nothing; Clearance is written only when non-zero.
        /// </summary>
        public override void Process(Stretcher stretcher) {
            Symbol parentSymbol = _symbols.Peek();
            Symbol symbol = new Symbol("stretcher", ++_indexes[32]);
            string parentObjectName = parentSymbol.FullName();
            string objectName = symbol.FullName();
            _writer.WriteLine();
            _writer.WriteLine("Obmevel.Report.IStretcher " + objectName + " = " + parentObjectName + ".AddStretcher();");
            if(stretcher.Clearance != 0) {
                _writer.WriteLine(objectName + ".Clearance = " + FormatValue(stretcher.Clearance) + ";");
            }
        }

        /// <summary>
        /// Dummies are written as a call on the current parent and push nothing.
        /// </summary>
        public override void Process(Dummy dummy) {
            Symbol symbol = _symbols.Peek();
            string objectName = symbol.FullName();
            _writer.WriteLine();
            _writer.WriteLine(objectName + ".AddDummy();");
        }

        /// <summary>
        /// Page breaks are written as a call on the current parent and push nothing.
        /// </summary>
        public override void Process(PageBreak pageBreak) {
            Symbol symbol = _symbols.Peek();
            string objectName = symbol.FullName();
            _writer.WriteLine();
            _writer.WriteLine(objectName + ".AddPageBreak();");
        }

        /// <summary>
        /// The TOC variable is always named toc, and its levels toc_level1, toc_level2 in order;
        /// the level counter is local to this call.
        /// </summary>
        public override void Process(Obmevel.Report.TOC.TOC toc) {
            Symbol symbol = _symbols.Peek();
            string parentObjectName = symbol.FullName();
            string objectName = "toc";
            _writer.WriteLine();
            _writer.WriteLine("Obmevel.Report.TOC.ITOC " + objectName + " = " + parentObjectName + ".AddTOC();");
            int id = 1;
            foreach(Obmevel.Report.TOC.Level level in toc.Levels) {
                SaveTOCLevel(objectName, id++, level);
            }
        }

        /// <summary>
        /// Each level writes its style by number, its leader only when not Spaces, and its indents
        /// with create=false.
        /// </summary>
        private void SaveTOCLevel(string tocName, int id, Obmevel.Report.TOC.Level level) {
            string objectName = tocName + "_level" + id;
            _writer.WriteLine();
            _writer.WriteLine("Obmevel.Report.TOC.ILevel " + objectName + " = " + tocName + ".AddLevel();");
            _writer.WriteLine(objectName + ".Style = style" + _gc.Styles[level.Style] + ";");
            if(level.Leader != LeaderFormat.Spaces) {
                _writer.WriteLine(objectName + ".Leader = Obmevel.Report.LeaderFormat." + level.Leader.ToString() + ";");
            }

            SaveIndents(objectName + ".Indents", level.Indents, false);
        }

        /// <summary>
        /// The index variable is always named index; its alphabet is written first, then levels
        /// named index_level1, index_level2 in order.
        /// </summary>
        public override void Process(Obmevel.Report.Index.Index index) {
            Symbol symbol = _symbols.Peek();
            string parentObjectName = symbol.FullName();
            string objectName = "index";
            _writer.WriteLine();
            _writer.WriteLine("Obmevel.Report.Index.IIndex " + objectName + " = " + parentObjectName + ".AddIndex();");
            SaveIndexAlphabet(objectName, index.Alphabet);
            int id = 1;
            foreach(Obmevel.Report.Index.Level level in index.Levels) {
                SaveIndexLevel(objectName, id++, level);
            }
        }

        /// <summary>
        /// The alphabet is reached as a property; its alignment is written only when not Center.
        /// </summary>
        private void SaveIndexAlphabet(string indexName, Obmevel.Report.Index.IAlphabet alphabet) {
            string objectName = indexName + "_alphabet";
            _writer.WriteLine();
            _writer.WriteLine("Obmevel.Report.Index.IAlphabet " + objectName + " = " + indexName + ".Alphabet;");
            _writer.WriteLine(objectName + ".Style = style" + _gc.Styles[alphabet.Style] + ";");
            if(alphabet.Alignment != AlphabetAlignment.Center) {
                _writer.WriteLine(objectName + ".Alignment = Obmevel.Report.AlphabetAlignment." + alphabet.Alignment.ToString() + ";");
            }

            SaveIndents(objectName + ".Indents", alphabet.Indents, false);
        }

        /// <summary>
        /// Index levels write their style by number and indents with create=false.
        /// </summary>
        private void SaveIndexLevel(string indexName, int id, Obmevel.Report.Index.Level level) {
            string objectName = indexName + "_level" + id;
            _writer.WriteLine();
            _writer.WriteLine("Obmevel.Report.Index.ILevel " + objectName + " = " + indexName + ".AddLevel();");
            _writer.WriteLine(objectName + ".Style = style" + _gc.Styles[level.Style] + ";");
            SaveIndents(objectName + ".Indents", level.Indents, false);
        }

        /// <summary>
        /// Same rules as SaveTextAlignment but for ContentAlignment: with create=false the Left and
        /// Top defaults are left out, and with create=true a new object with both values is
        /// assigned.
        /// </summary>
        private void SaveAlignment(string objectName, ContentAlignment alignment, bool create) {
            if(create) {
                _writer.WriteLine(objectName + " = new Obmevel.Report.ContentAlignment(Obmevel.Report.Alignment." + alignment.Horizontal.ToString() + ", Obmevel.Report.Alignment." + alignment.Vertical.ToString() + ");");
            } else {
                if(alignment.Vertical == Obmevel.Report.Alignment.Top) {
                    if(alignment.Horizontal != Obmevel.Report.Alignment.Left) {
                        _writer.WriteLine(objectName + ".Horizontal = Obmevel.Report.Alignment." + alignment.Horizontal.ToString() + ";");
                    }
                } else {
                    if(alignment.Horizontal == Obmevel.Report.Alignment.Left) {
                        _writer.WriteLine(objectName + ".Vertical = Obmevel.Report.Alignment." + alignment.Vertical.ToString() + ";");
                    } else {
                        _writer.WriteLine(objectName + ".Horizontal = Obmevel.Report.Alignment." + alignment.Horizontal.ToString() + ";");
                        _writer.WriteLine(objectName + ".Vertical = Obmevel.Report.Alignment." + alignment.Vertical.ToString() + ";");
                    }
                }
            }
        }

        /// <summary>
        /// Chooses the most compact border form. When all four sides share one non-null pen, the
        /// corners are checked next; otherwise each side with a pen is written separately. Corners
        /// are written afterwards in every path except the shortest one.
        /// </summary>
        private void SaveBorders(string objectName, Borders borders, bool create) {
            if(borders.Left.Pen != null && borders.Left.Pen.Equals(borders.Right.Pen) && borders.Left.Pen.Equals(borders.Top.Pen) && borders.Left.Pen.Equals(borders.Bottom.Pen)) {
                Corners corners = borders.Corners;
                // Only when every corner uses the sides' pen with one common radius is the
                // two-argument constructor enough; that path returns, so no corner lines follow.
                if(borders.Left.Pen.Equals(corners.TopLeft.Pen)) {
                    if(corners.TopLeft.Radius == corners.TopRight.Radius && corners.TopLeft.Radius == corners.BottomLeft.Radius && corners.TopLeft.Radius == corners.BottomRight.Radius) {
                        if(corners.TopLeft.Pen.Equals(corners.TopRight.Pen) && corners.TopLeft.Pen.Equals(corners.BottomLeft.Pen) && corners.TopLeft.Pen.Equals(corners.BottomRight.Pen)) {
                            _writer.WriteLine(objectName + " = new Obmevel.Report.Borders(pen" + _gc.Pens[corners.TopLeft.Pen] + ", " + FormatValue(corners.TopLeft.Radius) + ");");
                            return;
                        }
                    }
                }

                // Same pen on all sides but differing corners: a new Borders for create=true, or
                // the All shortcut on the existing borders.
                if(create) {
                    _writer.WriteLine(objectName + " = new Obmevel.Report.Borders(pen" + _gc.Pens[borders.Left.Pen] + ");");
                } else {
                    _writer.WriteLine(objectName + ".All = new Obmevel.Report.Border(pen" + _gc.Pens[borders.Left.Pen] + ");");
                }
            } else {
                // Mixed sides: each non-null side pen is set on its own, and sides without a pen
                // write nothing.
                if(create) {
                    _writer.WriteLine(objectName + " = new Obmevel.Report.Borders();");
                }

                if(borders.Left.Pen != null) {
                    _writer.WriteLine(objectName + ".Left.Pen = pen" + _gc.Pens[borders.Left.Pen] + ";");
                }

                if(borders.Right.Pen != null) {
                    _writer.WriteLine(objectName + ".Right.Pen = pen" + _gc.Pens[borders.Right.Pen] + ";");
                }

                if(borders.Top.Pen != null) {
                    _writer.WriteLine(objectName + ".Top.Pen = pen" + _gc.Pens[borders.Top.Pen] + ";");
                }

                if(borders.Bottom.Pen != null) {
                    _writer.WriteLine(objectName + ".Bottom.Pen = pen" + _gc.Pens[borders.Bottom.Pen] + ";");
                }
            }

            SaveCorners(objectName + ".Corners", borders.Corners);
        }

        /// <summary>
        /// When all four corners share TopLeft's pen and radius, one All line covers them.
        /// Otherwise each corner with a pen is written, its radius only when non-zero; a corner
        /// without a pen writes nothing, whatever its radius.
        /// </summary>
        private void SaveCorners(string objectName, Corners corners) {
            if(corners.TopLeft.Pen != null) {
                if(corners.TopLeft.Radius == corners.TopRight.Radius && corners.TopLeft.Radius == corners.BottomLeft.Radius && corners.TopLeft.Radius == corners.BottomRight.Radius) {
                    if(corners.TopLeft.Pen.Equals(corners.TopRight.Pen) && corners.TopLeft.Pen.Equals(corners.BottomLeft.Pen) && corners.TopLeft.Pen.Equals(corners.BottomRight.Pen)) {
                        _writer.WriteLine(objectName + ".All = new Obmevel.Report.Corner(pen" + _gc.Pens[corners.TopLeft.Pen] + ", " + FormatValue(corners.TopLeft.Radius) + ");");
                        return;
                    }
                }
            }

            if(corners.TopLeft.Pen != null) {
                _writer.WriteLine(objectName + ".TopLeft.Pen = pen" + _gc.Pens[corners.TopLeft.Pen] + ";");
                if(corners.TopLeft.Radius != 0) {
                    _writer.WriteLine(objectName + ".TopLeft.Radius = " + FormatValue(corners.TopLeft.Radius) + ";");
                }
            }

            if(corners.TopRight.Pen != null) {
                _writer.WriteLine(objectName + ".TopRight.Pen = pen" + _gc.Pens[corners.TopRight.Pen] + ";");
                if(corners.TopRight.Radius != 0) {
                    _writer.WriteLine(objectName + ".TopRight.Radius = " + FormatValue(corners.TopRight.Radius) + ";");
                }
            }

            if(corners.BottomLeft.Pen != null) {
                _writer.WriteLine(objectName + ".BottomLeft.Pen = pen" + _gc.Pens[corners.BottomLeft.Pen] + ";");
                if(corners.BottomLeft.Radius != 0) {
                    _writer.WriteLine(objectName + ".BottomLeft.Radius = " + FormatValue(corners.BottomLeft.Radius) + ";");
                }
            }

            if(corners.BottomRight.Pen != null) {
                _writer.WriteLine(objectName + ".BottomRight.Pen = pen" + _gc.Pens[corners.BottomRight.Pen] + ";");
                if(corners.BottomRight.Radius != 0) {
                    _writer.WriteLine(objectName + ".BottomRight.Radius = " + FormatValue(corners.BottomRight.Radius) + ";");
                }
            }
        }

        /// <summary>
        /// With create=false, zero values are left out. Example: Left=Right=5 and Top=Bottom=2
        /// write .Horizontal = 5 and .Vertical = 2; all four equal to 3 write .All = 3; all zero
        /// write nothing. With create=true the one, two or four argument constructor is chosen by
        /// the same equalities.
        /// </summary>
        private void SaveSpacings(string objectName, Spacings spacings, bool create) {
            if(create) {
                if(spacings.Left == spacings.Right && spacings.Top == spacings.Bottom) {
                    if(spacings.Left == spacings.Top) {
                        _writer.WriteLine(objectName + " = new Obmevel.Report.Spacings(" + FormatValue(spacings.Left) + ");");
                    } else {
                        _writer.WriteLine(objectName + " = new Obmevel.Report.Spacings(" + FormatValue(spacings.Left) + ", " + FormatValue(spacings.Top) + ");");
                    }
                } else {
                    _writer.WriteLine(objectName + " = new Obmevel.Report.Spacings(" + FormatValue(spacings.Left) + ", " + FormatValue(spacings.Right) + ", " + FormatValue(spacings.Top) + ", " + FormatValue(spacings.Bottom) + ");");
                }
            } else {
                if(spacings.Left == spacings.Right && spacings.Top == spacings.Bottom) {
                    if(spacings.Left == spacings.Top) {
                        if(spacings.Left != 0) {
                            _writer.WriteLine(objectName + ".All = " + FormatValue(spacings.Left) + ";");
                        }
                    } else {
                        if(spacings.Left != 0) {
                            _writer.WriteLine(objectName + ".Horizontal = " + FormatValue(spacings.Left) + ";");
                        }

                        if(spacings.Top != 0) {
                            _writer.WriteLine(objectName + ".Vertical = " + FormatValue(spacings.Top) + ";");
                        }
                    }
                } else {
                    if(spacings.Left != 0) {
                        _writer.WriteLine(objectName + ".Left = " + FormatValue(spacings.Left) + ";");
                    }

                    if(spacings.Right != 0) {
                        _writer.WriteLine(objectName + ".Right = " + FormatValue(spacings.Right) + ";");
                    }

                    if(spacings.Top != 0) {
                        _writer.WriteLine(objectName + ".Top = " + FormatValue(spacings.Top) + ";");
                    }

                    if(spacings.Bottom != 0) {
                        _writer.WriteLine(objectName + ".Bottom = " + FormatValue(spacings.Bottom) + ";");
                    }
                }
            }
        }

        /// <summary>
        /// Left equal to Right writes one All line or the one-argument constructor; otherwise each
        /// side is written, or both go into the constructor.
        /// </summary>
        private void SaveHorizontalSpacings(string objectName, HorizontalSpacings spacings, bool create) {
            if(create) {
                if(spacings.Left == spacings.Right) {
                    _writer.WriteLine(objectName + " = new Obmevel.Report.HorizontalSpacings(" + FormatValue(spacings.Left) + ");");
                } else {
                    _writer.WriteLine(objectName + " = new Obmevel.Report.HorizontalSpacings(" + FormatValue(spacings.Left) + ", " + FormatValue(spacings.Right) + ");");
                }
            } else {
                if(spacings.Left == spacings.Right) {
                    if(spacings.Left != 0) {
                        _writer.WriteLine(objectName + ".All = " + FormatValue(spacings.Left) + ";");
                    }
                } else {
                    if(spacings.Left != 0) {
                        _writer.WriteLine(objectName + ".Left = " + FormatValue(spacings.Left) + ";");
                    }

                    if(spacings.Right != 0) {
                        _writer.WriteLine(objectName + ".Right = " + FormatValue(spacings.Right) + ";");
                    }
                }
            }
        }

        /// <summary>
        /// Without create, Top equal to Bottom writes a single All line when non-zero; otherwise
        /// each non-zero side is written alone.
        /// </summary>
        private void SaveVerticalSpacings(string objectName, VerticalSpacings spacings, bool create) {
            if(create) {
                if(spacings.Top == spacings.Bottom) {
                    _writer.WriteLine(objectName + " = new Obmevel.Report.HorizontalSpacings(" + FormatValue(spacings.Top) + ");");
                } else {
                    _writer.WriteLine(objectName + " = new Obmevel.Report.HorizontalSpacings(" + FormatValue(spacings.Top) + ", " + FormatValue(spacings.Bottom) + ");");
                }
            } else {
                if(spacings.Top == spacings.Bottom) {
                    if(spacings.Top != 0) {
                        _writer.WriteLine(objectName + ".All = " + FormatValue(spacings.Top) + ";");
                    }
                } else {
                    if(spacings.Top != 0) {
                        _writer.WriteLine(objectName + ".Top = " + FormatValue(spacings.Top) + ";");
                    }

                    if(spacings.Bottom != 0) {
                        _writer.WriteLine(objectName + ".Bottom = " + FormatValue(spacings.Bottom) + ";");
                    }
                }
            }
        }

        /// <summary>
        /// Paddings use the same rules as SaveSpacings: one, two or four constructor arguments, or
        /// All, Horizontal and Vertical, or single sides, with zeros left out.
        /// </summary>
        private void SavePaddings(string objectName, Paddings paddings, bool create) {
            if(create) {
                if(paddings.Left == paddings.Right && paddings.Top == paddings.Bottom) {
                    if(paddings.Left == paddings.Top) {
                        _writer.WriteLine(objectName + " = new Obmevel.Report.Paddings(" + FormatValue(paddings.Left) + ");");
                    } else {
                        _writer.WriteLine(objectName + " = new Obmevel.Report.Paddings(" + FormatValue(paddings.Left) + ", " + FormatValue(paddings.Top) + ");");
                    }
                } else {
                    _writer.WriteLine(objectName + " = new Obmevel.Report.Paddings(" + FormatValue(paddings.Left) + ", " + FormatValue(paddings.Right) + ", " + FormatValue(paddings.Top) + ", " + FormatValue(paddings.Bottom) + ");");
                }
            } else {
                if(paddings.Left == paddings.Right && paddings.Top == paddings.Bottom) {
                    if(paddings.Left == paddings.Top) {
                        if(paddings.Left != 0) {
                            _writer.WriteLine(objectName + ".All = " + FormatValue(paddings.Left) + ";");
                        }
                    } else {
                        if(paddings.Left != 0) {
                            _writer.WriteLine(objectName + ".Horizontal = " + FormatValue(paddings.Left) + ";");
                        }

                        if(paddings.Top != 0) {
                            _writer.WriteLine(objectName + ".Vertical = " + FormatValue(paddings.Top) + ";");
                        }
                    }
                } else {
                    if(paddings.Left != 0) {
                        _writer.WriteLine(objectName + ".Left = " + FormatValue(paddings.Left) + ";");
                    }

                    if(paddings.Right != 0) {
                        _writer.WriteLine(objectName + ".Right = " + FormatValue(paddings.Right) + ";");
                    }

                    if(paddings.Top != 0) {
                        _writer.WriteLine(objectName + ".Top = " + FormatValue(paddings.Top) + ";");
                    }

                    if(paddings.Bottom != 0) {
                        _writer.WriteLine(objectName + ".Bottom = " + FormatValue(paddings.Bottom) + ";");
                    }
                }
            }
        }

        /// <summary>
        /// Indents use the same rules as SaveSpacings, with the four-argument constructor taking
        /// Left, Right, Top, Bottom.
        /// </summary>
        private void SaveIndents(string objectName, Indents indents, bool create) {
            if(create) {
                if(indents.Left == indents.Right && indents.Top == indents.Bottom) {
                    if(indents.Left == indents.Top) {
                        _writer.WriteLine(objectName + " = new Obmevel.Report.Indents(" + FormatValue(indents.Left) + ");");
                    } else {
                        _writer.WriteLine(objectName + " = new Obmevel.Report.Indents(" + FormatValue(indents.Left) + ", " + FormatValue(indents.Top) + ");");
                    }
                } else {
                    _writer.WriteLine(objectName + " = new Obmevel.Report.Indents(" + FormatValue(indents.Left) + ", " + FormatValue(indents.Right) + ", " + FormatValue(indents.Top) + ", " + FormatValue(indents.Bottom) + ");");
                }
            } else {
                if(indents.Left == indents.Right && indents.Top == indents.Bottom) {
                    if(indents.Left == indents.Top) {
                        if(indents.Left != 0) {
                            _writer.WriteLine(objectName + ".All = " + FormatValue(indents.Left) + ";");
                        }
                    } else {
                        if(indents.Left != 0) {
                            _writer.WriteLine(objectName + ".Horizontal = " + FormatValue(indents.Left) + ";");
                        }

                        if(indents.Top != 0) {
                            _writer.WriteLine(objectName + ".Vertical = " + FormatValue(indents.Top) + ";");
                        }
                    }
                } else {
                    if(indents.Left != 0) {
                        _writer.WriteLine(objectName + ".Left = " + FormatValue(indents.Left) + ";");
                    }

                    if(indents.Right != 0) {
                        _writer.WriteLine(objectName + ".Right = " + FormatValue(indents.Right) + ";");
                    }

                    if(indents.Top != 0) {
                        _writer.WriteLine(objectName + ".Top = " + FormatValue(indents.Top) + ";");
                    }

                    if(indents.Bottom != 0) {
                        _writer.WriteLine(objectName + ".Bottom = " + FormatValue(indents.Bottom) + ";");
                    }
                }
            }
        }

        /// <summary>
        /// With create=true a new Background is always assigned, with its brush when set. Without
        /// create only a set brush is written.
        /// </summary>
        private void SaveBackground(string objectName, Background background, bool create) {
            if(create) {
                if(background.Brush != null) {
                    _writer.WriteLine(objectName + " = new Obmevel.Report.Background(brush" + _gc.Brushes[background.Brush] + ");");
                } else {
                    _writer.WriteLine(objectName + " = new Obmevel.Report.Background();");
                }
            } else {
                if(background.Brush != null) {
                    _writer.WriteLine(objectName + ".Brush = brush" + _gc.Brushes[background.Brush] + ";");
                }
            }
        }

        /// <summary>
        /// Writes the width kind; a RelativeWidth with a Constraint adds its minimum and maximum.
        /// Callers check the type against their default first, so most calls write non-default
        /// widths only.
        /// </summary>
        private void SaveWidth(string objectName, Width width) {
            switch(width.Type) {
                case WidthType.Fixed:
                    _writer.WriteLine(objectName + ".Width = new Obmevel.Report.FixedWidth(" + FormatValue(((FixedWidth)width).Value) + ");");
                    break;
                case WidthType.Relative:
                    RelativeWidth relWidth = (RelativeWidth)width;
                    if(relWidth.Constraint != null) {
                        _writer.WriteLine(objectName + ".Width = new Obmevel.Report.RelativeWidth(" + FormatValue(relWidth.Value) + ", " + FormatValue(relWidth.Constraint.Min) + ", " + FormatValue(relWidth.Constraint.Max) + ");");
                    } else {
                        _writer.WriteLine(objectName + ".Width = new Obmevel.Report.RelativeWidth(" + FormatValue(relWidth.Value) + ");");
                    }
                    break;
                case WidthType.Max:
                    _writer.WriteLine(objectName + ".Width = new Obmevel.Report.MaxWidth();");
                    break;
                case WidthType.Auto:
                    _writer.WriteLine(objectName + ".Width = new Obmevel.Report.AutoWidth();");
                    break;
            }
        }

        /// <summary>
        /// Same pattern as SaveWidth for heights: fixed and relative values with an optional
        /// constraint, or the Max and Auto kinds.
        /// </summary>
        private void SaveHeight(string objectName, Height height) {
            switch(height.Type) {
                case HeightType.Fixed:
                    _writer.WriteLine(objectName + ".Height = new Obmevel.Report.FixedHeight(" + FormatValue(((FixedHeight)height).Value) + ");");
                    break;
                case HeightType.Relative:
                    RelativeHeight relHeight = (RelativeHeight)height;
                    if(relHeight.Constraint != null) {
                        _writer.WriteLine(objectName + ".Height = new Obmevel.Report.RelativeHeight(" + FormatValue(relHeight.Value) + ", " + FormatValue(relHeight.Constraint.Min) + ", " + FormatValue(relHeight.Constraint.Max) + ");");
                    } else {
                        _writer.WriteLine(objectName + ".Height = new Obmevel.Report.RelativeHeight(" + FormatValue(relHeight.Value) + ");");
                    }
                    break;
                case HeightType.Max:
                    _writer.WriteLine(objectName + ".Height = new Obmevel.Report.MaxHeight();");
                    break;
                case HeightType.Auto:
                    _writer.WriteLine(objectName + ".Height = new Obmevel.Report.AutoHeight();");
                    break;
            }
        }

        /// <summary>
        /// Quotes a string already escaped by EscapeString; null becomes the bare literal null, so
        /// a null property survives as null in the generated code.
        /// </summary>
        private string FormatValue(string value) {
            if(value == null) {
                return "null";
            }

            return "\"" + value + "\"";
        }

        private string FormatValue(int value) {
            return value.ToString();
        }

        /// <summary>
        /// Whole values need no suffix, while fractional ones need F to be float literals: 3
        /// becomes 3, and 2.5 becomes 2.5F. Converter.NumberFormatInfo fixes the number format, so
        /// the decimal separator does not follow the current culture.
        /// </summary>
        private string FormatValue(float value) {
            if(value == (int)value) {
                return value.ToString(Converter.NumberFormatInfo);
            }

            return value.ToString(Converter.NumberFormatInfo) + "F";
        }

        /// <summary>
        /// Writes the C# keywords true and false directly.
        /// </summary>
        private string FormatValue(bool value) {
            if(value) {
                return "true";
            }

            return "false";
        }

        /// <summary>
        /// Wraps both coordinates in a Point constructor expression.
        /// </summary>
        private string FormatValue(Obmevel.Graphics.Point value) {
            return "new Obmevel.Graphics.Point(" + FormatValue(value.X) + ", " + FormatValue(value.Y) + ")";
        }

        /// <summary>
        /// Only year through second are written, so fractions of a second are not carried into the
        /// generated code.
        /// </summary>
        private string FormatValue(DateTime value) {
            return "new DateTime(" + FormatValue(value.Year) + ", " + FormatValue(value.Month) + ", " + FormatValue(value.Day) + ", " + FormatValue(value.Hour) + ", " + FormatValue(value.Minute) + ", " + FormatValue(value.Second) + ")";
        }

        /// <summary>
        /// Opaque colours omit alpha: alpha 255 with channels 10, 20, 30 gives "10, 20, 30", while
        /// alpha 128 gives "128, 10, 20, 30", matching the three- and four-argument Color
        /// constructors.
        /// </summary>
        private string FormatColor(Obmevel.Graphics.Color color) {
            if(color.A == 255) {
                return color.R.ToString() + ", " + color.G + ", " + color.B;
            } else {
                return color.A.ToString() + ", " + color.R + ", " + color.G + ", " + color.B;
            }
        }

        /// <summary>
        /// Writes the bare coordinate pair for use inside a constructor written by the caller.
        /// </summary>
        private string FormatPoint(Obmevel.Graphics.Point point) {
            return FormatValue(point.X) + ", " + FormatValue(point.Y);
        }

        /// <summary>
        /// index counts down from the array length, so a comma follows every point but the last:
        /// with three points the checks see 3 and 2 (comma) then 1 (no comma). An empty array gives
        /// the braces with no points.
        /// </summary>
        private string FormatPoints(Obmevel.Graphics.Point[] points) {
            string result = "new Obmevel.Graphics.Point[] { ";
            int index = points.Length;
            foreach(Obmevel.Graphics.Point point in points) {
                result += "new Obmevel.Graphics.Point(" + FormatPoint(point) + ")";
                if(index-- > 1) {
                    result += ", ";
                }
            }

            result += " }";
            return result;
        }

        /// <summary>
        /// Writes X, Y, width and height in constructor order.
        /// </summary>
        private string FormatRectangle(Obmevel.Graphics.Rectangle rectangle) {
            return FormatValue(rectangle.X) + ", " + FormatValue(rectangle.Y) + ", " + FormatValue(rectangle.Width) + ", " + FormatValue(rectangle.Height);
        }

        /// <summary>
        /// Writes the six matrix values in the order M11, M12, M21, M22, OffsetX, OffsetY expected
        /// by the Matrix constructor.
        /// </summary>
        private string FormatMatrix(Obmevel.Graphics.Matrix matrix) {
            return FormatValue(matrix.M11) + ", " + FormatValue(matrix.M12) + ", " + FormatValue(matrix.M21) + ", " + FormatValue(matrix.M22) + ", " + FormatValue(matrix.OffsetX) + ", " + FormatValue(matrix.OffsetY);
        }

        /// <summary>
        /// Regular fonts get name and size only. Otherwise each set style flag is appended with " |
        /// ", so a bold italic font gives name, size, Obmevel.Graphics.FontStyle.Bold |
        /// Obmevel.Graphics.FontStyle.Italic.
        /// </summary>
        private string FormatFont(Obmevel.Graphics.Font font) {
            string result = FormatValue(font.Name) + ", " + FormatValue(font.Size);
            if(font.Style == FontStyle.Regular) {
                return result;
            } else {
                result += ", ";
                string separator = "";
                if(font.Bold) {
                    result += separator + "Obmevel.Graphics.FontStyle.Bold";
                    separator = " | ";
                }

                if(font.Italic) {
                    result += separator + "Obmevel.Graphics.FontStyle.Italic";
                    separator = " | ";
                }

                if(font.Strikeout) {
                    result += separator + "Obmevel.Graphics.FontStyle.Strikeout";
                    separator = " | ";
                }

                if(font.DoubleStrikeout) {
                    result += separator + "Obmevel.Graphics.FontStyle.DoubleStrikeout";
                    separator = " | ";
                }

                if(font.Underline) {
                    result += separator + "Obmevel.Graphics.FontStyle.Underline";
                    separator = " | ";
                }

                if(font.DoubleUnderline) {
                    result += separator + "Obmevel.Graphics.FontStyle.DoubleUnderline";
                }

                return result;
            }
        }

        /// <summary>
        /// Makes text safe inside a C# string literal by escaping tab, carriage return, line feed,
        /// backslash and both quote characters. Null passes through unchanged, so FormatValue
        /// writes null. Example: a"b becomes a\"b, which FormatValue then wraps in quotes.
        /// </summary>
        private string EscapeString(string text) {
            if(text == null) {
                return null;
            }

            CharBuffer buffer = new CharBuffer(50);
            foreach(char ch in text) {
                switch(ch) {
                    case '\t':
                        buffer.Add('\\');
                        buffer.Add('t');
                        continue;
                    case '\r':
                        buffer.Add('\\');
                        buffer.Add('r');
                        continue;
                    case '\n':
                        buffer.Add('\\');
                        buffer.Add('n');
                        continue;
                    case '\\':
                        buffer.Add('\\');
                        buffer.Add('\\');
                        continue;
                    case '\'':
                        buffer.Add('\\');
                        buffer.Add('\'');
                        continue;
                    case '"':
                        buffer.Add('\\');
                        buffer.Add('"');
                        continue;
                }

                buffer.Add(ch);
            }

            return buffer.ToString();
        }

        /// <summary>
        /// Names one generated variable as a base name plus a numeric id. Instances also serve as
        /// counters: a parent's Content array holds Symbols whose Id is incremented once per child
        /// of that kind.
        /// </summary>
        private class Symbol {
            protected string _name;
            protected int _id;

            public Symbol(string name, int id) {
                _name = name;
                _id = id;
            }

            public string Name {
                get {
                    return _name;
                }
            }

            public int Id {
                get {
                    return _id;
                }
                set {
                    _id = value;
                }
            }

            /// <summary>
            /// An id of -1 means no suffix: a Symbol named header with id -1 gives header, and one
            /// named row with id 3 gives row3.
            /// </summary>
            public string FullName() {
                if(_id == -1) {
                    return _name;
                } else {
                    return _name + _id;
                }
            }
        }

        /// <summary>
        /// A Symbol that also owns counters for its child kinds. The Process methods reach them by
        /// fixed index, so the array built when the parent is pushed decides which index each child
        /// kind uses.
        /// </summary>
        private class ContentSymbol: Symbol {
            private Symbol[] _content;

            public ContentSymbol(string name, int id, Symbol[] content) : base(name, id) {
                _content = content;
            }

            public Symbol[] Content {
                get {
                    return _content;
                }
            }
        }
    }
}
