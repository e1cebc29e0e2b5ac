using System;
using System.Collections.Generic;
using System.Drawing;
using System.IO;
using Obmevel.Graphics;
using Obmevel.Report.Data;
using Obmevel.Report.Flow;
using Obmevel.Report.Grid;
using Obmevel.Report.List;
using Obmevel.Report.Repeater;
using Obmevel.Report.Section;
using Obmevel.Report.Shapes;
using Obmevel.Report.Slot;
using Obmevel.Report.Text;
using Obmevel.Report.Tree;
using Brush = Obmevel.Graphics.Brush;
using Font = Obmevel.Graphics.Font;
using Image = Obmevel.Graphics.Image;
using Pen = Obmevel.Graphics.Pen;
using Size = Obmevel.Graphics.Size;

namespace Obmevel.Report
{
    /// <summary>
    /// R160 UPD. All in one interface.
    /// </summary>
    public interface IDelegates
    {
        /// <summary>
        /// Delegate-based counterpart of ICallback, with one settable property per hook.
        /// </summary>
        ResolvePathDelegate ResolvePathDelegate { get; set; }
        GetStyleDelegate GetStyleDelegate { get; set; }
        LoadFontDelegate LoadFontDelegate { get; set; }
        LoadImageDelegate LoadImageDelegate { get; set; }
        LoadMetafileDelegate LoadMetafileDelegate { get; set; }
        OnDrawingDelegate OnDrawingDelegate { get; set; }
        OnMergeCodeDelegate OnMergeCodeDelegate { get; set; }
        OnTextInjectorDelegate OnTextInjectorDelegate { get; set; }
        OnInjectorDelegate OnInjectorDelegate { get; set; }
        OnLoadStartDelegate OnLoadStartDelegate { get; set; }
        OnLoadEndDelegate OnLoadEndDelegate { get; set; }
        GetDataContextDelegate GetDataContextDelegate { get; set; }
        GetValueFormatterDelegate GetValueFormatterDelegate { get; set; }
        GetTemplateSelectorDelegate GetTemplateSelectorDelegate { get; set; }
        OnMetadataDelegate OnMetadataDelegate { get; set; }
        OnHyperlinkDelegate OnHyperlinkDelegate { get; set; }
    }

    /// <summary>
    /// R160 NEW
    /// { json
    ///  "callback" : {
    ///    "resolvePath" : "{TemplatePath}({Path})",
    ///    "loadFont" : "{PropertyPath}Aurora.otf",
    ///  }
    ///}
    /// { xml
    ///  <callback resolvePath="{TemplatePath}({Path})" loadFont="{PropertyPath}Aurora.otf" /> 
    /// }
    /// </summary>
    public interface ICallback
    {
        /// <summary>
        /// R160 UPD. Used in loadImage and loadMetafile
        /// </summary>
        String ResolvePath(String path);

        /// <param name="id">Style ID</param>
        Style GetStyle(String id);

        /// <summary>
        /// R160 UPD. Must return Stream with TrueType font file content
        /// </summary>
        Stream LoadFont(String path);

        /// <summary>
        /// R160 UPD. Must return Stream with Image file content
        /// </summary>
        Stream LoadImage(String path);

        /// <summary>
        /// R160 UPD. Must return Stream with Metafile file content
        /// </summary>
        Stream LoadMetafile(String path);

        /// <summary>
        /// R160 UPD. Must return Drawing with selected id
        /// </summary>
        IDrawing OnDrawing(String id);

        /// <summary>
        /// R180 UPD. Must return merge code expressions and replacements
        /// </summary>
        String OnMergeCode(String id);

        /// <summary>
        /// R160 NEW. Callback invoked pin pin which text special code was injected
        /// To use special codes see fields { '{{' ID: see JSON schema '}}'}
        /// </summary>
        void OnInjector(String id, IText text, Style style, Hyperlink hyperlink);

        /// <summary>
        /// R180 NEW. Callback invoked pin pin which special fields was injected
        /// To use special fields see fields { '{{' ID: see JSON schema '}}'}
        /// </summary>
        void OnInjector(String id, IElement element);

        /// <summary>
        /// R160 NEW. Callback invoked before any element was loaded
        /// </summary>
        void OnLoadStart(IElement element);

