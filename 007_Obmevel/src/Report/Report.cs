/*
 * Holds a report model (sections, bookmarks, styles, document info and preferences) and turns it
 * into output: XML through Reader and Writer, PDF, XPS or LEAF documents, print calls, or
 * standalone page objects. Each Publish, Print and Generate call first runs Measure, which lays
 * the sections out into a cached Projection of pages. AddSection, Remove and Clear discard that
 * cache, so the next output lays the report out again. Publish copies info and preference fields
 * into a format-specific Document, adds one output page per projected page, and draws each
 * projected page onto its counterpart. It resolves bookmarks either from "Page:" references or
 * from element ids in the shared id table. The private Page class lets callers print or publish
 * one projected page by itself, reusing the owning report's info, preferences and TrueType font
 * manager.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Xml;
using Obmevel;
using Obmevel.Graphics;
using Obmevel.Utils;

using Obmevel.Report.Projection;
using Obmevel.Report.Bookmarks;
using Obmevel.Report.Data;
using Obmevel.Report.IO;
using Obmevel.Report.Preferences;
using Obmevel.Report.Section;
using Obmevel.Report.Text;
using SectionCollection = Obmevel.Report.Section.SectionCollection;

namespace Obmevel.Report {

    /// <summary>
    /// Report writer component.
    /// </summary>
    public class Report {

        /// <summary>
        /// Created as Info in the constructor and never replaced, which is what lets Publish and
        /// Page.Publish cast it back to Info to read its Properties.
        /// </summary>
        private readonly IInfo _info;

        private readonly IDelegates _delegates;
        
        /// <summary>
        /// Maps element ids to elements. Find falls back to it after checking section ids, and
        /// every bookmark whose reference lacks the "Page:" prefix is resolved through it; other
        /// classes reach it through Ids.
        /// </summary>
        private readonly Dictionary<string, Element> _ids;

        /// <summary>
        /// Cached layout result, where null means not yet measured or invalidated. Measure fills
        /// it, and the Publish, Print and Generate paths then read the field directly rather than
        /// using Measure's return value.
        /// </summary>
        private Projection.Projection _projection = null;
        
        /// <summary>
        /// The index dictionaries and the lists below come in pairs per resource kind (fonts,
        /// brushes, pens, images). This class only allocates them and hands them out through
        /// internal properties, so their contents are managed by the callers of those properties.
        /// </summary>
        private readonly Dictionary<Font, int> _fontIndexes;

        private readonly Dictionary<Brush, int> _brushIndexes;

        private readonly Dictionary<Pen, int> _penIndexes;

        private readonly Dictionary<Obmevel.Graphics.Image, int> _imageIndexes;

        /// <summary>
        /// This and the hyperlink table are not readonly and have no accessor here, unlike the
        /// resource tables above; the constructor only allocates them.
        /// </summary>
        private Dictionary<Style, int> _styleIndexes;

        private Dictionary<Hyperlink, int> _hyperlinkIndexes;

        private readonly List<Font> _fonts;

        private readonly List<Brush> _brushes;

        private readonly List<Pen> _pens;

        private readonly List<Obmevel.Graphics.Image> _images;

        /// <summary>
        /// Extension factories keyed by id. RegisterExtensionFactory adds or replaces an entry,
        /// UnregisterExtensionFactory removes one, and GetExtensionFactory looks one up, returning
        /// null when the id is absent.
        /// </summary>
        private readonly Dictionary<string, IExtensionFactory> _factories;

        /// <summary>
        /// Null until HTMLReader is first read, then built with a back reference to this report and
        /// reused for the report's lifetime.
        /// </summary>
        private Readers.HTML.TextReader _htmlReader;

        /// <summary>
        /// Built lazily by RTFReader in the same way as the HTML reader, with a back reference to
        /// this report.
        /// </summary>
        private Readers.RTF.TextReader _rtfReader;

        /// <summary>
        /// Created on first FontManager access. It is separate from the TrueType manager below,
        /// which the constructor builds eagerly.
        /// </summary>
        private FontManager _fm;

        /// <summary>
        /// One TrueType font manager is shared by all layout and output. Measure hands it to each
        /// Graphics it creates, and every PDF, XPS and LEAF Document receives this same instance,
        /// including those built by the Page adapter.
        /// </summary>
        private readonly TTF.FontManager _ttfm;

        /// <summary>
        /// Report writer component constructor.
        /// </summary>
        public Report() {
            // Every collection is allocated here. After construction only the projection cache,
            // the lazily built readers and font manager, and the Callback, DataProvider and
            // DataContext properties are still null; the caller sets those three properties.
            this._delegates = new Delegates();
            this._info = new Info();
            this.Preferences = new Preferences.Preferences();
            this.Bookmarks = new List<Bookmark>();
            this.Sections = new SectionCollection();
            // The 100 and 5 passed to these dictionaries are initial capacities only; the
            // collections grow past them as entries are added.
            this._ids = new Dictionary<string, Element>(100);
            this.Styles = new Dictionary<string, Style>();
            this._fontIndexes = new Dictionary<Font, int>(100);
            this._brushIndexes = new Dictionary<Brush, int>(100);
            this._penIndexes = new Dictionary<Pen, int>(100);
            this._imageIndexes = new Dictionary<Obmevel.Graphics.Image, int>(100);
            this._styleIndexes = new Dictionary<Style, int>(100);
            this._hyperlinkIndexes = new Dictionary<Hyperlink, int>(100);
            this._fonts = new List<Font>();
            this._brushes = new List<Brush>();
            this._pens = new List<Pen>();
            this._images = new List<Obmevel.Graphics.Image>();
            this._factories = new Dictionary<string, IExtensionFactory>(5);
            this._ttfm = new TTF.FontManager();
        }

        /// <summary>
        /// Gets the document information.
        /// </summary>
        public IInfo Info {
            get { return this._info; }
        }

        /// <summary>
        /// Gets or sets the callback.
        /// </summary>
        public ICallback Callback { get; set; }

        /// <summary>
        /// Gets the delegates.
        /// </summary>
        public IDelegates Delegates {
            get { return this._delegates; }
        }

        /// <summary>
        /// Gets or sets a data provider.
        /// </summary>
        public IDataProvider DataProvider { get; set; }

        /// <summary>
        /// Gets or sets a data context.
        /// </summary>
        public IDataContext DataContext { get; set; }

        /// <summary>
        /// Gets the report preferences.
        /// </summary>
        public IPreferences Preferences { get; private set; }

        /// <summary>
        /// Gets report styles.
        /// </summary>
        public Dictionary<string, Style> Styles { get; private set; }

        /// <summary>
        /// Internal use only.
        /// </summary>
        internal Dictionary<Font, int> FontIndexes {
            // Returns the live dictionary, not a copy, so entries added by one caller are visible
            // to every other user of the report's resource tables.
            get { return this._fontIndexes; }
        }

        /// <summary>
        /// Internal use only.
        /// </summary>
        internal Dictionary<Brush, int> BrushIndexes {
            get { return this._brushIndexes; }
        }

        /// <summary>
        /// Internal use only.
        /// </summary>
        internal Dictionary<Pen, int> PenIndexes {
            get { return this._penIndexes; }
        }

        /// <summary>
        /// Internal use only.
        /// </summary>
        internal Dictionary<Obmevel.Graphics.Image, int> ImageIndexes {
            get { return this._imageIndexes; }
        }

        /// <summary>
        /// Internal use only.
        /// </summary>
        internal List<Font> Fonts {
            // Live list, paired with FontIndexes; the same holds for the brush, pen and image
            // lists below.
            get { return this._fonts; }
        }

        /// <summary>
        /// Internal use only.
        /// </summary>
        internal List<Brush> Brushes {
            get { return this._brushes; }
        }

        /// <summary>
        /// Internal use only.
        /// </summary>
        internal List<Pen> Pens {
            get { return this._pens; }
        }

        /// <summary>
        /// Internal use only.
        /// </summary>
        internal List<Obmevel.Graphics.Image> Images {
            get { return this._images; }
        }

        /// <summary>
        /// Internal use only.
        /// </summary>
        internal Readers.HTML.TextReader HTMLReader {
            get {
                // The null check makes creation lazy: the reader is built on first access, and
                // later accesses return the same instance.
                if (this._htmlReader == null) {
                    this._htmlReader = new Readers.HTML.TextReader(this);
                }
                return this._htmlReader; 
            }
        }

        /// <summary>
        /// Internal use only.
        /// </summary>
        internal Readers.RTF.TextReader RTFReader {
            get {
                // Same lazy pattern as HTMLReader; the RTF reader also receives this report.
                if (this._rtfReader == null) {
                    this._rtfReader = new Readers.RTF.TextReader(this);
                }
                return this._rtfReader; 
            } 
        }

        /// <summary>
        /// Internal use only.
        /// </summary>
        internal FontManager FontManager {
            get {
                // Built on first access and kept afterwards. It takes no report reference, unlike
                // the text readers.
                if (this._fm == null) {
                    this._fm = new FontManager();
                }
                return this._fm;
            }
        }

        /// <summary>
        /// Internal use only.
        /// </summary>
        internal TTF.FontManager TrueTypeFontManager {
            get { return this._ttfm; }
        }

        /// <summary>
        /// Internal use only.
        /// </summary>
        internal SectionCollection Sections { get; private set; }

        /// <summary>
        /// Gets the section with given index.
        /// </summary>
        /// <param name="index">Index of the section.</param>
        /// <returns>Section with given index.</returns>
        public ISection GetSection(int index) {
            // Indexes the internal SectionCollection directly, so index 0 is the first section in
            // that collection.
            return this.Sections[index];
        }

        /// <summary>
        /// Internal use only.
        /// </summary>
        internal List<Bookmark> Bookmarks { get; private set; }

        /// <summary>
        /// Registers an extension factory.
        /// </summary>
        /// <param name="id">Extension ID.</param>
        /// <param name="factory">Extension factory object.</param>
        public void RegisterExtensionFactory(string id, IExtensionFactory factory) {
            // A null or empty id is rejected with ArgumentException. An empty-string key can
            // therefore never be registered, and GetExtensionFactory with an empty id always
            // returns null.
            if (String.IsNullOrEmpty(id)) {
                throw new ArgumentException("id");
            }
            if (factory == null) {
                throw new ArgumentNullException("factory");
            }
            // Registering an id that already exists replaces the earlier factory instead of
            // throwing, so the last registration wins. For example, registering A and then B under
            // the same id leaves B.
            if (!this._factories.ContainsKey(id)) {
                this._factories.Add(id, factory);
            }
            else {
                this._factories[id] = factory;
            }
        }

        /// <summary>
        /// Unregisters an extension factory.
        /// </summary>
        /// <param name="id">Extension ID.</param>
        public void UnregisterExtensionFactory(string id) {
            // Uses the same id check as registration. An id that is not registered is silently
            // ignored.
            if (String.IsNullOrEmpty(id)) {
                throw new ArgumentException("id");
            }
            if (this._factories.ContainsKey(id)) {
                this._factories.Remove(id);
            }
        }

        /// <summary>
        /// Internal use only.
        /// </summary>
        internal IExtensionFactory GetExtensionFactory(string id) {
            // Unlike the public methods, this does not validate id. A null id makes the Dictionary
            // lookup throw ArgumentNullException, while an unknown id returns null for the caller
            // to handle.
            if (this._factories.ContainsKey(id)) {
                return this._factories[id];
            }
            return null;
        }

        /// <summary>
        /// Adds a bookmark.
        /// </summary>
        /// <param name="reference">Document reference.</param>
        /// <param name="caption">Bookmark caption.</param>
        /// <param name="opened">Initial state.</param>
        /// <returns>The new Bookmark object.</returns>
        public IBookmark AddBookmark(string reference, string caption, bool opened) {
            // Both strings are required. The reference is stored as given and interpreted only at
            // publish time: a "Page:" prefix selects a page position, and anything else is treated
            // as an element id.
            if (String.IsNullOrEmpty(reference)) {
                throw new ArgumentException("reference");
            }
            if (String.IsNullOrEmpty(caption)) {
                throw new ArgumentException("caption");
            }
            // The bookmark goes into the top-level list only. Nested entries live in each
            // bookmark's Content and are walked by the Build*Bookmarks helpers during Publish.
            // Adding a bookmark does not reset the cached projection.
            Bookmark bookmark = new Bookmark(reference, caption, opened);
            this.Bookmarks.Add(bookmark);
            return bookmark;
        }

        /// <summary>
        /// Adds a new section.
        /// </summary>
        /// <returns>The new Section object.</returns>
        public ISection AddSection() {
            // The section gets a back reference to this report. Dropping _projection forces the
            // next output call to lay out every section again, including the new one.
            Section.Section section = new Section.Section(this);
            this.Sections.Add(section);
            this._projection = null;
            return section;
        }

        /// <summary>
        /// Clears report sections.
        /// </summary>
        public void Clear() {
            // Only the sections and the projection cache are reset. Bookmarks, styles, info, the
            // id table and the resource tables keep their contents.
            this.Sections.Clear();
            this._projection = null;
        }

        /// <summary>
        /// Removes a section.
        /// </summary>
        /// <param name="section">Section to remove.</param>
        public void Remove(ISection section) {
            // The argument is cast to the concrete Section.Section, so an ISection from another
            // implementation throws InvalidCastException. A null argument passes the cast and is
            // handed to the collection.
            this.Sections.Remove((Section.Section)section);
            this._projection = null;
        }

        /// <summary>
        /// Internal use only.
        /// </summary>
        internal Dictionary<string, Element> Ids {
            get { return this._ids; }
        }

        /// <summary>
        /// Finds element in report.
        /// </summary>
        /// <param name="id">Element ID.</param>
        /// <returns>Element with given ID.</returns>
        public IElement Find(string id) {
            // A null or empty id returns null at once, before any lookup.
            if (String.IsNullOrEmpty(id)) {
                return (null);
            }
            IElement element;
            // Section ids are searched first, in collection order, and the first matching section
            // wins. A section whose id equals an element id in the table therefore hides that
            // element.
            foreach (var section in this.Sections) {
                if (section.Id == id) {
                    return (section);
                }
            }
            // Falls back to the id table. An id found in neither place returns null rather than
            // throwing.
            if (this._ids.ContainsKey(id)) {
                element = this._ids[id];
                return (element);
            }
            return (null);
        }

        /// <summary>
        /// Internal use only.
        /// </summary>
        internal Projection.Projection Measure() {
            // The projection is built once and then reused by every later Publish, Print and
            // Generate call until a section is added (also by Load), removed or cleared, which
            // drops it.
            if (this._projection == null) {
                // Builds a fresh projection. Each section measures into its own projection
                // section, using a new Graphics over the shared TrueType manager.
                this._projection = new Projection.Projection();
                foreach (var section in this.Sections) {
                    section.Measure(this._projection.AddSection(), new Graphics.Graphics(this._ttfm));
                }
                // Called once, after every section has been measured, not once per section.
                this._projection.Update();
            }
            // With no sections the projection is still created and updated, but it is empty, so
            // later outputs produce no pages.
            return (this._projection);
        }

        /// <summary>
        /// Loads the report from XML file.
        /// </summary>
        /// <param name="fileName">File name.</param>
        public void Load(string fileName) {
            // A null or empty name throws before any file is opened.
            if (String.IsNullOrEmpty(fileName)) {
                throw new ArgumentException("fileName");
            }
            // This overload owns the reader it opens and closes it once loading returns.
            var reader = new XmlTextReader(fileName);
            this.Load(reader);
            reader.Close();
        }

        /// <summary>
        /// Loads the report from stream.
        /// </summary>
        /// <param name="stream">Stream.</param>
        public void Load(Stream stream) {
            if (stream == null) {
                throw new ArgumentNullException("stream");
            }
            // The Stream and TextReader overloads wrap their input but do not close it, so the
            // input's lifetime stays with the caller.
            var reader = new XmlTextReader(stream);
            this.Load(reader);
        }

        /// <summary>
        /// Loads the report from TextReader object.
        /// </summary>
        /// <param name="reader">TextReader object.</param>
        public void Load(TextReader reader) {
            if (reader == null) {
                throw new ArgumentNullException("reader");
            }
            // Every wrapper overload funnels into Load(XmlTextReader), which holds the actual
            // loading step.
            var xmlReader = new XmlTextReader(reader);
            this.Load(xmlReader);
        }

        /// <summary>
        /// Loads the report from XmlTextReader object.
        /// </summary>
        /// <param name="reader">XmlTextReader object.</param>
        public void Load(XmlTextReader reader) {
            if (reader == null) {
                throw new ArgumentNullException("reader");
            }
            // Clearing XmlResolver stops the reader from fetching external resources, such as DTDs
            // or entities, that the XML refers to.
            reader.XmlResolver = null;
            // Reader receives this report and fills it from the XML. A new Reader is created per
            // call, so no parse state carries over between loads.
            var reportReader = new Reader(this);
            reportReader.Read(reader);
        }

        /// <summary>
        /// Saves the report into XML file.
        /// </summary>
        /// <param name="fileName">File name.</param>
        public void Save(string fileName) {
            if (String.IsNullOrEmpty(fileName)) {
                throw new ArgumentException("fileName");
            }
            // Passing a null encoding selects the XmlTextWriter default, which is UTF-8 output.
            var writer = new XmlTextWriter(fileName, (System.Text.Encoding)null);
            this.Save(writer);
            // Closing this writer also closes the file it created. The Stream and TextWriter
            // overloads leave their targets open for the caller.
            writer.Close();
        }

        /// <summary>
        /// Saves the report into stream.
        /// </summary>
        /// <param name="stream">Stream.</param>
        public void Save(Stream stream) {
            if (stream == null) {
                throw new ArgumentNullException("stream");
            }
            var writer = new XmlTextWriter(stream, (System.Text.Encoding)null);
            this.Save(writer);
        }

        /// <summary>
        /// Saves the report into TextWriter object.
        /// </summary>
        /// <param name="writer">TextWriter object.</param>
        public void Save(TextWriter writer) {
            if (writer == null) {
                throw new ArgumentNullException("writer");
            }
            // The TextWriter is wrapped but not closed; only the file-name overload closes what it
            // opens.
            var xmlWriter = new XmlTextWriter(writer);
            this.Save(xmlWriter);
        }

        /// <summary>
        /// Saves the report into XmlTextWriter object.
        /// </summary>
        /// <param name="writer">XmlTextWriter object.</param>
        public void Save(XmlTextWriter writer) {
            if (writer == null) {
                throw new ArgumentNullException("writer");
            }
            // A new Writer is created for each save and given this report; all serialization
            // happens inside Writer.Write.
            var reportWriter = new Writer(this);
            reportWriter.Write(writer);
        }

        /// <summary>
        /// Publish report.
        /// </summary>
        /// <param name="fileName">Output file name.</param>
        /// <param name="format">Output file format.</param>
        public void Publish(string fileName, FileFormat format) {
            if (String.IsNullOrEmpty(fileName)) {
                throw new ArgumentException("fileName");
            }
            // FileMode.Create overwrites an existing file of the same name. The file is closed
            // after the stream overload returns.
            var stream = new FileStream(fileName, FileMode.Create);
            this.Publish(stream, format);
            stream.Close();
        }

        /// <summary>
        /// Publish report.
        /// </summary>
        /// <param name="stream">Output stream.</param>
        /// <param name="format">Output file format.</param>
        public void Publish(Stream stream, FileFormat format) {
            // Checked before the format switch, so a null stream throws even for a format that
            // would write nothing.
            if (stream == null) {
                throw new ArgumentNullException("stream");
            }
            // Only PDF, XPS and LEAF are handled. Any other FileFormat value matches no case and
            // writes nothing to the stream.
            switch (format) {
                case FileFormat.PDF: {
                        // Every PDF setting below is read from Info and Preferences at call time,
                        // so changes made after this call do not affect the generated document.
                        var pdfDoc = new PDF.Document(this._ttfm);
                        // AllowToEmbedRestrictedFonts is a general preference, copied the same way
                        // into PDF, XPS and LEAF documents, including single-page ones.
                        pdfDoc.AllowToEmbedRestrictedFonts = this.Preferences.AllowToEmbedRestrictedFonts;
                        pdfDoc.Info.Title = this._info.Title;
                        pdfDoc.Info.Subject = this._info.Subject;
                        pdfDoc.Info.Keywords = this._info.Keywords;
                        // The PDF author is taken from one of three info fields, chosen by
                        // preference. An AuthorType value outside these cases leaves Author unset
                        // here.
                        switch (this.Preferences.PDF.Info.AuthorType) {
                            case Obmevel.Report.Preferences.PDF.AuthorType.Author:
                                pdfDoc.Info.Author = this._info.Author;
                                break;
                            case Obmevel.Report.Preferences.PDF.AuthorType.Company:
                                pdfDoc.Info.Author = this._info.Company;
                                break;
                            case Obmevel.Report.Preferences.PDF.AuthorType.Manager:
                                pdfDoc.Info.Author = this._info.Manager;
                                break;
                        }
                        // Creator is copied only when ShowCreator is on; otherwise this method
                        // does not set it.
                        if (this.Preferences.PDF.Info.ShowCreator) {
                            pdfDoc.Info.Creator = this._info.Creator;
                        }
                        pdfDoc.Info.Created = this._info.Created;
                        pdfDoc.Info.Modified = this._info.Modified;
                        // The cast to Info holds because _info is always created as Info in the
                        // constructor. Custom properties are copied in enumeration order.
                        foreach (var property in ((Info)this._info).Properties) {
                            pdfDoc.Info.AddProperty(property.Key, property.Value);
                        }
                        // Maps the preference enum onto the PDF library's own ColorSpace enum one
                        // to one. An unmatched value leaves the color space unset here.
                        switch (this.Preferences.PDF.ColorSpace) {
                            case Obmevel.Report.Preferences.PDF.ColorSpace.Gray:
                                pdfDoc.ColorSpace = PDF.ColorSpace.Gray;
                                break;
                            case Obmevel.Report.Preferences.PDF.ColorSpace.RGB:
                                pdfDoc.ColorSpace = PDF.ColorSpace.RGB;
                                break;
                            case Obmevel.Report.Preferences.PDF.ColorSpace.CMYK:
                                pdfDoc.ColorSpace = PDF.ColorSpace.CMYK;
                                break;
                        }
                        // The owner and user passwords and the four permission flags are copied
                        // unconditionally; how empty passwords are handled is left to
                        // PDF.Document.
                        pdfDoc.Owner = this.Preferences.PDF.Encryptor.Password.Owner;
                        pdfDoc.User = this.Preferences.PDF.Encryptor.Password.User;
                        pdfDoc.Permissions.Add = this.Preferences.PDF.Encryptor.Permissions.Add;
                        pdfDoc.Permissions.Copy = this.Preferences.PDF.Encryptor.Permissions.Copy;
                        pdfDoc.Permissions.Modify = this.Preferences.PDF.Encryptor.Permissions.Modify;
                        pdfDoc.Permissions.Print = this.Preferences.PDF.Encryptor.Permissions.Print;
                        // Viewer preferences are copied flag by flag, six in all.
                        pdfDoc.ViewerPreferences.HideToolbar = this.Preferences.PDF.Viewer.HideToolbar;
                        pdfDoc.ViewerPreferences.HideMenubar = this.Preferences.PDF.Viewer.HideMenubar;
                        pdfDoc.ViewerPreferences.HideWindowUI = this.Preferences.PDF.Viewer.HideWindowUI;
                        pdfDoc.ViewerPreferences.FitWindow = this.Preferences.PDF.Viewer.FitWindow;
                        pdfDoc.ViewerPreferences.CenterWindow = this.Preferences.PDF.Viewer.CenterWindow;
                        pdfDoc.ViewerPreferences.DisplayDocTitle = this.Preferences.PDF.Viewer.DisplayDocTitle;
                        // Measure fills _projection, which the loops below read directly. Without
                        // this call the field would be null on a fresh or invalidated report.
                        this.Measure();
                        // All pages are created first, in section order and then page order. The
                        // drawing loop then looks each page up by page.AbsoluteIndex, which relies
                        // on that index matching this creation order.
                        foreach (var section in this._projection.Sections) {
                            foreach (var page in section.Pages) {
                                pdfDoc.AddPage(page.Width, page.Height);
                            }
                        }
                        foreach (var section in this._projection.Sections) {
                            foreach (var page in section.Pages) {
                                var pdfPage = pdfDoc.Pages[page.AbsoluteIndex];
                                // Each projected page draws onto the graphics of its own output
                                // page, and Flush runs right after each page is drawn.
                                page.Draw(pdfPage.Graphics);
                                pdfPage.Graphics.Flush();
                            }
                        }
                        // With no bookmarks the display mode is left untouched; otherwise it is
                        // switched to DisplayMode.Bookmarks. Only the PDF path has this check,
                        // while XPS and LEAF simply loop over an empty list.
                        if (this.Bookmarks.Count > 0) {
                            pdfDoc.DisplayMode = PDF.DisplayMode.Bookmarks;
                            foreach (Bookmark reportBookmark in this.Bookmarks) {
                                // A "Page:" reference names a position directly. Substring(5)
                                // drops that five-character prefix, and Converter.Split cuts the
                                // rest into parts. One part is a page number, two parts are page
                                // and Y, and three parts are page, X and Y. Any other count keeps
                                // the defaults of page 1 at 0, 0.
                                if (reportBookmark.Reference.StartsWith("Page:")) {
                                    string[] parts = Converter.Split(reportBookmark.Reference.Substring(5));
                                    // Page
                                    int pageNo = 1;
                                    // X (Points)
                                    float x = 0f;
                                    // Y (Points)
                                    float y = 0f;
                                    switch (parts.Length) {
                                        case 1:
                                            pageNo = Converter.ToInt(parts[0]); break;
                                        case 2:
                                            pageNo = Converter.ToInt(parts[0]);
                                            y = Converter.ToPoints(parts[1]);
                                            break;
                                        case 3:
                                            pageNo = Converter.ToInt(parts[0]);
                                            x = Converter.ToPoints(parts[1]);
                                            y = Converter.ToPoints(parts[2]);
                                            break;
                                    }
                                    // Page numbers in references are 1-based and are converted
                                    // here to a 0-based index, so "Page:1" targets the first
                                    // output page and "Page:3" the third. The bookmark's children
                                    // are then added beneath it recursively.
                                    var bookmark = pdfDoc.AddBookmark(pageNo - 1, x, y, reportBookmark.Caption, reportBookmark.Opened);
                                    this.BuildPDFBookmarks(reportBookmark.Content, bookmark);
                                }
                                else {
                                    // Any other reference is an element id. An id missing from the
                                    // table skips the bookmark together with all of its children.
                                    if (!this._ids.ContainsKey(reportBookmark.Reference)) {
                                        continue;
                                    }
                                    // GetDestination gives the element's placed page and position.
                                    // A null destination also drops the bookmark with its whole
                                    // subtree. The destination page's AbsoluteIndex is used as is,
                                    // without the minus one applied to page references.
                                    var destination = this._ids[reportBookmark.Reference].GetDestination();
                                    if (destination != null) {
                                        var bookmark = pdfDoc.AddBookmark(destination.Page.AbsoluteIndex, destination.X, destination.Y, reportBookmark.Caption, reportBookmark.Opened);
                                        this.BuildPDFBookmarks(reportBookmark.Content, bookmark);
                                    }
                                }
                            }
                        }
                        // Signing is requested only when a certificate is set. It happens after
                        // all pages and bookmarks exist, just before Generate writes the document
                        // to the stream.
                        if (this.Preferences.PDF.Signature.Certificate != null) {
                            pdfDoc.Sign(this.Preferences.PDF.Signature.Certificate, this.Preferences.PDF.Signature.Reason, this.Preferences.PDF.Signature.Location, this.Preferences.PDF.Signature.ContactInfo);
                        }
                        pdfDoc.Generate(stream);
                        break;
                    }
                // Follows the same flow as PDF with fewer settings: no color space, encryption,
                // viewer preferences or signature are copied. Bookmarks are added before the pages
                // are drawn rather than after.
                case FileFormat.XPS: {
                        var xpsDoc = new XPS.Document(this._ttfm);
                        xpsDoc.AllowToEmbedRestrictedFonts = this.Preferences.AllowToEmbedRestrictedFonts;
                        xpsDoc.Info.Category = this._info.Category;
                        xpsDoc.Info.Title = this._info.Title;
                        xpsDoc.Info.Subject = this._info.Subject;
                        xpsDoc.Info.Keywords = this._info.Keywords;
                        // XPS has no author assignment here. Creator is filled from one of four
                        // info fields chosen by preference, and an unmatched value leaves it
                        // unset.
                        switch (this.Preferences.XPS.Info.CreatorType) {
                            case Obmevel.Report.Preferences.XPS.CreatorType.Creator:
                                xpsDoc.Info.Creator = this._info.Creator;
                                break;
                            case Obmevel.Report.Preferences.XPS.CreatorType.Author:
                                xpsDoc.Info.Creator = this._info.Author;
                                break;
                            case Obmevel.Report.Preferences.XPS.CreatorType.Company:
                                xpsDoc.Info.Creator = this._info.Company;
                                break;
                            case Obmevel.Report.Preferences.XPS.CreatorType.Manager:
                                xpsDoc.Info.Creator = this._info.Manager;
                                break;
                        }
                        xpsDoc.Info.Created = this._info.Created;
                        xpsDoc.Info.Modified = this._info.Modified;
                        foreach (var property in ((Info)this._info).Properties) {
                            xpsDoc.Info.AddProperty(property.Key, property.Value);
                        }
                        this.Measure();
                        foreach (var section in this._projection.Sections) {
                            foreach (var page in section.Pages) {
                                xpsDoc.AddPage(page.Width, page.Height);
                            }
                        }
                        // XPS bookmarks carry no opened state, so Opened is not used. The "Page:"
                        // parsing and the 1-based to 0-based conversion match the PDF path, and
                        // there is no Count check before the loop.
                        foreach (Bookmark reportBookmark in this.Bookmarks) {
                            if (reportBookmark.Reference.StartsWith("Page:")) {
                                string[] parts = Converter.Split(reportBookmark.Reference.Substring(5));
                                // Page
                                int pageNo = 1;
                                // X (Points)
                                float x = 0f;
                                // Y (Points)
                                float y = 0f;
                                switch (parts.Length) {
                                    case 1:
                                        pageNo = Converter.ToInt(parts[0]); break;
                                    case 2:
                                        pageNo = Converter.ToInt(parts[0]);
                                        y = Converter.ToPoints(parts[1]);
                                        break;
                                    case 3:
                                        pageNo = Converter.ToInt(parts[0]);
                                        x = Converter.ToPoints(parts[1]);
                                        y = Converter.ToPoints(parts[2]);
                                        break;
                                }
                                var bookmark = xpsDoc.AddBookmark(pageNo - 1, x, y, reportBookmark.Caption);
                                this.BuildXPSBookmarks(reportBookmark.Content, bookmark);
                            }
                            else {
                                if (!this._ids.ContainsKey(reportBookmark.Reference)) {
                                    continue;
                                }
                                var destination = this._ids[reportBookmark.Reference].GetDestination();
                                if (destination != null) {
                                    var bookmark = xpsDoc.AddBookmark(destination.Page.AbsoluteIndex, destination.X, destination.Y, reportBookmark.Caption);
                                    this.BuildXPSBookmarks(reportBookmark.Content, bookmark);
                                }
                            }
                        }
                        // In the XPS path pages are drawn only after the bookmarks exist. Each
                        // draw targets the output page with the same AbsoluteIndex that was
                        // created earlier.
                        foreach (var section in this._projection.Sections) {
                            foreach (var page in section.Pages) {
                                var xpsPage = xpsDoc.Pages[page.AbsoluteIndex];
                                page.Draw(xpsPage.Graphics);
                                xpsPage.Graphics.Flush();
                            }
                        }
                        // Generate runs only after every page has been drawn and flushed.
                        xpsDoc.Generate(stream);
                        break;
                    }
                // LEAF copies every info field directly, with no author or creator preference, and
                // keeps the opened state on bookmarks.
                case FileFormat.LEAF: {
                        var leafDoc = new LEAF.Document(this._ttfm);
                        leafDoc.AllowToEmbedRestrictedFonts = this.Preferences.AllowToEmbedRestrictedFonts;
                        leafDoc.Info.Title = this._info.Title;
                        leafDoc.Info.Subject = this._info.Subject;
                        leafDoc.Info.Author = this._info.Author;
                        leafDoc.Info.Manager = this._info.Manager;
                        leafDoc.Info.Company = this._info.Company;
                        leafDoc.Info.Copyright = this._info.Copyright;
                        leafDoc.Info.Category = this._info.Category;
                        leafDoc.Info.Keywords = this._info.Keywords;
                        leafDoc.Info.Comments = this._info.Comments;
                        leafDoc.Info.Creator = this._info.Creator;
                        leafDoc.Info.Created = this._info.Created;
                        leafDoc.Info.Modified = this._info.Modified;
                        foreach (var property in ((Info)this._info).Properties) {
                            leafDoc.Info.AddProperty(property.Key, property.Value);
                        }
                        this.Measure();
                        foreach (var section in this._projection.Sections) {
                            foreach (var page in section.Pages) {
                                leafDoc.AddPage(page.Width, page.Height);
                            }
                        }
                        foreach (Bookmark reportBookmark in this.Bookmarks) {
                            if (reportBookmark.Reference.StartsWith("Page:")) {
                                string[] parts = Converter.Split(reportBookmark.Reference.Substring(5));
                                // Page
                                int pageNo = 1;
                                // X (Points)
                                float x = 0f;
                                // Y (Points)
                                float y = 0f;
                                switch (parts.Length) {
                                    case 1:
                                        pageNo = Converter.ToInt(parts[0]); break;
                                    case 2:
                                        pageNo = Converter.ToInt(parts[0]);
                                        y = Converter.ToPoints(parts[1]);
                                        break;
                                    case 3:
                                        pageNo = Converter.ToInt(parts[0]);
                                        x = Converter.ToPoints(parts[1]);
                                        y = Converter.ToPoints(parts[2]);
                                        break;
                                }
                                var bookmark = leafDoc.AddBookmark(pageNo - 1, x, y, reportBookmark.Caption, reportBookmark.Opened);
                                this.BuildLEAFBookmarks(reportBookmark.Content, bookmark);
                            }
                            else {
                                if (!this._ids.ContainsKey(reportBookmark.Reference)) {
                                    continue;
                                }
                                var destination = this._ids[reportBookmark.Reference].GetDestination();
                                if (destination != null) {
                                    var bookmark = leafDoc.AddBookmark(destination.Page.AbsoluteIndex, destination.X, destination.Y, reportBookmark.Caption, reportBookmark.Opened);
                                    this.BuildLEAFBookmarks(reportBookmark.Content, bookmark);
                                }
                            }
                        }
                        // As with XPS, drawing comes after bookmark resolution, using the same
                        // AbsoluteIndex lookup into the pages created above.
                        foreach (var section in this._projection.Sections) {
                            foreach (var page in section.Pages) {
                                var leafPage = leafDoc.Pages[page.AbsoluteIndex];
                                page.Draw(leafPage.Graphics);
                                leafPage.Graphics.Flush();
                            }
                        }
                        leafDoc.Generate(stream);
                        break;
                    }
            }
        }

        /// <summary>
        /// Walks one level of child bookmarks under a PDF bookmark that has already been added, and
        /// recurses into each child's Content, so the output tree mirrors the report tree level for
        /// level. A child whose element id is unknown, or whose element has no destination, is
        /// dropped together with its descendants.
        /// </summary>
        private void BuildPDFBookmarks(IEnumerable<Bookmark> content, PDF.Bookmark pdfBookmark) {
            foreach (var child in content) {
                if (child.Reference.StartsWith("Page:")) {
                    string[] parts = Converter.Split(child.Reference.Substring(5));
                    // No
                    int pageNo = 1;
                    // X (Points)
                    float x = 0f;
                    // Y (Points)
                    float y = 0f;
                    // Parsing matches the top-level loop in Publish. One, two or three parts give
                    // the page; the page and Y; or the page, X and Y. Any other count falls back
                    // to page 1 at 0, 0.
                    switch (parts.Length) {
                        case 1:
                            pageNo = Converter.ToInt(parts[0]); break;
                        case 2:
                            pageNo = Converter.ToInt(parts[0]);
                            y = Converter.ToPoints(parts[1]);
                            break;
                        case 3:
                            pageNo = Converter.ToInt(parts[0]);
                            x = Converter.ToPoints(parts[1]);
                            y = Converter.ToPoints(parts[2]);
                            break;
                    }
                    // Children are added to the parent PDF bookmark rather than to the document,
                    // which is what nests them in the outline; recursion ends at bookmarks whose
                    // Content yields nothing.
                    var bookmark = pdfBookmark.AddBookmark(pageNo - 1, x, y, child.Caption, child.Opened);
                    this.BuildPDFBookmarks(child.Content, bookmark);
                }
                else {
                    if (!this._ids.ContainsKey(child.Reference)) {
                        continue;
                    }
                    var destination = this._ids[child.Reference].GetDestination();
                    if (destination != null) {
                        var bookmark = pdfBookmark.AddBookmark(destination.Page.AbsoluteIndex, destination.X, destination.Y, child.Caption, child.Opened);
                        this.BuildPDFBookmarks(child.Content, bookmark);
                    }
                }
            }
        }

        /// <summary>
        /// XPS counterpart of BuildPDFBookmarks, with the same traversal and drop rules; the Opened
        /// flag is not passed at any depth.
        /// </summary>
        private void BuildXPSBookmarks(IEnumerable<Bookmark> content, XPS.Bookmark xpsBookmark) {
            foreach (var child in content) {
                if (child.Reference.StartsWith("Page:")) {
                    string[] parts = Converter.Split(child.Reference.Substring(5));
                    // No
                    int pageNo = 1;
                    // X (Points)
                    float x = 0f;
                    // Y (Points)
                    float y = 0f;
                    switch (parts.Length) {
                        case 1:
                            pageNo = Converter.ToInt(parts[0]); break;
                        case 2:
                            pageNo = Converter.ToInt(parts[0]);
                            y = Converter.ToPoints(parts[1]);
                            break;
                        case 3:
                            pageNo = Converter.ToInt(parts[0]);
                            x = Converter.ToPoints(parts[1]);
                            y = Converter.ToPoints(parts[2]);
                            break;
                    }
                    // The new child is added under the parent XPS bookmark, so depth in the report
                    // tree carries over to the output.
                    var bookmark = xpsBookmark.AddBookmark(pageNo - 1, x, y, child.Caption);
                    this.BuildXPSBookmarks(child.Content, bookmark);
                }
                else {
                    if (!this._ids.ContainsKey(child.Reference)) {
                        continue;
                    }
                    var destination = this._ids[child.Reference].GetDestination();
                    if (destination != null) {
                        var bookmark = xpsBookmark.AddBookmark(destination.Page.AbsoluteIndex, destination.X, destination.Y, child.Caption);
                        this.BuildXPSBookmarks(child.Content, bookmark);
                    }
                }
            }
        }

        /// <summary>
        /// LEAF counterpart, with the same traversal and the same drop rules for unresolved ids.
        /// Opened is passed through, as in the PDF version.
        /// </summary>
        private void BuildLEAFBookmarks(IEnumerable<Bookmark> content, LEAF.Bookmark leafBookmark) {
            foreach (var child in content) {
                if (child.Reference.StartsWith("Page:")) {
                    string[] parts = Converter.Split(child.Reference.Substring(5));
                    // No
                    int pageNo = 1;
                    // X (Points)
                    float x = 0f;
                    // Y (Points)
                    float y = 0f;
                    switch (parts.Length) {
                        case 1:
                            pageNo = Converter.ToInt(parts[0]); break;
                        case 2:
                            pageNo = Converter.ToInt(parts[0]);
                            y = Converter.ToPoints(parts[1]);
                            break;
                        case 3:
                            pageNo = Converter.ToInt(parts[0]);
                            x = Converter.ToPoints(parts[1]);
                            y = Converter.ToPoints(parts[2]);
                            break;
                    }
                    var bookmark = leafBookmark.AddBookmark(pageNo - 1, x, y, child.Caption, child.Opened);
                    this.BuildLEAFBookmarks(child.Content, bookmark);
                }
                else {
                    if (!this._ids.ContainsKey(child.Reference)) {
                        continue;
                    }
                    var destination = this._ids[child.Reference].GetDestination();
                    if (destination != null) {
                        var bookmark = leafBookmark.AddBookmark(destination.Page.AbsoluteIndex, destination.X, destination.Y, child.Caption, child.Opened);
                        this.BuildLEAFBookmarks(child.Content, bookmark);
                    }
                }
            }
        }

        /// <summary>
        /// Prints report.
        /// </summary>
        /// <param name="printerName">Printer.</param>
        public void Print(string printerName) {
            // Measure fills the cached projection. Pages from all sections are then flattened into
            // one collection, in section order, and handed to PrintManager in a single Print call.
            this.Measure();
            var pages = new Projection.PageCollection();
            foreach (var section in this._projection.Sections) {
                foreach (Projection.Page page in section.Pages) {
                    pages.Add(page);
                }
            }
            // A new PrintManager is built for each call with this report and the printer name;
            // printerName is passed on without any check here.
            var printManager = new PrintManager(this, printerName);
            printManager.Print(pages);
        }

        /// <summary>
        /// Generates pages list from report.
        /// </summary>
        /// <returns>Pages list.</returns>
        public IPageCollection Generate() {
            // Each returned page wraps a projection page from the current cache. A later
            // AddSection, Remove or Clear replaces the cache, but pages already returned keep
            // pointing at the old projection pages.
            this.Measure();
            var pages = new PageCollection();
            foreach (var section in this._projection.Sections) {
                foreach (var page in section.Pages) {
                    pages.Add(new Page(this, page));
                }
            }
            return (pages);
        }

        /// <summary>
        /// Processes report via visitor.
        /// </summary>
        /// <param name="visitor">Visitor.</param>
        public void Process(IVisitor visitor) {
            // The visitor sees the report first, then each section in collection order, then Exit
            // for the report, giving a matched enter and exit pair around the sections. It walks
            // the sections themselves rather than the projection, so no measuring happens, and a
            // null visitor throws on the first call.
            visitor.Process(this);
            foreach (var section in this.Sections) {
                section.Process(visitor);
            }
            visitor.Exit(this);
        }

        /// <summary>
        /// Adapter that exposes one projected page through IPage. It keeps the owning report so
        /// that printing and publishing reuse the report's preferences, info and shared TrueType
        /// font manager.
        /// </summary>
        private class Page : IPage {

            private Report _report;

            private Projection.Page _page;

            public Page(Report report, Projection.Page page) {
                this._report = report;
                this._page = page;
            }

            public float Width {
                get { return this._page.Width; }
            }

            public float Height {
                get { return this._page.Height; }
            }

            /// <summary>
            /// Draws the projected page onto any IGraphics the caller supplies; this is the same
            /// call Publish makes on output pages.
            /// </summary>
            public void Draw(IGraphics graphics) {
                this._page.Draw(graphics);
            }

            public void Print(string printerName) {
                // Builds a one-page collection so that the single page goes through the same
                // PrintManager path as a full-report print.
                Projection.PageCollection pages = new Projection.PageCollection();
                pages.Add(this._page);
                PrintManager printManager = new PrintManager(this._report, printerName);
                printManager.Print(pages);
            }

            public void Publish(string fileName, FileFormat format) {
                // Uses the same argument check and file handling as Report.Publish:
                // FileMode.Create overwrites any existing file, and the file stream is closed
                // after the stream overload returns.
                if (String.IsNullOrEmpty(fileName)) {
                    throw new ArgumentException("fileName");
                }
                var stream = new FileStream(fileName, FileMode.Create);
                this.Publish(stream, format);
                stream.Close();
            }

            public void Publish(Stream stream, FileFormat format) {
                if (stream == null) {
                    throw new ArgumentNullException("stream");
                }
                // Each document is marked Partial, a flag the full-report Publish never sets, and
                // receives exactly one page sized like the projected page. No bookmarks are
                // written on this path, and a format outside the three cases writes nothing.
                switch (format) {
                    case FileFormat.PDF: {
                            var pdfDoc = new PDF.Document(this._report.TrueTypeFontManager);
                            pdfDoc.Partial = true;
                            pdfDoc.AllowToEmbedRestrictedFonts = this._report.Preferences.AllowToEmbedRestrictedFonts;
                            pdfDoc.Info.Title = this._report.Info.Title;
                            pdfDoc.Info.Subject = this._report.Info.Subject;
                            pdfDoc.Info.Keywords = this._report.Info.Keywords;
                            switch (this._report.Preferences.PDF.Info.AuthorType) {
                                case Obmevel.Report.Preferences.PDF.AuthorType.Author:
                                    pdfDoc.Info.Author = this._report.Info.Author;
                                    break;
                                case Obmevel.Report.Preferences.PDF.AuthorType.Company:
                                    pdfDoc.Info.Author = this._report.Info.Company;
                                    break;
                                case Obmevel.Report.Preferences.PDF.AuthorType.Manager:
                                    pdfDoc.Info.Author = this._report.Info.Manager;
                                    break;
                            }
                            if (this._report.Preferences.PDF.Info.ShowCreator) {
                                pdfDoc.Info.Creator = this._report.Info.Creator;
                            }
                            pdfDoc.Info.Created = this._report.Info.Created;
                            pdfDoc.Info.Modified = this._report.Info.Modified;
                            foreach (var property in ((Info)this._report.Info).Properties) {
                                pdfDoc.Info.AddProperty(property.Key, property.Value);
                            }
                            switch (this._report.Preferences.PDF.ColorSpace) {
                                case Obmevel.Report.Preferences.PDF.ColorSpace.Gray:
                                    pdfDoc.ColorSpace = PDF.ColorSpace.Gray;
                                    break;
                                case Obmevel.Report.Preferences.PDF.ColorSpace.RGB:
                                    pdfDoc.ColorSpace = PDF.ColorSpace.RGB;
                                    break;
                                case Obmevel.Report.Preferences.PDF.ColorSpace.CMYK:
                                    pdfDoc.ColorSpace = PDF.ColorSpace.CMYK;
                                    break;
                            }
                            // Uses the same passwords and permission flags as the full-report PDF
                            // path, read from the owning report's preferences at call time.
                            pdfDoc.Owner = this._report.Preferences.PDF.Encryptor.Password.Owner;
                            pdfDoc.User = this._report.Preferences.PDF.Encryptor.Password.User;
                            pdfDoc.Permissions.Add = this._report.Preferences.PDF.Encryptor.Permissions.Add;
                            pdfDoc.Permissions.Copy = this._report.Preferences.PDF.Encryptor.Permissions.Copy;
                            pdfDoc.Permissions.Modify = this._report.Preferences.PDF.Encryptor.Permissions.Modify;
                            pdfDoc.Permissions.Print = this._report.Preferences.PDF.Encryptor.Permissions.Print;
                            pdfDoc.ViewerPreferences.HideToolbar = this._report.Preferences.PDF.Viewer.HideToolbar;
                            pdfDoc.ViewerPreferences.HideMenubar = this._report.Preferences.PDF.Viewer.HideMenubar;
                            pdfDoc.ViewerPreferences.HideWindowUI = this._report.Preferences.PDF.Viewer.HideWindowUI;
                            pdfDoc.ViewerPreferences.FitWindow = this._report.Preferences.PDF.Viewer.FitWindow;
                            pdfDoc.ViewerPreferences.CenterWindow = this._report.Preferences.PDF.Viewer.CenterWindow;
                            pdfDoc.ViewerPreferences.DisplayDocTitle = this._report.Preferences.PDF.Viewer.DisplayDocTitle;
                            // AddPage returns the new page directly, so no AbsoluteIndex lookup is
                            // needed when there is only one page.
                            var pdfPage = pdfDoc.AddPage(this._page.Width, this._page.Height);
                            this._page.Draw(pdfPage.Graphics);
                            pdfPage.Graphics.Flush();
                            // Signing follows the same certificate check as the full report and
                            // comes after the single page has been drawn and flushed.
                            if (this._report.Preferences.PDF.Signature.Certificate != null) {
                                pdfDoc.Sign(this._report.Preferences.PDF.Signature.Certificate, this._report.Preferences.PDF.Signature.Reason, this._report.Preferences.PDF.Signature.Location, this._report.Preferences.PDF.Signature.ContactInfo);
                            }
                            pdfDoc.Generate(stream);
                            break;
                        }
                    // Single-page XPS output copies the same info fields and creator choice as the
                    // full-report XPS path.
                    case FileFormat.XPS: {
                            var xpsDoc = new XPS.Document(this._report.TrueTypeFontManager);
                            xpsDoc.Partial = true;
                            xpsDoc.AllowToEmbedRestrictedFonts = this._report.Preferences.AllowToEmbedRestrictedFonts;
                            xpsDoc.Info.Category = this._report.Info.Category;
                            xpsDoc.Info.Title = this._report.Info.Title;
                            xpsDoc.Info.Subject = this._report.Info.Subject;
                            xpsDoc.Info.Keywords = this._report.Info.Keywords;
                            switch (this._report.Preferences.XPS.Info.CreatorType) {
                                case Obmevel.Report.Preferences.XPS.CreatorType.Creator:
                                    xpsDoc.Info.Creator = this._report.Info.Creator;
                                    break;
                                case Obmevel.Report.Preferences.XPS.CreatorType.Author:
                                    xpsDoc.Info.Creator = this._report.Info.Author;
                                    break;
                                case Obmevel.Report.Preferences.XPS.CreatorType.Company:
                                    xpsDoc.Info.Creator = this._report.Info.Company;
                                    break;
                                case Obmevel.Report.Preferences.XPS.CreatorType.Manager:
                                    xpsDoc.Info.Creator = this._report.Info.Manager;
                                    break;
                            }
                            xpsDoc.Info.Created = this._report.Info.Created;
                            xpsDoc.Info.Modified = this._report.Info.Modified;
                            foreach (var property in ((Info)this._report.Info).Properties) {
                                xpsDoc.Info.AddProperty(property.Key, property.Value);
                            }
                            var xpsPage = xpsDoc.AddPage(this._page.Width, this._page.Height);
                            this._page.Draw(xpsPage.Graphics);
                            xpsPage.Graphics.Flush();
                            xpsDoc.Generate(stream);
                            break;
                        }
                    // Single-page LEAF output copies every info field directly, as the full-report
                    // LEAF path does.
                    case FileFormat.LEAF: {
                            var leafDoc = new LEAF.Document(this._report.TrueTypeFontManager);
                            leafDoc.Partial = true;
                            leafDoc.AllowToEmbedRestrictedFonts = this._report.Preferences.AllowToEmbedRestrictedFonts;
                            leafDoc.Info.Title = this._report.Info.Title;
                            leafDoc.Info.Subject = this._report.Info.Subject;
                            leafDoc.Info.Author = this._report.Info.Author;
                            leafDoc.Info.Manager = this._report.Info.Manager;
                            leafDoc.Info.Company = this._report.Info.Company;
                            leafDoc.Info.Copyright = this._report.Info.Copyright;
                            leafDoc.Info.Category = this._report.Info.Category;
                            leafDoc.Info.Keywords = this._report.Info.Keywords;
                            leafDoc.Info.Comments = this._report.Info.Comments;
                            leafDoc.Info.Creator = this._report.Info.Creator;
                            leafDoc.Info.Created = this._report.Info.Created;
                            leafDoc.Info.Modified = this._report.Info.Modified;
                            foreach (var property in ((Info)this._report.Info).Properties) {
                                leafDoc.Info.AddProperty(property.Key, property.Value);
                            }
                            var leafPage = leafDoc.AddPage(this._page.Width, this._page.Height);
                            this._page.Draw(leafPage.Graphics);
                            leafPage.Graphics.Flush();
                            leafDoc.Generate(stream);
                            break;
                        }
                }
            }
        }

        /// <summary>
        /// Adds no members of its own: it is a List&lt;IPage&gt; that also implements
        /// IPageCollection, and Generate returns it.
        /// </summary>
        private class PageCollection : List<IPage>,IPageCollection
        {
        }
    }
}
