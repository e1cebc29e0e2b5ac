/*
 * Declares the Express report model as interfaces only. A page hands out drawing elements through
 * its Add methods, the caller sets each element's properties, and the page is then published to a
 * file name or a stream in a FileFormat. Every drawable element inherits an Id from IElement.
 * Bookmarks carry a reference and caption and can nest. Document info, PDF and XPS preferences and
 * a set of callbacks for paths, merge codes and injected text complete the surface. FileFormat,
 * Orientation and TextAlignment are the Report namespace's own types, brought in through the
 * aliases below.
 */
using System;
using System.IO;
using Obmevel.Graphics;
using FileFormat = Obmevel.Report.FileFormat;
using Orientation = Obmevel.Report.Orientation;
using TextAlignment = Obmevel.Report.TextAlignment;

namespace Obmevel.Express
{
    /// <summary>
    /// Document properties of an Express report.
    /// </summary>
    public interface IInfo
    {
        string Title { get; set; }
        string Subject { get; set; }
        string Author { get; set; }
        string Manager { get; set; }
        string Company { get; set; }
        string Copyright { get; set; }
        string Category { get; set; }
        string Keywords { get; set; }
        string Comments { get; set; }
        string Creator { get; set; }
        DateTime Created { get; set; }
        DateTime Modified { get; set; }

        /// <summary>
        /// Adds a named string property besides the fixed ones above.
        /// </summary>
        void AddProperty(string name, string value);
    }

    /// <summary>
    /// PDF and XPS settings, the same groups the report writer uses.
    /// </summary>
    public interface IPreferences
    {
        /// <summary>
        /// Both properties are read-only, so settings are changed on the returned preference
        /// objects rather than by replacing them.
        /// </summary>
        Obmevel.Report.Preferences.PDF.IPreferences PDF { get; }
        Obmevel.Report.Preferences.XPS.IPreferences XPS { get; }
    }

    /// <summary>
    /// Hooks the reader calls: resource paths, merge codes and injected text.
    /// </summary>
    public interface ICallback
    {
        string ResolvePath(string path);
        string OnMergeCode(string name);
        /// <summary>
        /// The injector receives the IText being filled together with a Style and Hyperlink, so an
        /// implementation can append runs through IText.AddContent.
        /// </summary>
        void OnInjector(string name, IText text, Style style, Hyperlink hyperlink);
    }

    /// <summary>
    /// AddBookmark returns another IBookmark that has its own AddBookmark, so entries can be nested
    /// to any depth.
    /// </summary>
    public interface IBookmark
    {
        string Reference { get; }
        string Caption { get; }
        bool Opened { get; }

        IBookmark AddBookmark(string reference, string caption, bool opened);
    }

    /// <summary>
    /// Each Add method returns a fresh element for the caller to set up, and only AddImage takes an
    /// argument, the image to show. Size and Orientation can be changed, and a page can be
    /// published by itself to a file name or a stream.
    /// </summary>
    public interface IPage
    {
        int Index { get; }
        PageSize Size { get; set; }
        Orientation Orientation { get; set; }

        ILabel AddLabel();
        ILine AddLine();
        IPolyline AddPolyline();
        IPolygon AddPolygon();
        IRectangle AddRectangle();
        IEllipse AddEllipse();
        IArc AddArc();
        IPie AddPie();
        IPath AddPath();
        IText AddText();
        IImage AddImage(Obmevel.Graphics.Image image);

        void Publish(string fileName, FileFormat format);
        void Publish(Stream stream, FileFormat format);
    }

    /// <summary>
    /// An element can be named, so that bookmarks can point at it.
    /// </summary>
    public interface IElement
    {
        string Id { get; set; }
    }