        /// <summary>
        /// R160 NEW. Callback invoked after any element was loaded
        /// </summary>
        void OnLoadEnd(IElement element);
    }

    /// <summary>
    /// Common contract for every report node; Type fixes the kind and Parent links the node into
    /// the tree.
    /// </summary>
    public interface IElement
    {
        String Id { get; set; }
        ElementType Type { get; }
        IElement Parent { get; }
        Report Report { get; }
        ISection Section { get; }
        IDataContext DataContext { get; set; }
        /// <summary>
        /// Visitor entry point through which each element passes itself to the visitor.
        /// </summary>
        void Process(IVisitor visitor);
    }

    /// <summary>
    /// A base interface for elements with shape (width and height)
    /// </summary>
    public interface IFrame : IElement
    {
        /// <summary>
        /// NEW R160. This width can be a direct value,
        /// relative value or can be ignored (default behavior)
        /// </summary>
        Width Width { get; set; }

        /// <summary>
        /// NEW R160. This height can be a direct value,
        /// relative value or can be ignored (default behavior)
        /// </summary>
        Height Height { get; set; }

        /// <summary>
        /// NEW R160. Use this method to set or restore the spacing
        /// around the element (outside the element)
        /// </summary>
        Spacings Spacings { get; set; }

        /// <summary>
        /// The extension that measures and draws the frame content
        /// </summary>
        IExtension Extension { get; }
    }

    /// <summary>
    /// Pluggable content for an IFrame, identified by Id and created through the factory named by
    /// FactoryId.
    /// </summary>
    public interface IExtension
    {
        String Id { get; }
        String FactoryId { get; }

        /// <summary>
        /// Load and Save persist the extension's state to a stream so the frame can be stored with
        /// the report.
        /// </summary>
        void Load(Stream stream);
        void Save(Stream stream);

        /// <summary>
        /// OnMeasure gives the content size; OnDraw then receives the box the layout assigned,
        /// which may differ from the measured size.
        /// </summary>
        Size OnMeasure(IGraphics graphics);
        void OnDraw(IGraphics graphics, Single x, Single y, Single width, Single height);
    }

    /// <summary>
    /// Creates the extension for a given id; IFrame creation takes both the factory id and the
    /// extension id.
    /// </summary>
    public interface IExtensionFactory
    {
        IExtension CreateExtension(String id);
    }

    public interface IGroup : IElement
    {
        /// <summary>
        /// NEW R160. This width can be a direct value,
        /// relative value or can be ignored (default behavior).
        /// Relative width is always a factor of parent group width if any.
        /// </summary>
        Width Width { get; set; }
        
        /// <summary>
        /// NEW R160. This height can be a direct value,
        /// relative value or can be ignored (default behavior).
        /// Relative height is always a factor of parent group height if any.
        /// </summary>
        Height Height { get; set; }

        /// <summary>
        /// NEW R160. Use this method to set or restore the alignment
        /// of the element inside the group.
        /// </summary>
        Alignment Alignment { get; set; }

        /// <summary>
        /// NEW R160. Use this method to set or restore the borders of the element.
        /// </summary>
        Borders Borders { get; set; }

        /// <summary>
        /// NEW R160. Use this method to set or restore the spacing
        /// around the element (outside the element)
        /// </summary>
        Spacings Spacings { get; set; }

        /// <summary>
        /// NEW R160. Use this method to set or restore the paddings
        /// around the element (inside the element).
        /// </summary>
        Paddings Paddings { get; set; }

        /// <summary>
        /// NEW R160. Use this method to set or restore the background
        /// to the element.
        /// </summary>
        Background Background { get; set; }

        /// <summary>
        /// NEW R160. Use this method to set or restore the foreground
        /// to the element.
        /// </summary>
        Foreground Foreground { get; set; }

        /// <summary>
        /// NEW R160. Use this method to set or restore the flag that
        /// the element should stay solid on one page. The element will
        /// be moved to the next page if it cannot fit in current page area.
        /// </summary>
        Boolean KeepSolid { get; set; }

        /// <summary>
        /// NEW R160. Use this method to set or restore the flag that
        /// the element must keep with the next. Active only if the element
        /// is in the section area or it keeps solid on one page.
        /// </summary>
        Boolean KeepWithNext { get; set; }

