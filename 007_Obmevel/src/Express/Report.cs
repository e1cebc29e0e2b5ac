/*
 * Keeps a report's metadata, preferences, bookmarks, pages, a map from reference strings to
 * elements, and a font manager shared by its elements. The Load, Save and Export overloads wrap
 * their argument in an XmlTextReader or XmlTextWriter and pass it on to Reader, Writer or
 * Exporter, each of which works on this report. Publish builds a PDF or XPS document and copies
 * the metadata and preferences into it. It then creates every output page, draws each report page
 * onto its matching output page, and turns bookmarks into outline entries, which point either to
 * an explicit "Page:" position or to a registered element. Process walks a visitor through the
 * report and then through each page in order.
 */
using System;
using System.IO;
using System.Collections.Generic;
using System.Xml;
using Utils = Obmevel.Utils;
using Graphics = Obmevel.Graphics;
using TTF = Obmevel.TTF;

namespace Obmevel.Express
{
    using PDF = Obmevel.Report.Preferences.PDF;
    using XPS = Obmevel.Report.Preferences.XPS;
    using FileFormat = Obmevel.Report.FileFormat;
    using Orientation = Obmevel.Report.Orientation;

    /// <summary>
    /// Represents a report document.
    /// </summary>
    public class Report
    {
        /// <summary>
        /// Publish casts this to Info to read its Properties, so it must remain the concrete Info
        /// type that the constructor creates.
        /// </summary>
        private IInfo _info;
        private ICallback _callback;
        /// <summary>
        /// Publish reads the PDF and XPS branches of these preferences. The getter exposes the same
        /// object, so callers change settings in place.
        /// </summary>
        private IPreferences _preferences;
        /// <summary>
        /// This holds only the top-level bookmarks. Each bookmark's Content holds its children, and
        /// BuildPDFBookmarks and BuildXPSBookmarks resolve those recursively.
        /// </summary>
        private BookmarkCollection _bookmarks;
        /// <summary>
        /// A page's Index is its position in this collection. Publish uses that Index to find the
        /// matching output page, so pages are only ever appended.
        /// </summary>
        private PageCollection _pages;
        /// <summary>
        /// Publish looks up every bookmark reference that does not start with "Page:" here. A
        /// reference missing from the map drops that bookmark together with all of its children.
        /// The 100 is only an initial capacity.
        /// </summary>
        private Dictionary<string, Element> _ids;   //保存一些关键的对象
        /// <summary>
        /// This keeps one TTF font per font stream so that a font shared by many elements is read
        /// once.
        /// </summary>
        private TTF.FontManager _ttFonts; //很多地方都是公用的同一字体，保存一下避免重复读取
        /// <summary>
        /// 构造一个Report类实例
        /// </summary>
        public Report()
        {
            // Every member except the callback is created here, so the other properties never
            // return null for a new report.
            _info = new Info();
            _preferences = new Preferences();
            _bookmarks = new BookmarkCollection();
            _pages = new PageCollection();
            _ids = new Dictionary<string, Element>(100);
            _ttFonts = new TTF.FontManager();
        }

        /// <summary>
        /// 获取文档信息，如标题、作者、关键词等等。
        /// </summary>
        public IInfo Info { get { return _info; } }

        /// <summary>
        /// 获取或设置文档处理过程中的回调。
        /// </summary>
        public ICallback Callback { get { return _callback; } set { _callback = value; } }

        public IPreferences Preferences { get { return _preferences; } }
        /// <summary>
        /// Useful fast access.
        /// </summary>
        internal TTF.FontManager TTFonts { get { return _ttFonts; } }
        /// <summary>
        /// Useful fast access.
        /// </summary>
        internal Dictionary<string, Element> Ids { get { return _ids; } }
        /// <summary>
        /// Gets a collection used to store document pages.
        /// </summary>
        internal PageCollection Pages { get { return _pages; } }

        /// <summary>
        /// Gets a collection used to store document bookmarks.
        /// </summary>
        internal BookmarkCollection Bookmarks { get { return _bookmarks; } }