    /// <summary>
    /// A text block made of runs: AddContent appends text with an optional Style and Hyperlink, and
    /// the layout properties (Left, Top, Width, Alignment, Indent, Interval, Leader) apply to the
    /// whole block.
    /// </summary>
    public interface IText : IElement
    {
        Style Style { get; set; }
        float Left { get; set; }
        float Top { get; set; }
        float Angle { get; set; }
        float Width { get; set; }
        TextAlignment Alignment { get; set; }
        float Indent { get; set; }
        float Interval { get; set; }
        string Leader { get; set; }

        void AddLineBreak();
        void AddContent(string text);
        void AddContent(string text, Style style);
        void AddContent(string text, Hyperlink hyperlink);
        void AddContent(string text, Style style, Hyperlink hyperlink);
    }

    /// <summary>
    /// Value has no setter, so the image is fixed when IPage.AddImage creates the element; only
    /// placement, width and angle change afterwards, and no height is exposed.
    /// </summary>
    public interface IImage : IElement
    {
        Obmevel.Graphics.Image Value { get; }
        float Left { get; set; }
        float Top { get; set; }
        float Angle { get; set; }
        float Width { get; set; }
    }

    /// <summary>
    /// A single string drawn with one Font and Brush at X, Y, unlike IText, which holds styled runs
    /// and a width.
    /// </summary>
    public interface ILabel : IElement
    {
        Font Font { get; set; }
        Brush Brush { get; set; }
        float X { get; set; }
        float Y { get; set; }
        string Text { get; set; }
        float Angle { get; set; }
    }

    public interface ILine : IElement
    {
        Pen Pen { get; set; }
        float X1 { get; set; }
        float Y1 { get; set; }
        float X2 { get; set; }
        float Y2 { get; set; }
    }

    /// <summary>
    /// Points has a setter, so the whole collection can be swapped rather than edited point by
    /// point.
    /// </summary>
    public interface IPolyline : IElement
    {
        Pen Pen { get; set; }
        PointCollection Points { get; set; }
    }

    public interface IPolygon : IElement
    {
        Pen Pen { get; set; }
        Brush Brush { get; set; }
        PointCollection Points { get; set; }
    }

    /// <summary>
    /// Like IEllipse, has both a Pen and a Brush and a box set by X, Y, Width and Height; Radius is
    /// the one extra member.
    /// </summary>
    public interface IRectangle : IElement
    {
        Pen Pen { get; set; }
        Brush Brush { get; set; }
        float X { get; set; }
        float Y { get; set; }
        float Width { get; set; }
        float Height { get; set; }
        float Radius { get; set; }
        float Angle { get; set; }
    }

    public interface IEllipse : IElement
    {
        Pen Pen { get; set; }
        Brush Brush { get; set; }
        float X { get; set; }
        float Y { get; set; }
        float Width { get; set; }
        float Height { get; set; }
        float Angle { get; set; }
    }

    /// <summary>
    /// IArc has only a Pen, while IPie adds a Brush; both take StartAngle and EndAngle besides the
    /// box and the overall Angle.
    /// </summary>
    public interface IArc : IElement
    {
        Pen Pen { get; set; }
        float X { get; set; }
        float Y { get; set; }
        float Width { get; set; }
        float Height { get; set; }
        float StartAngle { get; set; }
        float EndAngle { get; set; }
        float Angle { get; set; }
    }

    public interface IPie : IElement
    {
        Pen Pen { get; set; }
        Brush Brush { get; set; }
        float X { get; set; }
        float Y { get; set; }
        float Width { get; set; }
        float Height { get; set; }
        float StartAngle { get; set; }
        float EndAngle { get; set; }
        float Angle { get; set; }
    }

    /// <summary>
    /// Unlike the other shapes, a path keeps no geometry in properties; its outline exists only
    /// through the sequence of MoveTo, LineTo, CurveTo and ClosePath calls.
    /// </summary>
    public interface IPath : IElement
    {
        Pen Pen { get; set; }
        Brush Brush { get; set; }

        void MoveTo(float x, float y);
        void LineTo(float x, float y);
        void CurveTo(float x1, float y1, float x2, float y2, float x3, float y3);
        void ClosePath();
    }
}