        /// <summary>
        /// NEW R380. Use this method to set or restore the default value
        /// for stretch on break flag for the page breaks.
        /// </summary>
        Boolean StretchOnBreak { get; set; }

        /// <summary>
        /// NEW R380. Use this method to set or restore the height limit
        /// for group background and borders stretching on page break.
        /// </summary>
        Single MinHeightOnBreak { get; set; }

        /// <summary>
        /// Each Add method creates a child of the given kind, attaches it to this group and returns
        /// it for further setup.
        /// </summary>
        Text.IText AddText();
        IImage AddImage();
        IImage AddImage(Obmevel.Graphics.Image image);
        IMetafile AddMetafile();
        IMetafile AddMetafile(Obmevel.Graphics.Metafile metafile);
        IFrame AddFrame(String factoryId, String extensionId);
        IGroup AddGroup();
        IGrid AddGrid();
        ISlot AddSlot();
        IList AddList();
        ITree AddTree();
        IFlow AddFlow();
        ISite AddSite();
        ICanvas AddCanvas();
        IRepeater AddRepeater();
        IPageNumber AddPageNumber();
        /// <summary>
        /// The reference argument names the target whose page number is shown.
        /// </summary>
        IPageReference AddPageReference(String reference);
        IPageBreak AddPageBreak();
        IGap AddGap();

        /// <summary>
        /// Clear drops all children, Remove drops a single one.
        /// </summary>
        void Clear();
        void Remove(IElement element);
        IElement Find(Predicate<IElement> match);
        /// <summary>
        /// The overloads taking an Int32 also pass an index with each element.
        /// </summary>
        IElement Find(Func<IElement, Int32, Boolean> match);
        List<IElement> Select(Predicate<IElement> match);
        List<IElement> Select(Func<IElement, Int32, Boolean> match);
        /// <summary>
        /// Runs action on each element that match selects.
        /// </summary>
        void Perform(Predicate<IElement> match, Action<IElement> action);
        void Perform(Func<IElement, Int32, Boolean> match, Action<IElement> action);

        /// <summary>
        /// Measures the group content without drawing it.
        /// </summary>
        Size Measure();
        /// <summary>
        /// Load fills the group from a file or from a stream.
        /// </summary>
        void Load(String fileName);
        void Load(Stream stream);
    }

    /// <summary>
    /// A site places children at absolute positions instead of flowing them, so each Add takes a
    /// left and top position.
    /// </summary>
    public interface ISite : IElement
    {
        /// <summary>
        /// NEW R160. This width can be a direct value,
        /// relative value or can be ignored (default behavior).
        /// Relative width is always a factor of parent group width if any.
        /// </summary>
        Width Width { get; set; }

        /// <summary>
        /// NEW R160. This height can be a direct value,
        /// relative value or can be ignored (default behavior).
        /// Relative height is always a factor of parent group height if any.
        /// </summary>
        Height Height { get; set; }

        /// <summary>
        /// NEW R160. Use this method to set or restore the borders of the element.
        /// </summary>
        Borders Borders { get; set; }

        /// <summary>
        /// NEW R160. Use this method to set or restore the spacing
        /// around the element (outside the element)
        /// </summary>
        Spacings Spacings { get; set; }

        /// <summary>
        /// NEW R160. Use this method to set or restore the paddings
        /// around the element (inside the element).
        /// </summary>
        Paddings Paddings { get; set; }

        /// <summary>
        /// NEW R160. Use this method to set or restore the background
        /// to the element.
        /// </summary>
        Background Background { get; set; }

        /// <summary>
        /// NEW R160. Use this method to set or restore the foreground
        /// to the element.
        /// </summary>
        Foreground Foreground { get; set; }

        /// <summary>
        /// NEW R160. Use this method to set or restore the flag that
        /// the element must keep with the next. Active only if the element
        /// is in the section area or it keeps solid on one page.
        /// </summary>
        Boolean KeepWithNext { get; set; }

        /// <summary>
        /// Shapes drawn directly on the site, apart from the positioned child elements.
        /// </summary>
        IShapes Shapes { get; }