        /// <summary>
        /// Adds a bookmark to the document.
        /// </summary>
        /// <param name="reference">Value representing the target destination object.</param>
        /// <param name="caption">Bookmark caption.</param>
        /// <param name="opened">The flag specifying whether to show the document outline.</param>
        /// <returns>Added bookmark.</returns>
        public IBookmark AddBookmark(string reference, string caption, bool opened)
        {
            // Both arguments are checked before anything is created, so a failed call leaves the
            // bookmark collection unchanged.
            if (reference == null)
                throw new ArgumentNullException("reference");
            if (caption == null)
                throw new ArgumentNullException("caption");

            // The new bookmark is added at top level. Publish later resolves its reference, which
            // is either a "Page:" position or a key in the element map.
            Bookmark bookmark = new Bookmark(reference, caption, opened);
            _bookmarks.Add(bookmark);

            return bookmark;
        }

        /// <summary>
        /// Adds a new blank page to the document.
        /// </summary>
        /// <returns>Added page.</returns>
        public IPage AddPage()
        {
            // The index is the count before the page is added. For example, the third page gets
            // index 2, which matches its position in the PDF or XPS page list.
            Page page = new Page(this, _pages.Count);
            _pages.Add(page);

            return page;
        }
        /// <summary>
        /// 加载文件到报告中
        /// </summary>
        /// <param name="fileName"></param>
        public void Load(string fileName)
        {

            if (fileName == null)
                throw new ArgumentNullException("fileName");

            // Setting XmlResolver to null stops the reader from resolving external resources such
            // as DTDs while it parses the file.
            XmlTextReader reader = new XmlTextReader(fileName);
            reader.XmlResolver = null;

            Load(reader);
            // This overload opened the file reader itself, so it closes it. The Stream and
            // TextReader overloads leave the caller's source open.
            reader.Close();
        }
        /// <summary>
        /// 加载文件到报告中
        /// </summary>
        /// <param name="stream"></param>
        public void Load(Stream stream)
        {
            if (stream == null)
                throw new ArgumentNullException("stream");

            XmlTextReader reader = new XmlTextReader(stream);
            reader.XmlResolver = null;
            Load(reader);
        }
        /// <summary>
        /// 加载文件到报告中
        /// </summary>
        /// <param name="reader"></param>
        public void Load(TextReader reader)
        {
            if (reader == null)
                throw new ArgumentNullException("reader");

            XmlTextReader xReader = new XmlTextReader(reader);
            xReader.XmlResolver = null;
            Load(xReader);
        }
        /// <summary>
        /// 加载文件到报告中
        /// </summary>
        /// <param name="reader"></param>
        public void Load(XmlTextReader reader)
        {

            if (reader == null)
                throw new ArgumentNullException("reader");

            // Reader fills this report from the XML, for example its pages, bookmarks and element
            // map.
            Reader r = new Reader(this);
            r.Read(reader);
        }
        /// <summary>
        /// 保存文件
        /// </summary>
        /// <param name="fileName"></param>
        public void Save(string fileName)
        {
            if (fileName == null)
                throw new ArgumentNullException("fileName");

            // A null encoding makes XmlTextWriter write UTF-8. This overload owns the file writer
            // and closes it after saving.
            XmlTextWriter aWriter = new XmlTextWriter(fileName, null);

            Save(aWriter);
            aWriter.Close();
        }
        /// <summary>
        /// 保存文件
        /// </summary>
        /// <param name="stream"></param>
        public void Save(Stream stream)
        {
            if (stream == null)
                throw new ArgumentNullException("stream");

            // The caller's stream is not closed here; the caller still owns it.
            XmlTextWriter writer = new XmlTextWriter(stream, null);

            Save(writer);
        }
        /// <summary>
        /// 保存文件
        /// </summary>
        /// <param name="writer"></param>
        public void Save(TextWriter writer)
        {
            if (writer == null)
                throw new ArgumentNullException("writer");

            XmlTextWriter aWriter = new XmlTextWriter(writer);
            Save(aWriter);
        }
        /// <summary>
        /// 保存文件
        /// </summary>
        /// <param name="writer"></param>
        public void Save(XmlTextWriter writer)
        {
            if (writer == null)
                throw new ArgumentNullException("writer");

            // Writer serialises this report into the given XML writer.
            Writer aWriter = new Writer(this);
            aWriter.Write(writer);
        }
        /// <summary>
        /// 导出报告文件
        /// </summary>
        /// <param name="fileName"></param>
        public void Export(string fileName)
        {
            if (fileName == null)
                throw new ArgumentNullException("fileName");

            XmlTextWriter aWriter = new XmlTextWriter(fileName, null);

            Export(aWriter);
            aWriter.Close();


        }
        /// <summary>
        /// 导出报告文件
        /// </summary>
        /// <param name="stream"></param>
        public void Export(Stream stream)
        {
            if (stream == null)
                throw new ArgumentNullException("stream");

            XmlTextWriter aWriter = new XmlTextWriter(stream, null);
            Export(aWriter);
        }
        /// <summary>
        /// 导出报告文件
        /// </summary>
        /// <param name="writer"></param>
        public void Export(TextWriter writer)
        {
            if (writer == null)
                throw new ArgumentNullException("writer");

            XmlTextWriter aWriter = new XmlTextWriter(writer);
            Export(aWriter);
        }
        /// <summary>
        /// 导出报告文件
        /// </summary>
        /// <param name="writer"></param>
        public void Export(XmlTextWriter writer)
        {

            if (writer == null)
                throw new ArgumentNullException("writer");

            // Exporter is a separate serialiser from the Writer that Save uses, but it writes into
            // the same kind of XmlTextWriter.
            Exporter aWriter = new Exporter(this);
            aWriter.Write(writer);
        }
        /// <summary>
        /// 将报告保存为PDF或XPS
        /// </summary>
        /// <param name="fileName">PDF/XPS文件的路径和文件名</param>
        /// <param name="format">格式</param>
        public void Publish(string fileName, FileFormat format)
        {
            if (fileName == null)
                throw new ArgumentNullException("fileName");

            // FileMode.Create overwrites a file that already exists at this path.
            FileStream stream = new FileStream(fileName, FileMode.Create);
            Publish(stream, format);
            // The file stream is closed only after Publish(Stream, FileFormat) has returned.
            stream.Close();
        }
        /// <summary>
        /// Publishes the report to PDF or XPS format.
        /// </summary>
        /// <param name="stream">A stream to which PDF or XPS will be writen.</param>
        /// <param name="format">PDF or XPS format.</param>
        public void Publish(Stream stream, FileFormat format)
        {
            if (stream == null)
                throw new ArgumentNullException("stream");

            // A format other than PDF or XPS matches no case, so nothing is written to the stream.
            switch (format)
            {
                case FileFormat.PDF:
                    {
                        // The shared font manager is passed in, so the PDF reuses the fonts that
                        // the report's elements have already loaded.
                        Obmevel.PDF.Document document = new Obmevel.PDF.Document(_ttFonts);

                        // Set document info.
                        document.Info.Title = _info.Title;
                        document.Info.Subject = _info.Subject;
                        document.Info.Keywords = _info.Keywords;

                        // The preference decides which info field becomes the PDF Author. A value
                        // not listed here leaves the Author unset.
                        switch (_preferences.PDF.Info.AuthorType)
                        {
                            case PDF.AuthorType.Author:
                                document.Info.Author = _info.Author;
                                break;

                            case PDF.AuthorType.Company:
                                document.Info.Author = _info.Company;
                                break;

                            case PDF.AuthorType.Manager:
                                document.Info.Author = _info.Manager;
                                break;
                        }
                        // The creator is copied only when the preference allows it.
                        if (_preferences.PDF.Info.ShowCreator)
                        {
                            document.Info.Creator = _info.Creator;
                        }
                        document.Info.Created = _info.Created;
                        document.Info.Modified = _info.Modified;
                        // Custom properties are copied as key/value pairs after the standard
                        // fields have been set.
                        foreach (KeyValuePair<string, string> item in ((Info)_info).Properties)
                        {
                            document.Info.AddProperty(item.Key, item.Value);
                        }

                        // Set color space and encryption parameters.
                        switch (_preferences.PDF.ColorSpace)
                        {
                            // Each report color-space value maps to the PDF value with the same
                            // name. Any other value leaves the document's default unchanged.
                            case PDF.ColorSpace.Gray:
                                document.ColorSpace = Obmevel.PDF.ColorSpace.Gray;
                                break;
                            case PDF.ColorSpace.RGB:
                                document.ColorSpace = Obmevel.PDF.ColorSpace.RGB;
                                break;
                            case PDF.ColorSpace.CMYK:
                                document.ColorSpace = Obmevel.PDF.ColorSpace.CMYK;
                                break;
                        }
                        // The passwords and permissions are copied whatever their values are; how
                        // empty values are treated is decided by the PDF document.
                        document.Owner = _preferences.PDF.Encryptor.Password.Owner;
                        document.User = _preferences.PDF.Encryptor.Password.User;
                        document.Permissions.Add = _preferences.PDF.Encryptor.Permissions.Add;
                        document.Permissions.Copy = _preferences.PDF.Encryptor.Permissions.Copy;
                        document.Permissions.Modify = _preferences.PDF.Encryptor.Permissions.Modify;
                        document.Permissions.Print = _preferences.PDF.Encryptor.Permissions.Print;

                        // Set viewer preferences.
                        document.ViewerPreferences.HideToolbar = _preferences.PDF.Viewer.HideToolbar;
                        // The six viewer flags are copied one-to-one from the preferences.
                        document.ViewerPreferences.HideMenubar = _preferences.PDF.Viewer.HideMenubar;
                        document.ViewerPreferences.HideWindowUI = _preferences.PDF.Viewer.HideWindowUI;
                        document.ViewerPreferences.FitWindow = _preferences.PDF.Viewer.FitWindow;
                        document.ViewerPreferences.CenterWindow = _preferences.PDF.Viewer.CenterWindow;
                        document.ViewerPreferences.DisplayDocTitle = _preferences.PDF.Viewer.DisplayDocTitle;

                        // Add pages.
                        foreach (Page page in _pages)
                        {
                            // A landscape page swaps width and height. For example, a 595 by 842
                            // page is added as 842 by 595.
                            if (page.Orientation == Orientation.Portrait)
                            {
                                document.AddPage(page.Size.Width, page.Size.Height);
                            }
                            else
                            {
                                document.AddPage(page.Size.Height, page.Size.Width);
                            }
                        }

                        // Add content.
                        foreach (Page page in _pages)
                        {
                            // All output pages were created in the loop above, so this index
                            // lookup finds a page for every report page index.
                            Obmevel.PDF.Page pdfPage = document.Pages[page.Index];
                            page.Draw(pdfPage.Graphics);
                            // Each page's graphics is flushed right after drawing, before the next
                            // page is drawn.
                            pdfPage.Graphics.Flush();
                        }

                        // Add bookmarks.
                        if (_bookmarks.Count > 0)
                        {
                            // The bookmarks display mode is set only when at least one bookmark
                            // exists.
                            document.DisplayMode = Obmevel.PDF.DisplayMode.Bookmarks;
                            foreach (Bookmark item in _bookmarks)
                            {
                                // For a "Page:" reference, the text after the 5-character prefix
                                // is split into parts. One part gives the page, two parts give the
                                // page and y, and three give the page, x and y. Any other count
                                // keeps page 1 at 0, 0.
                                if (item.Reference.StartsWith("Page:"))
                                {
                                    // The page part is read with ToInt, and the coordinates are
                                    // converted with ToPoints.
                                    string[] numbers = Utils.Converter.Split(item.Reference.Substring(5));
                                    int page = 1;
                                    float x = 0;
                                    float y = 0;
                                    switch (numbers.Length)
                                    {
                                        case 1:
                                            page = Utils.Converter.ToInt(numbers[0]);
                                            break;

                                        case 2:
                                            page = Utils.Converter.ToInt(numbers[0]);
                                            y = Utils.Converter.ToPoints(numbers[1]);
                                            break;

                                        case 3:
                                            page = Utils.Converter.ToInt(numbers[0]);
                                            x = Utils.Converter.ToPoints(numbers[1]);
                                            y = Utils.Converter.ToPoints(numbers[2]);
                                            break;
                                    }
                                    // The page number is 1-based, so subtracting one gives the
                                    // output page index. For example, a reference to page 1 with
                                    // no parts left targets index 0.
                                    Obmevel.PDF.Bookmark b = document.AddBookmark(page - 1, x, y, item.Caption, item.Opened);
                                    // Children are built under the entry just added, so the
                                    // outline nesting matches the bookmark nesting.
                                    BuildPDFBookmarks(item.Content, b);
                                }
                                else //elements
                                {
                                    // An element reference is used only if the element is in the
                                    // map and its GetDestination returns non-null. Otherwise the
                                    // bookmark and its children are skipped.
                                    if (_ids.ContainsKey(item.Reference))
                                    {
                                        Element element = _ids[item.Reference];
                                        Destination dest = element.GetDestination();
                                        if (dest != null)
                                        {
                                            // The destination page's Index is already 0-based, so
                                            // no subtraction is needed here.
                                            Obmevel.PDF.Bookmark b = document.AddBookmark(dest.Page.Index, dest.X, dest.Y, item.Caption, item.Opened);
                                            BuildPDFBookmarks(item.Content, b);
                                        }
                                    }
                                }
                            }
                        }

                        // Generate writes the finished PDF to the caller's stream. The stream is
                        // closed here only when the caller used the file-name overload.
                        document.Generate(stream);
                    }
                    break;

                case FileFormat.XPS:
                    {
                        // The XPS document also shares the font manager. This branch copies no
                        // color space, encryption or viewer settings.
                        Obmevel.XPS.Document document = new Obmevel.XPS.Document(_ttFonts);

                        // Set document properties.
                        document.Info.Category = _info.Category;
                        document.Info.Title = _info.Title;
                        document.Info.Subject = _info.Subject;
                        document.Info.Keywords = _info.Keywords;

                        // The preference decides which info field becomes the XPS Creator. A value
                        // not listed here leaves the Creator unset.
                        switch (_preferences.XPS.Info.CreatorType)
                        {
                            case XPS.CreatorType.Creator:
                                document.Info.Creator = _info.Creator;
                                break;

                            case XPS.CreatorType.Author:
                                document.Info.Creator = _info.Author;
                                break;

                            case XPS.CreatorType.Company:
                                document.Info.Creator = _info.Company;
                                break;

                            case XPS.CreatorType.Manager:
                                document.Info.Creator = _info.Manager;
                                break;
                        }
                        // The dates and custom properties are copied the same way as in the PDF
                        // branch.
                        document.Info.Created = _info.Created;
                        document.Info.Modified = _info.Modified;
                        foreach (KeyValuePair<string, string> item in ((Info)_info).Properties)
                        {
                            document.Info.AddProperty(item.Key, item.Value);
                        }

                        // Add document pages.
                        foreach (Page page in _pages)
                        {
                            // Landscape pages swap width and height, as in the PDF branch.
                            if (page.Orientation == Orientation.Portrait)
                            {
                                document.AddPage(page.Size.Width, page.Size.Height);
                            }
                            else
                            {
                                document.AddPage(page.Size.Height, page.Size.Width);
                            }
                        }

                        // Add bookmarks.
                        foreach (Bookmark item in _bookmarks)
                        {
                            // Here bookmarks are resolved before the pages are drawn, the reverse
                            // of the PDF order. The XPS AddBookmark takes no opened flag, so
                            // Opened is not passed on.
                            if (item.Reference.StartsWith("Page:"))
                            {
                                // Reference to custom content.
                                string[] numbers = Utils.Converter.Split(item.Reference.Substring(5));
                                int page = 1;
                                float x = 0;
                                float y = 0;
                                switch (numbers.Length)
                                {
                                    case 1:
                                        page = Utils.Converter.ToInt(numbers[0]);
                                        break;

                                    case 2:
                                        page = Utils.Converter.ToInt(numbers[0]);
                                        y = Utils.Converter.ToPoints(numbers[1]);
                                        break;

                                    case 3:
                                        page = Utils.Converter.ToInt(numbers[0]);
                                        x = Utils.Converter.ToPoints(numbers[1]);
                                        y = Utils.Converter.ToPoints(numbers[2]);
                                        break;
                                }
                                // The 1-based page number becomes a 0-based index, as in the PDF
                                // branch.
                                Obmevel.XPS.Bookmark b = document.AddBookmark(page - 1, x, y, item.Caption);
                                BuildXPSBookmarks(item.Content, b);
                            }
                            else //elements
                            {
                                // Unknown element references, and elements whose destination is
                                // null, are skipped together with their children.
                                if (_ids.ContainsKey(item.Reference))
                                {
                                    Element element = _ids[item.Reference];
                                    Destination dest = element.GetDestination();
                                    if (dest != null)
                                    {
                                        Obmevel.XPS.Bookmark b = document.AddBookmark(dest.Page.Index, dest.X, dest.Y, item.Caption);
                                        BuildXPSBookmarks(item.Content, b);
                                    }
                                }
                            }
                        }

                        // Generate document objects for pages
                        foreach (Page page in _pages)
                        {
                            // The page is looked up by the same 0-based index that the page-adding
                            // loop above produced.
                            Obmevel.XPS.Page xpsPage = document.Pages[page.Index];
                            page.Draw(xpsPage.Graphics);
                            xpsPage.Graphics.Flush();
                        }

                        // Generate writes the XPS package to the caller's stream after every page
                        // has been drawn and flushed.
                        document.Generate(stream);
                    }
                    break;
            }

        }
        /// <summary>
        /// 以PDF方式构建关系
        /// </summary>
        /// <param name="content"></param>
        /// <param name="pdfBookmark"></param>
        private void BuildPDFBookmarks(BookmarkCollection content, Obmevel.PDF.Bookmark pdfBookmark)
        {
            // This repeats the top-level reference parsing for each child, but adds entries under
            // the given PDF bookmark instead of the document. Recursion depth follows the nesting
            // of Content.
            foreach (Bookmark item in content)
            {
                // Children use the same "Page:" rules: one to three parts, and defaults of page 1
                // at 0, 0.
                if (item.Reference.StartsWith("Page:"))
                {
                    string[] numbers = Utils.Converter.Split(item.Reference.Substring(5));
                    int page = 1;
                    float x = 0;
                    float y = 0;
                    switch (numbers.Length)
                    {
                        case 1:
                            page = Utils.Converter.ToInt(numbers[0]);
                            break;

                        case 2:
                            page = Utils.Converter.ToInt(numbers[0]);
                            y = Utils.Converter.ToPoints(numbers[1]);
                            break;

                        case 3:
                            page = Utils.Converter.ToInt(numbers[0]);
                            x = Utils.Converter.ToPoints(numbers[1]);
                            y = Utils.Converter.ToPoints(numbers[2]);
                            break;
                    }
                    // The Opened flag is passed on, so each nested PDF entry keeps its own
                    // expanded state.
                    Obmevel.PDF.Bookmark b = pdfBookmark.AddBookmark(page - 1, x, y, item.Caption, item.Opened);
                    BuildPDFBookmarks(item.Content, b);
                }
                else //elements
                {
                    // An unresolved child reference drops that child's whole subtree, but its
                    // siblings are still processed.
                    if (_ids.ContainsKey(item.Reference))
                    {
                        Element element = _ids[item.Reference];
                        Destination dest = element.GetDestination();
                        if (dest != null)
                        {
                            Obmevel.PDF.Bookmark b = pdfBookmark.AddBookmark(dest.Page.Index, dest.X, dest.Y, item.Caption, item.Opened);
                            BuildPDFBookmarks(item.Content, b);
                        }
                    }
                }

            }
        }
        /// <summary>
        /// 以XPS的方式构建关系
        /// </summary>
        /// <param name="content"></param>
        /// <param name="xpsBookmark"></param>
        private void BuildXPSBookmarks(BookmarkCollection content, Obmevel.XPS.Bookmark xpsBookmark)
        {
            // This is the XPS counterpart of BuildPDFBookmarks. It parses references the same way
            // and attaches children under the given XPS bookmark.
            foreach (Bookmark item in content)
            {
                if (item.Reference.StartsWith("Page:"))
                {
                    string[] numbers = Utils.Converter.Split(item.Reference.Substring(5));
                    int page = 1;
                    float x = 0;
                    float y = 0;
                    switch (numbers.Length)
                    {
                        case 1:
                            page = Utils.Converter.ToInt(numbers[0]);
                            break;

                        case 2:
                            page = Utils.Converter.ToInt(numbers[0]);
                            y = Utils.Converter.ToPoints(numbers[1]);
                            break;

                        case 3:
                            page = Utils.Converter.ToInt(numbers[0]);
                            x = Utils.Converter.ToPoints(numbers[1]);
                            y = Utils.Converter.ToPoints(numbers[2]);
                            break;
                    }
                    // As with top-level XPS bookmarks, Opened is not passed, and the page number
                    // is made 0-based.
                    Obmevel.XPS.Bookmark b = xpsBookmark.AddBookmark(page - 1, x, y, item.Caption);
                    BuildXPSBookmarks(item.Content, b);
                }
                else //elements
                {
                    // Element references resolve through the map and GetDestination, exactly as in
                    // the PDF builder.
                    if (_ids.ContainsKey(item.Reference))
                    {
                        Element element = _ids[item.Reference];
                        Destination dest = element.GetDestination();
                        if (dest != null)
                        {
                            Obmevel.XPS.Bookmark b = xpsBookmark.AddBookmark(dest.Page.Index, dest.X, dest.Y, item.Caption);
                            BuildXPSBookmarks(item.Content, b);
                        }
                    }
                }

            }
        }
        /// <summary>
        /// 处理遍历器
        /// </summary>
        /// <param name="visitor">处理遍历器</param>
        internal void Process(Visitor visitor)
        {
            // The visitor sees the report first, then each page in collection order, and then the
            // Exit call for the report, so page visits happen between entering and leaving the
            // report.
            visitor.Process(this);
            foreach (Page page in _pages)
            {
                page.Process(visitor);
            }
            visitor.Exit(this);
        }
    }
}