        Text.IText AddText(Single left, Single top);
        /// <summary>
        /// The overloads with an angle also rotate the new element by that angle.
        /// </summary>
        Text.IText AddText(Single left, Single top, Single angle);
        IImage AddImage(Single left, Single top);
        IImage AddImage(Single left, Single top, Single angle);
        IImage AddImage(Obmevel.Graphics.Image image, Single left, Single top);
        IImage AddImage(Obmevel.Graphics.Image image, Single left, Single top, Single angle);
        IMetafile AddMetafile(Single left, Single top);
        IMetafile AddMetafile(Single left, Single top, Single angle);
        IMetafile AddMetafile(Obmevel.Graphics.Metafile metafile, Single left, Single top);
        IMetafile AddMetafile(Obmevel.Graphics.Metafile metafile, Single left, Single top, Single angle);
        IFrame AddFrame(String factoryId, String extensionId, Single left, Single top);
        IFrame AddFrame(String factoryId, String extensionId, Single left, Single top, Single angle);
        IGroup AddGroup(Single left, Single top);
        IGroup AddGroup(Single left, Single top, Single angle);
        IGrid AddGrid(Single left, Single top);
        IGrid AddGrid(Single left, Single top, Single angle);
        ISlot AddSlot(Single left, Single top);
        ISlot AddSlot(Single left, Single top, Single angle);
        IList AddList(Single left, Single top);
        IList AddList(Single left, Single top, Single angle);
        ITree AddTree(Single left, Single top);
        ITree AddTree(Single left, Single top, Single angle);
        IFlow AddFlow(Single left, Single top);
        IFlow AddFlow(Single left, Single top, Single angle);
        ISite AddSite(Single left, Single top);
        ISite AddSite(Single left, Single top, Single angle);
        ICanvas AddCanvas(Single left, Single top);
        ICanvas AddCanvas(Single left, Single top, Single angle);
        IRepeater AddRepeater(Single left, Single top);
        IRepeater AddRepeater(Single left, Single top, Single angle);
        IPageNumber AddPageNumber(Single left, Single top);
        IPageNumber AddPageNumber(Single left, Single top, Single angle);
        IPageReference AddPageReference(String reference, Single left, Single top);
        IPageReference AddPageReference(String reference, Single left, Single top, Single angle);

        void Clear();
        void Remove(IElement element);
        IElement Find(Predicate<IElement> match);
        IElement Find(Func<IElement, Int32, Boolean> match);
        List<IElement> Select(Predicate<IElement> match);
        List<IElement> Select(Func<IElement, Int32, Boolean> match);
        void Perform(Predicate<IElement> match, Action<IElement> action);
        void Perform(Func<IElement, Int32, Boolean> match, Action<IElement> action);
    }

    /// <summary>
    /// Value holds a fixed image; Binding binds the image to data.
    /// </summary>
    public interface IImage : IElement
    {
        Obmevel.Graphics.Image Value { get; set; }

        DataBinding Binding { get; set; }

        /// <summary>
        /// NEW R160. This width can be a direct value,
        /// relative value or can be ignored (default behavior).
        /// </summary>
        Width Width { get; set; }

        /// <summary>
        /// NEW R160. This height can be a direct value,
        /// relative value or can be ignored (default behavior).
        /// </summary>
        Height Height { get; set; }

        /// <summary>
        /// NEW R160. Use this method to set or restore the spacing
        /// around the element (outside the element)
        /// </summary>
        Spacings Spacings { get; set; }

        /// <summary>
        /// NEW R160. Use this method to measure image size.
        /// </summary>
        Size Measure();
    }

    /// <summary>
    /// Metafile has a Width but no Height, unlike IImage.
    /// </summary>
    public interface IMetafile : IElement
    {
        Obmevel.Graphics.Metafile Value { get; set; }

        DataBinding Binding { get; set; }

        /// <summary>
        /// NEW R160. This width can be a direct value,
        /// relative value or can be ignored (default behavior).
        /// </summary>
        Width Width { get; set; }

        /// <summary>
        /// NEW R160. Use this method to set or restore the spacing
        /// around the element (outside the element)
        /// </summary>
        Spacings Spacings { get; set; }

        /// <summary>
        /// NEW R160. Use this method to measure metafile size.
        /// </summary>
        Size Measure();
    }

    /// <summary>
    /// A drawing surface keeping current font, brush, pen, transformation and clip state used by
    /// the drawing calls below.
    /// </summary>
    public interface ICanvas : IElement
    {
        /// <summary>
        /// NEW R160. This width can be a direct value,
        /// relative value or can be ignored (default behavior).
        /// </summary>
        Width Width { get; set; }

        /// <summary>
        /// NEW R160. This height can be a direct value,
        /// relative value or can be ignored (default behavior).
        /// </summary>
        Height Height { get; set; }

        /// <summary>
        /// NEW R160. Use this method to set or restore the spacing
        /// around the element (outside the element)
        /// </summary>
        Spacings Spacings { get; set; }

        /// <summary>
        /// NEW R160. Use this method to set or restore the flag that
        /// the element must keep with the next. Active only if the element
        /// is in the section area or it keeps solid on one page.
        /// </summary>
        Boolean KeepWithNext { get; set; }
        
        /// <summary>
        /// NEW R160. Use this method to set or restore the current font
        /// to use by canvas operations
        /// </summary>
        Font Font { get; set; }

        /// <summary>
        /// NEW R160. Use this method to set or restore the current brush
        /// to use by canvas operations
        /// </summary>
        Brush Brush { get; set; }

        /// <summary>
        /// NEW R160. Use this method to set or restore the current pen
        /// to use by canvas operations
        /// </summary>
        Pen Pen { get; set; }

        /// <summary>
        /// NEW R160. Font metrics statistics for current font
        /// </summary>
        FontMetrics FontMetrics { get; }

        /// <summary>
        /// NEW R160. Current transformation matrix
        /// </summary>
        Matrix Transformation { get; }

        /// <summary>
        /// NEW R160. Start/end flag for hyperlinked areas
        /// </summary>
        Boolean HyperlinkStarted { get; }

        /// <summary>
        /// NEW R160. Character spacing for next text. This property affects next text
        /// до тех пор until it is not changed again.
        /// </summary>
        Single CharSpacing { get; set; }

        /// <summary>
        /// NEW R160. Fill with alternation for even/odd filled figures. Affects next filled figure
        /// до тех пор until it is not changed again.
        /// </summary>
        Boolean AlternateFill { get; set; }

        /// <summary>
        /// SaveClip must be paired with RestoreClip, since clips are saved and restored in stack
        /// order.
        /// </summary>
        void SaveClip(Single x, Single y, Single width, Single height);
        void RestoreClip();

        /// <summary>
        /// SaveState and RestoreState must also be paired.
        /// </summary>
        void SaveState();
        void RestoreState();

        /// <summary>
        /// NEW R160. Transforms the canvas by specified udefined matrix
        /// </summary>
        void Transform(Matrix matrix);

        /// <summary>
        /// NEW R160. Translates the canvas display point
        /// </summary>
        void Translate(Single offsetX, Single offsetY);

        /// <summary>
        /// NEW R160. Rotates the canvas on specified angle around specified point
        /// </summary>
        void Rotate(Single centerX, Single centerY, Single angle);

        /// <summary>
        /// NEW R160. Scale the canvas by specified amounts of coordinates
        /// </summary>
        void Scale(Single scaleX, Single scaleY);

        /// <summary>
        /// NEW R160. Shear the canvas by specified amounts of coordinates
        /// </summary>
        void Shear(Single shearX, Single shearY);

        /// <summary>
        /// NEW R160. Skew the canvas by specified amounts of coordinates
        /// </summary>
        void Skew(Single skewX, Single skewY);

        /// <summary>
        /// NEW R160. Start hyperlink area with specified reference port (destination)
        /// </summary>
        void StartHyperlink(String reference);

        /// <summary>
        /// NEW R160. Start hyperlink area with specified reference coordinates
        /// </summary>
        void StartHyperlink(Int32 pageIndex, Single x, Single y);

        /// <summary>
        /// NEW R160. End current hyperlink area
        /// </summary>
        void EndHyperlink();

        /// <summary>
        /// NEW R160. Create hyperlinked area with defined reference coordinates
        /// </summary>
        void HyperlinkArea(Single x, Single y, Single width, Single height);

        /// <summary>
        /// NEW R160. CharWidth Takes into account the character, font and current character spacing
        /// </summary>
        Single CharWidth(Char ch);

        /// <summary>
        /// NEW R160. StringWidth Takes into account the string, font and current character spacing
        /// </summary>
        Single StringWidth(String text);

        /// <summary>
        /// NEW R160. Draw String at specified point (for optimizations or artistic fonts).
        /// This method takes into account only the actual outer width of the string and does not
        /// align it on the element area.
        /// </summary>
        void DrawString(PointF pt, String text);

        /// <summary>
        /// NEW R160. Draw String at specified point (for optimizations or artistic fonts).
        /// This method takes into account only the actual outer width of the string and does not
        /// align it on the element area.
        /// </summary>
        void DrawString(Single x, Single y, String text);

        /// <summary>
        /// NEW R160. Draw String at specified area and align it
        /// </summary>
        void DrawString(RectangleF rct, String text,
            HorizontalAlignment eHorizontal = HorizontalAlignment.Left,
            VerticalAlignment eVertical = VerticalAlignment.Top);

        /// <summary>
        /// NEW R160. Returns the boundary box for the text with a fixed width
        /// and the minimum height in integer format (count of lines)
        /// </summary>
        SizeF MeasureText(String text, Single sngWidth);

        /// <summary>
        /// NEW R160. Draw Rectangle at specified area
        /// </summary>
        void DrawRectangle(Single x, Single y, Single width, Single height,
            PaintMode mode = PaintMode.Stroke);

        /// <summary>
        /// NEW R160. Draw Rectangle at specified area
        /// </summary>
        void DrawRectangle(RectangleF rct, PaintMode mode = PaintMode.Stroke);

        /// <summary>
        /// NEW R160. Draw Rectangle with rounded corners at specified area and ellipse size of corners
        /// </summary>
        void DrawRoundRect(Single x, Single y, Single width, Single height, Single ew,
            Single eh, PaintMode mode = PaintMode.Stroke);

        /// <summary>
        /// NEW R160. Draw Rectangle with rounded corners at specified area and ellipse size of corners
        /// </summary>
        void DrawRoundRect(RectangleF rct, Single ew, Single eh,
            PaintMode mode = PaintMode.Stroke);

        /// <summary>
        /// NEW R160. Draw Line at specified coordinates
        /// </summary>
        void DrawLine(Single x1, Single y1, Single x2, Single y2);

        /// <summary>
        /// NEW R160. Draw Line at specified coordinates
        /// </summary>
        void DrawLine(PointF A, PointF B);

        /// <summary>
        /// NEW R160. Draw Lines at specified points
        /// </summary>
        void DrawLines(PointCollection points);

        /// <summary>
        /// NEW R160. Draw Polygon at specified points
        /// </summary>
        void DrawPolygon(PointCollection points,
            PaintMode mode = PaintMode.Stroke);

        /// <summary>
        /// NEW R160. Draw Ellipse at specified area
        /// </summary>
        void DrawEllipse(RectangleF rct, PaintMode mode = PaintMode.Stroke);

        /// <summary>
        /// NEW R160. Draw Ellipse at specified area
        /// </summary>
        void DrawEllipse(Single x, Single y, Single width, Single height, PaintMode mode = PaintMode.Stroke);

        /// <summary>
        /// NEW R160. Draw Arc with specified angle and sweep
        /// </summary>
        void DrawArc(Single x, Single y, Single width, Single height,
            Single startAngle, Single endAngle, PaintMode mode = PaintMode.Stroke);

        /// <summary>
        /// NEW R160. Draw Pie with specified angle and sweep
        /// </summary>
        void DrawPie(Single x, Single y, Single width, Single height,
            Single startAngle, Single endAngle, PaintMode mode = PaintMode.Stroke);

        /// <summary>
        /// NEW R160. Draw Chord with specified angle and sweep
        /// </summary>
        void DrawChord(Single x, Single y, Single width, Single height,
            Single startAngle, Single endAngle, PaintMode mode = PaintMode.Stroke);
        
        /// <summary>
        /// NEW R160. Draw Curve with specified points and tension
        /// </summary>
        void DrawCurve(PointCollection points, Single tension);

        /// <summary>
        /// NEW R160. Draw Closed Curve with specified points and tension
        /// </summary>
        void DrawClosedCurve(PointCollection points, Single tension,
            PaintMode mode = PaintMode.Stroke);

        /// <summary>
        /// NEW R160. Draw Bezier curve
        /// </summary>
        void DrawBezier(Single x1, Single y1, Single x2, Single y2,
            Single x3, Single y3, Single x4, Single y4);

        /// <summary>
        /// NEW R160. Draw Bezier curve
        /// </summary>
        void DrawBezier(PointF[] aPoints);
        
        /// <summary>
        /// NEW R160. Draw Bezier curve
        /// </summary>
        void DrawBeziers(PointCollection points, PaintMode mode = PaintMode.Stroke);

        /// <summary>
        /// NEW R160. Start shape processing where the shapes of the shapes will not be added automatically.
        /// Can be the first and only call or in the middle of a normal shape processing.
        /// </summary>
        void StartShape(PaintMode mode);

        /// <summary>
        /// NEW R160. Start shape processing and move the processing point to the specified position.
        /// </summary>
        void MoveTo(Single x, Single y);

        /// <summary>
        /// NEW R160. Start shape processing and move the processing point to the specified position.
        /// </summary>
        void MoveTo(PointF pt);

        /// <summary>
        /// NEW R160. Continue processing a shape, add a line from the current processing point to the specified position.
        /// </summary>
	    void LineTo(Single x, Single y);

        /// <summary>
        /// NEW R160. Continue processing a shape, add a line from the current processing point to the specified position.
        /// </summary>
        void LineTo(PointF pt);

        /// <summary>
        /// NEW R160. Continue processing a shape, add a curve from the current processing point to the specified positions using two control points.
        /// </summary>
        void CurveTo(Single x1, Single y1, Single x2, Single y2, Single x3, Single y3);

        /// <summary>
        /// NEW R160. Continue processing a shape, add a curve from the current processing point to the specified points using two control points.
        /// </summary>
        void CurveTo(PointF P1, PointF P2, PointF P3);

        /// <summary>
        /// NEW R160. Continue processing a shape, close the current shape path.
        /// Your shape will automatically be closed after you start a new shape.
        /// </summary>
        void ClosePath();

        /// <summary>
        /// NEW R160. Finish the processing of shapes
        /// </summary>
        void EndShape();

        /// <summary>
        /// NEW R160. Draw image at canvas with automatic scaling to specified area
        /// Warning!!! Note that the aspect ratio may be broken.
        /// </summary>
        void DrawImage(Obmevel.Graphics.Image image, Single x, Single y, Single width, Single height);

        /// <summary>
        /// Exposes the canvas through the IGraphics drawing interface that extensions and drawings
        /// receive.
        /// </summary>
        IGraphics AsGraphics();
    }

    /// <summary>
    /// Named custom drawing, returned by ICallback.OnDrawing for an id and drawn into the box it is
    /// given.
    /// </summary>
    public interface IDrawing
    {
        String Id { get; }
        void OnDraw(IGraphics graphics, Single x, Single y, Single width, Single height);
    }

    /// <summary>
    /// R160 NEW. Serializable object with metadata.
    /// Must be standalone part and serializable by LEAF, and other machanisms
    /// </summary>
    public interface IMetadata
    {
        /// <summary>
        /// Properties is a string-to-string map, so values must be stored as text to be serialized.
        /// </summary>
        String Id { get; }
        Dictionary<String, String> Properties { get; }
    }

    /// <summary>
    /// Vertical spacing element; only its height and break behavior can be set.
    /// </summary>
    public interface IGap : IElement
    {
        /// <summary>
        /// NEW R160. This height can be a direct value,
        /// because this is absolute value.
        /// </summary>
        Height Height { get; set; }

        /// <summary>
        /// NEW R160. Use this method to set or restore the flag that
        /// the element must keep with the next. Active only if the element
        /// is in the section area or it keeps solid on one page.
        /// </summary>
        Boolean KeepWithNext { get; set; }

        /// <summary>
        /// NEW R160. Use this method to set or restore the flag that the Gap
        /// should be collapsed on page break and keep only first and last gaps
        /// at page so the gaps will not be a cause of blank pages.
        /// </summary>
        Boolean CollapseOnBreak { get; set; }
    }

    /// <summary>
    /// Prints the current page number using Template, Format and Alignment.
    /// </summary>
    public interface IPageNumber : IElement
    {
        /// <summary>
        /// NEW R160. Use this method to set the page number style.
        /// Style defines the font, color, brush, dimension and alignment
        /// of the page number.
        /// </summary>
        Style Style { get; set; }
        
        /// <summary>
        /// NEW R160. Use this method to set the page number template to
        /// format the page number.
        /// </summary>
        String Template { get; set; }

        /// <summary>
        /// NEW R160. Use this method to set or restore the spacing
        /// around the element (outside the element)
        /// </summary>
        Spacings Spacings { get; set; }

        /// <summary>
        /// NEW R160. Use this method to set the number format
        /// (decimal, upper roman, lower roman, upper letters, lower letters)
        /// </summary>
        NumberFormat Format { get; set; }

        /// <summary>
        /// NEW R160. Use this method to set the x + y page number alignment
        /// </summary>
        NumberAlignment Alignment { get; set; }
    }

    /// <summary>
    /// Same settings as IPageNumber, but shows the page number of the element named by the
    /// reference given to AddPageReference.
    /// </summary>
    public interface IPageReference : IElement
    {
        /// <summary>
        /// NEW R160. Use this method to set the page number style.
        /// Style defines the font, color, brush, dimension and alignment
        /// of the page number.
        /// </summary>
        Style Style { get; set; }

        /// <summary>
        /// NEW R160. Use this method to set the page number template to
        /// format the page number.
        /// </summary>
        String Template { get; set; }

        /// <summary>
        /// NEW R160. Use this method to set or restore the spacing
        /// around the element (outside the element)
        /// </summary>
        Spacings Spacings { get; set; }

        /// <summary>
        /// NEW R160. Use this method to set the number format
        /// (decimal, upper roman, lower roman, upper letters, lower letters)
        /// </summary>
        NumberFormat Format { get; set; }

        /// <summary>
        /// NEW R160. Use this method to set the x + y page number alignment
        /// </summary>
        NumberAlignment Alignment { get; set; }
    }

    /// <summary>
    /// Forces a new page; Range chooses the master page range used next.
    /// </summary>
    public interface IPageBreak : IElement
    {
        /// <summary>
        /// NEW R160. Use this method to set the range for
        /// the next master page
        /// </summary>
        MasterRange Range { get; set; }
    }

    /// <summary>
    /// Document metadata written to the published output; AddProperty adds custom name/value pairs
    /// beyond the fixed fields.
    /// </summary>
    public interface IInfo
    {
        String Title { get; set; }
        String Subject { get; set; }
        String Author { get; set; }
        String Manager { get; set; }
        String Company { get; set; }
        String Copyright { get; set; }
        String Category { get; set; }
        String Keywords { get; set; }
        String Comments { get; set; }
        String Creator { get; set; }
        DateTime Created { get; set; }
        DateTime Modified { get; set; }
        void AddProperty(String name, String value);
    }

    /// <summary>
    /// One laid-out page in page units, which can be drawn on any graphics, printed, or published
    /// alone.
    /// </summary>
    public interface IPage
    {
        Single Width { get; }
        Single Height { get; }
        void Draw(IGraphics graphics);
        void Print(String printerName);
        /// <summary>
        /// Publish writes the page either to a file name or to a caller-supplied stream in the
        /// chosen format.
        /// </summary>
        void Publish(String fileName, FileFormat format);
        void Publish(Stream stream, FileFormat format);
    }

    /// <summary>
    /// Read-only indexed pages; valid indexes run from 0 to Count - 1.
    /// </summary>
    public interface IPageCollection : IEnumerable<IPage>
    {
        Int32 Count { get; }
        IPage this[Int32 index] { get; }
    }

    /// <summary>
    /// Internal contract for elements that take part in keep-with-next chaining during pagination.
    /// </summary>
    internal interface IChain
    {
        Boolean KeepWithNext { get; set; }
    }
}
