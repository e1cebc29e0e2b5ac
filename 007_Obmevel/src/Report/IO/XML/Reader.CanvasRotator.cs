/*
 * Reads one canvas or rotator element from the shared XML reader `_reader` and applies its
 * attributes and child elements to an ICanvas or IRotator. Both methods work the same way. They
 * read size attributes, then gather borders, spacings, paddings and background (plus alignment for
 * a rotator) into a local PropertyCollection, then walk the child nodes with Next() until the end
 * element their symbol table maps to 1, and finally build and assign the gathered objects. Canvas
 * children are replayed at once as drawing calls in document order, so the order of elements is
 * the order of painting. Rotator children add content items and hand each one to its own Load
 * method, including LoadCanvas, all advancing the same reader.
 */
using System;
using System.Xml;

using Obmevel.Graphics;
using Obmevel.Graphics.Image.Compressors;
using Obmevel.Graphics.Metafiles;
using Obmevel.Utils;
using Obmevel.Report.Shapes;

namespace Obmevel.Report.IO.XML
{
    #region Reader

    /// <summary>
    /// Class for reading content of content tree within XML format
    /// </summary>
    internal partial class Reader
    {
        #region Containers

        /// <summary>
        /// Loading the canvas from XML
        /// </summary>
        /// <param name="canvas">ICanvas</param>
        private void LoadCanvas(ICanvas canvas)
        {
            // One collection gathers the box properties from the shorthand attributes, the element
            // attributes and any child elements, so that GetBorders, GetSpacings, GetPaddings and
            // GetBackground can build each object once at the end, after every source has been
            // read.
            PropertyCollection Properties = new PropertyCollection();

            // The current width and height are passed in and the results written back, so the
            // canvas keeps a value whenever LoadWidth or LoadHeight returns what it was given.
            canvas.Width = LoadWidth(canvas.Width);
            canvas.Height = LoadHeight(canvas.Height);

            // Each box property is read in two steps. The first call takes the shorthand attribute
            // split by Converter.Split. The second reads with "Borders" as its middle argument,
            // which child elements below replace with an empty string. Both steps write into the
            // same Properties, so the call order decides which source is recorded last.
            LoadBorders("Borders", Properties, Converter.Split(GetAttribute("Borders", (string)null)));
            LoadBorders("Borders", "Borders", Properties);

            LoadSpacings("Spacings", Properties, Converter.Split(GetAttribute("Spacings", (string)null)));
            LoadSpacings("Spacings", "Spacings", Properties);

            LoadPaddings("Paddings", Properties, Converter.Split(GetAttribute("Paddings", (string)null)));
            LoadPaddings("Paddings", "Paddings", Properties);

            LoadBackground("Background", Properties, Converter.Split(GetAttribute("Background", (string)null)));
            LoadBackground("Background", "Background", Properties);

            // A self-closing canvas element has no children to walk, so the loop is skipped and
            // only the attributes read above are applied.
            if (!_reader.IsEmptyElement)
            {
                // Loop is cleared only by this canvas's own end element. Reaching the end of input
                // through Next() leaves the method by return instead.
                bool Loop = true;

                while (Loop)
                {
                    // When Next() returns false the method returns at once, so the Borders,
                    // Spacings, Paddings and Background gathered so far are never built or
                    // assigned to the canvas.
                    if (Next())
                    {
                        // Nodes whose names are missing from _canvasSymbols are passed over
                        // without effect, and so are end elements of any symbol other than 1.
                        if (_canvasSymbols.ContainsKey(_reader.Name))
                        {
                            switch (_reader.NodeType)
                            {
                                case XmlNodeType.Element:
                                    // Each case performs its canvas call as soon as its element is
                                    // read. State-changing commands such as Pen, Brush, Transform
                                    // or SaveState therefore affect only the drawing elements that
                                    // follow them in the document.
                                    switch (_canvasSymbols[_reader.Name])
                                    {
                                        case 2: //Borders
                                            LoadBorders("Borders", string.Empty, Properties);
                                            break;

                                        case 3: //Spacings
                                            LoadSpacings("Spacings", string.Empty, Properties);
                                            break;

                                        case 4: //Paddings
                                            LoadPaddings("Paddings", string.Empty, Properties);
                                            break;

                                        case 5: //Background
                                            LoadBackground("Background", string.Empty, Properties);
                                            break;

                                        case 6: //Font
                                            // A separate PropertyCollection is used so that font
                                            // settings never mix with the canvas box properties in
                                            // Properties. GetFont builds the font from it right
                                            // away, and a later Font element replaces it.
                                            PropertyCollection FontProperties = new PropertyCollection();
                                            LoadFont("Font", string.Empty, FontProperties);
                                            canvas.Font = GetFont("Font", FontProperties);
                                            break;

                                        case 7: //RemoveFont
                                            // RemoveFont, RemoveBrush and RemovePen set the
                                            // property to null, which clears whatever an earlier
                                            // Font, Brush or Pen element assigned.
                                            canvas.Font = null;
                                            break;

                                        case 8: //Brush
                                            PropertyCollection BrushProperties = new PropertyCollection();
                                            LoadBrush("Brush", string.Empty, BrushProperties);
                                            canvas.Brush = GetBrush("Brush", BrushProperties);
                                            break;

                                        case 9: //RemoveBrush
                                            canvas.Brush = null;
                                            break;

                                        case 10: //Pen
                                            // Brush and Pen follow the same pattern as Font: a
                                            // fresh collection is filled and converted straight
                                            // into the value assigned to the canvas.
                                            PropertyCollection PenProperties = new PropertyCollection();
                                            LoadPen("Pen", string.Empty, PenProperties);
                                            canvas.Pen = GetPen("Pen", PenProperties);
                                            break;

                                        case 11: //RemovePen
                                            canvas.Pen = null;
                                            break;

                                        case 12: //TextPosition
                                            // X and Y each fall back to 0 when absent, so an empty
                                            // TextPosition element sets the position to (0, 0).
                                            float TextPositionX = GetAttribute("X", 0.0f);
                                            float TextPositionY = GetAttribute("Y", 0.0f);
                                            canvas.TextPosition = new Point(TextPositionX, TextPositionY);
                                            break;

                                        case 13: //CharSpacing
                                            canvas.CharSpacing = GetAttribute("Value", 0.0f);
                                            break;

                                        case 14: //AlternateFill
                                            // The default here is true, so an AlternateFill
                                            // element without a Value attribute turns the option
                                            // on instead of leaving it unchanged.
                                            canvas.AlternateFill = GetAttribute("Value", true);
                                            break;

                                        case 15: //SaveClip
                                            // The rectangle is passed straight to SaveClip.
                                            // RestoreClip, SaveState and RestoreState take no
                                            // attributes, so any pairing between saves and
                                            // restores depends only on the order of elements in
                                            // the document.
                                            float SaveClipX = GetAttribute("X", 0.0f);
                                            float SaveClipY = GetAttribute("Y", 0.0f);
                                            float SaveClipWidth = GetAttribute("Width", 0.0f);
                                            float SaveClipHeight = GetAttribute("Height", 0.0f);
                                            canvas.SaveClip(SaveClipX, SaveClipY, SaveClipWidth, SaveClipHeight);
                                            break;

                                        case 16: //RestoreClip
                                            canvas.RestoreClip();
                                            break;

                                        case 17: //SaveState
                                            canvas.SaveState();
                                            break;

                                        case 18: //RestoreState
                                            canvas.RestoreState();
                                            break;

                                        case 19: //Transform
                                            // The defaults 1, 0, 0, 1, 0, 0 are the identity
                                            // matrix, so omitted components leave that part
                                            // unchanged. For example, an element with only
                                            // OffsetX="10" yields Matrix(1, 0, 0, 1, 10, 0).
                                            float TransformM11 = GetAttribute("M11", 1.0f);
                                            float TransformM12 = GetAttribute("M12", 0.0f);
                                            float TransformM21 = GetAttribute("M21", 0.0f);
                                            float TransformM22 = GetAttribute("M22", 1.0f);
                                            float TransformOffsetX = GetAttribute("OffsetX", 0.0f);
                                            float TransformOffsetY = GetAttribute("OffsetY", 0.0f);
                                            canvas.Transform(new Matrix(TransformM11, TransformM12, TransformM21, TransformM22, TransformOffsetX, TransformOffsetY));
                                            break;

                                        case 20: //StartHyperlink
                                            // A Reference attribute chooses the reference
                                            // overload. When it is absent, the page-and-position
                                            // overload is used instead, and a bare StartHyperlink
                                            // element resolves to page index 0 at (0, 0).
                                            string StartHyperlinkReference = GetAttribute("Reference", (string)null);

                                            if (StartHyperlinkReference != null)
                                            {
                                                ((IGraphics)canvas).StartHyperlink(StartHyperlinkReference);
                                            }
                                            else
                                            {
                                                int StartHyperlinkPageIndex = GetAttribute("PageIndex", 0);
                                                float StartHyperlinkX = GetAttribute("X", 0.0f);
                                                float StartHyperlinkY = GetAttribute("Y", 0.0f);
                                                ((IGraphics)canvas).StartHyperlink(StartHyperlinkPageIndex, StartHyperlinkX, StartHyperlinkY);
                                            }
                                            break;

                                        case 21: //PauseHyperlink
                                            // PauseHyperlink, ResumeHyperlink and EndHyperlink
                                            // take no attributes. They act on whatever hyperlink
                                            // state earlier elements set up on the canvas.
                                            canvas.PauseHyperlink();
                                            break;

                                        case 22: //ResumeHyperlink
                                            canvas.ResumeHyperlink();
                                            break;

                                        case 23: //EndHyperlink
                                            canvas.EndHyperlink();
                                            break;

                                        case 24: //HyperlinkArea
                                            // The hyperlink area rectangle defaults to zero in
                                            // every field, so a bare HyperlinkArea element passes
                                            // a 0 by 0 area at the origin.
                                            float HyperlinkAreaX = GetAttribute("X", 0.0f);
                                            float HyperlinkAreaY = GetAttribute("Y", 0.0f);
                                            float HyperlinkAreaWidth = GetAttribute("Width", 0.0f);
                                            float HyperlinkAreaHeight = GetAttribute("Height", 0.0f);
                                            canvas.HyperlinkArea(HyperlinkAreaX, HyperlinkAreaY, HyperlinkAreaWidth, HyperlinkAreaHeight);
                                            break;

                                        case 25: //DrawString
                                            // Text is null when the attribute is missing and is
                                            // passed to DrawString as it is.
                                            string DrawStringText = GetAttribute("Text", (string)null);

                                            // The positioned overload is used only when both X and
                                            // Y are present. If either one is missing, no
                                            // coordinate is read and the text-only overload is
                                            // called.
                                            if (ContainsAttribute("X") && ContainsAttribute("Y"))
                                            {
                                                float DrawStringX = GetAttribute("X", 0.0f);
                                                float DrawStringY = GetAttribute("Y", 0.0f);
                                                ((IGraphics)canvas).DrawString(DrawStringX, DrawStringY, DrawStringText);
                                            }
                                            else
                                            {
                                                ((IGraphics)canvas).DrawString(DrawStringText);
                                            }
                                            break;

                                        case 26: //DrawSpacing
                                            // Value defaults to 0 when the attribute is absent.
                                            float DrawSpacingValue = GetAttribute("Value", 0.0f);
                                            canvas.DrawSpacing(DrawSpacingValue);
                                            break;

                                        case 27: //DrawRectangle
                                            float DrawRectangleX = GetAttribute("X", 0.0f);
                                            float DrawRectangleY = GetAttribute("Y", 0.0f);
                                            float DrawRectangleWidth = GetAttribute("Width", 0.0f);
                                            float DrawRectangleHeight = GetAttribute("Height", 0.0f);
                                            // Enum.Parse is case-sensitive and throws
                                            // ArgumentException for a name that is not a PaintMode
                                            // member. It also accepts a numeric string. When Mode
                                            // is absent, the default "Stroke" is parsed. Every
                                            // shape below that takes a Mode reads it the same way.
                                            PaintMode DrawRectangleMode = (PaintMode)Enum.Parse(typeof(PaintMode), GetAttribute("Mode", "Stroke"));
                                            ((IGraphics)canvas).DrawRectangle(DrawRectangleX, DrawRectangleY, DrawRectangleWidth, DrawRectangleHeight, DrawRectangleMode);
                                            break;

                                        case 28: //DrawRoundRect
                                            // EW and EH default to 0 like the rectangle fields,
                                            // and both are passed to DrawRoundRect after the
                                            // rectangle.
                                            float DrawRoundRectX = GetAttribute("X", 0.0f);
                                            float DrawRoundRectY = GetAttribute("Y", 0.0f);
                                            float DrawRoundRectWidth = GetAttribute("Width", 0.0f);
                                            float DrawRoundRectHeight = GetAttribute("Height", 0.0f);
                                            float DrawRoundRectEW = GetAttribute("EW", 0.0f);
                                            float DrawRoundRectEH = GetAttribute("EH", 0.0f);
                                            PaintMode DrawRoundRectMode = (PaintMode)Enum.Parse(typeof(PaintMode), GetAttribute("Mode", "Stroke"));
                                            ((IGraphics)canvas).DrawRoundRect(DrawRoundRectX, DrawRoundRectY, DrawRoundRectWidth, DrawRoundRectHeight, DrawRoundRectEW, DrawRoundRectEH, DrawRoundRectMode);
                                            break;

                                        case 29: //DrawLine
                                            // The two endpoints are read separately, and any
                                            // missing coordinate becomes 0.
                                            float DrawLineX1 = GetAttribute("X1", 0.0f);
                                            float DrawLineY1 = GetAttribute("Y1", 0.0f);
                                            float DrawLineX2 = GetAttribute("X2", 0.0f);
                                            float DrawLineY2 = GetAttribute("Y2", 0.0f);
                                            canvas.DrawLine(DrawLineX1, DrawLineY1, DrawLineX2, DrawLineY2);
                                            break;

                                        case 30: //DrawLines
                                            // The Points attribute is turned into a
                                            // PointCollection by PointCollection.Parse, and its
                                            // array is passed to DrawLines. No Mode is read for
                                            // this element.
                                            PointCollection Points1 = PointCollection.Parse(GetAttribute("Points", (string)null));
                                            canvas.DrawLines(Points1.ToArray());
                                            break;

                                        case 31: //DrawPolygon
                                            // DrawPolygon takes the same Points format as
                                            // DrawLines, plus the parsed Mode.
                                            PointCollection Points2 = PointCollection.Parse(GetAttribute("Points", (string)null));
                                            PaintMode Mode2 = (PaintMode)Enum.Parse(typeof(PaintMode), GetAttribute("Mode", "Stroke"));
                                            ((IGraphics)canvas).DrawPolygon(Points2.ToArray(), Mode2);
                                            break;

                                        case 32: //DrawEllipse
                                            // Ellipse, arc, pie and chord all take a bounding
                                            // rectangle. The last three also take StartAngle and
                                            // EndAngle, which default to 0.
                                            float DrawEllipseX = GetAttribute("X", 0.0f);
                                            float DrawEllipseY = GetAttribute("Y", 0.0f);
                                            float DrawEllipseWidth = GetAttribute("Width", 0.0f);
                                            float DrawEllipseHeight = GetAttribute("Height", 0.0f);
                                            PaintMode DrawEllipseMode = (PaintMode)Enum.Parse(typeof(PaintMode), GetAttribute("Mode", "Stroke"));
                                            ((IGraphics)canvas).DrawEllipse(DrawEllipseX, DrawEllipseY, DrawEllipseWidth, DrawEllipseHeight, DrawEllipseMode);
                                            break;

                                        case 33: //DrawArc
                                            // The arc's StartAngle and EndAngle are passed
                                            // unchanged to DrawArc together with its parsed Mode.
                                            float DrawArcX = GetAttribute("X", 0.0f);
                                            float DrawArcY = GetAttribute("Y", 0.0f);
                                            float DrawArcWidth = GetAttribute("Width", 0.0f);
                                            float DrawArcHeight = GetAttribute("Height", 0.0f);
                                            float DrawArcStartAngle = GetAttribute("StartAngle", 0.0f);
                                            float DrawArcEndAngle = GetAttribute("EndAngle", 0.0f);
                                            PaintMode DrawArcMode = (PaintMode)Enum.Parse(typeof(PaintMode), GetAttribute("Mode", "Stroke"));
                                            ((IGraphics)canvas).DrawArc(DrawArcX, DrawArcY, DrawArcWidth, DrawArcHeight, DrawArcStartAngle, DrawArcEndAngle, DrawArcMode);
                                            break;

                                        case 34: //DrawPie
                                            // Pie reads exactly the same attributes as arc and
                                            // differs only in the canvas call it makes.
                                            float DrawPieX = GetAttribute("X", 0.0f);
                                            float DrawPieY = GetAttribute("Y", 0.0f);
                                            float DrawPieWidth = GetAttribute("Width", 0.0f);
                                            float DrawPieHeight = GetAttribute("Height", 0.0f);
                                            float DrawPieStartAngle = GetAttribute("StartAngle", 0.0f);
                                            float DrawPieEndAngle = GetAttribute("EndAngle", 0.0f);
                                            PaintMode DrawPieMode = (PaintMode)Enum.Parse(typeof(PaintMode), GetAttribute("Mode", "Stroke"));
                                            ((IGraphics)canvas).DrawPie(DrawPieX, DrawPieY, DrawPieWidth, DrawPieHeight, DrawPieStartAngle, DrawPieEndAngle, DrawPieMode);
                                            break;

                                        case 35: //DrawChord
                                            // Chord reads exactly the same attributes as arc and
                                            // pie.
                                            float DrawChordX = GetAttribute("X", 0.0f);
                                            float DrawChordY = GetAttribute("Y", 0.0f);
                                            float DrawChordWidth = GetAttribute("Width", 0.0f);
                                            float DrawChordHeight = GetAttribute("Height", 0.0f);
                                            float DrawChordStartAngle = GetAttribute("StartAngle", 0.0f);
                                            float DrawChordEndAngle = GetAttribute("EndAngle", 0.0f);
                                            PaintMode DrawChordMode = (PaintMode)Enum.Parse(typeof(PaintMode), GetAttribute("Mode", "Stroke"));
                                            ((IGraphics)canvas).DrawChord(DrawChordX, DrawChordY, DrawChordWidth, DrawChordHeight, DrawChordStartAngle, DrawChordEndAngle, DrawChordMode);
                                            break;

                                        case 36: //DrawCurve
                                            PointCollection DrawCurvePoints = PointCollection.Parse(GetAttribute("Points", (string)null));
                                            // Tension defaults to 0 and is passed unchanged to
                                            // DrawCurve together with the parsed points.
                                            float DrawCurveTension = GetAttribute("Tension", 0f);
                                            canvas.DrawCurve(DrawCurvePoints.ToArray(), DrawCurveTension);
                                            break;

                                        case 37: //DrawClosedCurve
                                            PointCollection DrawClosedCurvePoints = PointCollection.Parse(GetAttribute("Points", (string)null));
                                            float DrawClosedCurveTension = GetAttribute("Tension", 0f);
                                            // The closed curve adds a parsed Mode, while the open
                                            // curve above has none.
                                            PaintMode DrawClosedCurveMode = (PaintMode)Enum.Parse(typeof(PaintMode), GetAttribute("Mode", "Stroke"));
                                            ((IGraphics)canvas).DrawClosedCurve(DrawClosedCurvePoints.ToArray(), DrawClosedCurveTension, DrawClosedCurveMode);
                                            break;

                                        case 38: //DrawBezier
                                            // The four control points are read as separate X/Y
                                            // attributes rather than as a Points list, and each
                                            // missing one becomes 0.
                                            float DrawBezierX1 = GetAttribute("X1", 0.0f);
                                            float DrawBezierY1 = GetAttribute("Y1", 0.0f);
                                            float DrawBezierX2 = GetAttribute("X2", 0.0f);
                                            float DrawBezierY2 = GetAttribute("Y2", 0.0f);
                                            float DrawBezierX3 = GetAttribute("X3", 0.0f);
                                            float DrawBezierY3 = GetAttribute("Y3", 0.0f);
                                            float DrawBezierX4 = GetAttribute("X4", 0.0f);
                                            float DrawBezierY4 = GetAttribute("Y4", 0.0f);
                                            canvas.DrawBezier(DrawBezierX1, DrawBezierY1, DrawBezierX2, DrawBezierY2, DrawBezierX3, DrawBezierY3, DrawBezierX4, DrawBezierY4);
                                            break;

                                        case 39: //DrawBeziers
                                            // DrawBeziers takes the whole point list from a single
                                            // Points attribute, plus a Mode.
                                            PointCollection DrawBeziersPoints = PointCollection.Parse(GetAttribute("Points", (string)null));
                                            PaintMode DrawBeziersMode = (PaintMode)Enum.Parse(typeof(PaintMode), GetAttribute("Mode", "Stroke"));
                                            ((IGraphics)canvas).DrawBeziers(DrawBeziersPoints.ToArray(), DrawBeziersMode);
                                            break;

                                        case 40: //StartShape
                                            // StartShape opens a path that the MoveTo, LineTo,
                                            // CurveTo and ClosePath elements after it add to,
                                            // until EndShape. The canvas receives these calls
                                            // strictly in document order.
                                            PaintMode StartShapeMode = (PaintMode)Enum.Parse(typeof(PaintMode), GetAttribute("Mode", "Stroke"));
                                            canvas.StartShape(StartShapeMode);
                                            break;

                                        case 41: //MoveTo
                                            float MoveToX = GetAttribute("X", 0.0f);
                                            float MoveToY = GetAttribute("Y", 0.0f);
                                            canvas.MoveTo(MoveToX, MoveToY);
                                            break;

                                        case 42: //LineTo
                                            float LineToX = GetAttribute("X", 0.0f);
                                            float LineToY = GetAttribute("Y", 0.0f);
                                            canvas.LineTo(LineToX, LineToY);
                                            break;

                                        case 43: //CurveTo
                                            // CurveTo reads three points, six coordinates in all,
                                            // with missing ones set to 0.
                                            float CurveToX1 = GetAttribute("X1", 0.0f);
                                            float CurveToY1 = GetAttribute("Y1", 0.0f);
                                            float CurveToX2 = GetAttribute("X2", 0.0f);
                                            float CurveToY2 = GetAttribute("Y2", 0.0f);
                                            float CurveToX3 = GetAttribute("X3", 0.0f);
                                            float CurveToY3 = GetAttribute("Y3", 0.0f);
                                            canvas.CurveTo(CurveToX1, CurveToY1, CurveToX2, CurveToY2, CurveToX3, CurveToY3);
                                            break;

                                        case 44: //ClosePath
                                            // ClosePath and EndShape take no attributes.
                                            canvas.ClosePath();
                                            break;

                                        case 45: //EndShape
                                            canvas.EndShape();
                                            break;

                                        case 46: //DrawImage
                                            // The image is loaded before any size attributes are
                                            // read, because its pixel size supplies the default
                                            // Width and Height.
                                            string DrawImageSource = GetAttribute("Source", (string)null);
                                            // The type is written in full because the unqualified
                                            // Converter in this class is the one whose Split and
                                            // PixelsToPoints are called.
                                            Obmevel.Graphics.Image.Converters.Converter DrawImageConverter = LoadImageConverter(Converter.Split(GetAttribute("Converter", (string)null)));
                                            Compressor DrawImageCompressor = LoadImageCompressor(Converter.Split(GetAttribute("Compressor", (string)null)));
                                            Obmevel.Graphics.Image DrawImageImg = GetImage(DrawImageSource, DrawImageConverter, DrawImageCompressor);
                                            float DrawImageX = GetAttribute("X", 0.0f);
                                            float DrawImageY = GetAttribute("Y", 0.0f);
                                            // When Width or Height is absent, the image's own
                                            // pixel width or height is converted to points and
                                            // used, so it is drawn at its own size.
                                            float DrawImageWidth = GetAttribute("Width", Converter.PixelsToPoints(DrawImageImg.Width));
                                            float DrawImageHeight = GetAttribute("Height", Converter.PixelsToPoints(DrawImageImg.Height));
                                            // TransparentColor stays null unless given. Alpha
                                            // defaults to 1.0.
                                            Color DrawImageTransparentColor = GetAttribute("TransparentColor", (Color)null);
                                            float DrawImageAlpha = GetAttribute("Alpha", 1.0f);
                                            ((IGraphics)canvas).DrawImage(DrawImageImg, DrawImageX, DrawImageY, DrawImageWidth, DrawImageHeight, DrawImageTransparentColor, DrawImageAlpha);
                                            break;
                                    }
                                    break;

                                // Only the end element mapped to symbol 1 stops the loop. This
                                // depends on every child handled above leaving the reader past its
                                // own content, so that no nested end tag with that symbol is seen
                                // here first.
                                case XmlNodeType.EndElement:
                                    switch (_canvasSymbols[_reader.Name])
                                    {
                                        case 1: //Canvas
                                            Loop = false;
                                            break;
                                    }
                                    break;
                            }
                        }
                    }
                    else return;
                }
            }

            // Each Get call builds its object from everything gathered in Properties.
            Borders CanvasBorders = GetBorders("Borders", Properties);
            Spacings CanvasSpacings = GetSpacings("Spacings", Properties);
            Paddings CanvasPaddings = GetPaddings("Paddings", Properties);
            Background CanvasBackground = GetBackground("Background", Properties);

            // A null result leaves the existing canvas value unchanged instead of clearing it.
            if (CanvasBorders != null) canvas.Borders = CanvasBorders;
            if (CanvasSpacings != null) canvas.Spacings = CanvasSpacings;
            if (CanvasPaddings != null) canvas.Paddings = CanvasPaddings;
            if (CanvasBackground != null) canvas.Background = CanvasBackground;
        }

        /// <summary>
        /// Loading the rotator from XML
        /// </summary>
        /// <param name="rotator">IRotator</param>
        private void LoadRotator(IRotator rotator)
        {
            // The rotator uses the same gather-then-build scheme as the canvas, with Alignment
            // added to the properties gathered.
            PropertyCollection Properties = new PropertyCollection();

            rotator.Width = LoadWidth(rotator.Width);
            rotator.Height = LoadHeight(rotator.Height);
            // The current Backward value is passed as the default, so it is changed only when the
            // attribute is present.
            rotator.Backward = GetAttribute("Backward", rotator.Backward);

            // Alignment is gathered in the same two steps as the other box properties: first the
            // split shorthand, then the attribute-based read.
            LoadAlignment("Alignment", Properties, Converter.Split(GetAttribute("Alignment", (string)null)));
            LoadAlignment("Alignment", "Alignment", Properties);

            LoadBorders("Borders", Properties, Converter.Split(GetAttribute("Borders", (string)null)));
            LoadBorders("Borders", "Borders", Properties);

            LoadSpacings("Spacings", Properties, Converter.Split(GetAttribute("Spacings", (string)null)));
            LoadSpacings("Spacings", "Spacings", Properties);

            LoadPaddings("Paddings", Properties, Converter.Split(GetAttribute("Paddings", (string)null)));
            LoadPaddings("Paddings", "Paddings", Properties);

            LoadBackground("Background", Properties, Converter.Split(GetAttribute("Background", (string)null)));
            LoadBackground("Background", "Background", Properties);

            // A self-closing rotator element adds no content, and only its attributes are applied.
            if (!_reader.IsEmptyElement)
            {
                bool Loop = true;

                while (Loop)
                {
                    // If Next() returns false, the method returns before Alignment and the box
                    // properties are built or assigned.
                    if (Next())
                    {
                        // The rotator's own symbol table is used here. Each loop therefore reacts
                        // only to its own names, even though LoadCanvas, called below, reads from
                        // the same reader.
                        if (_rotatorSymbols.ContainsKey(_reader.Name))
                        {
                            switch (_reader.NodeType)
                            {
                                case XmlNodeType.Element:
                                    switch (_rotatorSymbols[_reader.Name])
                                    {
                                        case 2: //Alignment
                                            LoadAlignment("Alignment", string.Empty, Properties);
                                            break;

                                        case 3: //Borders
                                            LoadBorders("Borders", string.Empty, Properties);
                                            break;

                                        case 4: //Spacings
                                            LoadSpacings("Spacings", string.Empty, Properties);
                                            break;

                                        case 5: //Paddings
                                            LoadPaddings("Paddings", string.Empty, Properties);
                                            break;

                                        case 6: //Background
                                            LoadBackground("Background", string.Empty, Properties);
                                            break;

                                        case 7: //AddQuickText
                                            // Content defaults to an empty string. The item
                                            // returned by AddQuickText is passed to LoadQuickText,
                                            // which continues reading from the same reader
                                            // position.
                                            LoadQuickText(rotator.AddQuickText(GetAttribute("Content", string.Empty)));
                                            break;

                                        case 8: //AddQuickImage
                                            // The image is built from Source, Converter and
                                            // Compressor before AddQuickImage creates the item,
                                            // and LoadQuickImage then reads the item's own
                                            // settings.
                                            string QuickImageSource = GetAttribute("Source", (string)null);
                                            Obmevel.Graphics.Image.Converters.Converter QuickImageConverter = LoadImageConverter(Converter.Split(GetAttribute("Converter", (string)null)));
                                            Compressor QuickImageCompressor = LoadImageCompressor(Converter.Split(GetAttribute("Compressor", (string)null)));
                                            Obmevel.Graphics.Image QuickImageImg = GetImage(QuickImageSource, QuickImageConverter, QuickImageCompressor);
                                            LoadQuickImage(rotator.AddQuickImage(QuickImageImg));
                                            break;

                                        case 9: //AddQuickList
                                            // Each Add call creates a child item on the rotator,
                                            // and the matching Load method reads that item's
                                            // element. Content is therefore added in document
                                            // order.
                                            LoadQuickList(rotator.AddQuickList());
                                            break;

                                        case 10: //AddQuickTable
                                            LoadQuickTable(rotator.AddQuickTable());
                                            break;

                                        case 11: //AddText
                                            LoadText(rotator.AddText());
                                            break;

                                        case 12: //AddImage
                                            // AddImage builds its image exactly like AddQuickImage
                                            // above.
                                            string ImageSource = GetAttribute("Source", (string)null);
                                            Obmevel.Graphics.Image.Converters.Converter ImageConverter = LoadImageConverter(Converter.Split(GetAttribute("Converter", (string)null)));
                                            Compressor ImageCompressor = LoadImageCompressor(Converter.Split(GetAttribute("Compressor", (string)null)));
                                            Obmevel.Graphics.Image ImageImg = GetImage(ImageSource, ImageConverter, ImageCompressor);
                                            LoadImage(rotator.AddImage(ImageImg));
                                            break;

                                        case 13: //AddMetafile
                                            // The metafile comes from GetMetafile using the Source
                                            // attribute, which is null when absent.
                                            LoadMetafile(rotator.AddMetafile(GetMetafile(GetAttribute("Source", (string)null))));
                                            break;

                                        case 14: //AddRule
                                            LoadRule(rotator.AddRule());
                                            break;

                                        case 15: //AddGap
                                            LoadGap(rotator.AddGap());
                                            break;

                                        case 16: //AddBand
                                            LoadBand(rotator.AddBand());
                                            break;

                                        case 17: //AddTable
                                            LoadTable(rotator.AddTable());
                                            break;

                                        case 18: //AddGrid
                                            LoadGrid(rotator.AddGrid());
                                            break;

                                        case 19: //AddFlow
                                            LoadFlow(rotator.AddFlow());
                                            break;

                                        case 20: //AddList
                                            LoadList(rotator.AddList());
                                            break;

                                        case 21: //AddTree
                                            LoadTree(rotator.AddTree());
                                            break;

                                        case 22: //AddSite
                                            LoadSite(rotator.AddSite());
                                            break;

                                        case 23: //AddCanvas
                                            // A nested canvas is read by LoadCanvas with its own
                                            // symbol table. Control comes back here after that
                                            // call returns.
                                            LoadCanvas(rotator.AddCanvas());
                                            break;

                                        case 24: //AddContainer
                                            // Name is null when the attribute is absent and is
                                            // passed as it is to AddContainer.
                                            LoadContainer(rotator.AddContainer(GetAttribute("Name", (string)null)));
                                            break;

                                        case 25: //AddCondition
                                            // The container is looked up in _containers by the
                                            // Container attribute's name, so an entry with that
                                            // name must already be there when this element is
                                            // read. Fit defaults to false.
                                            LoadCondition(rotator.AddCondition(_containers[GetAttribute("Container", (string)null)], GetAttribute("Fit", false)));
                                            break;

                                        case 26: //AddStretcher
                                            LoadStretcher(rotator.AddStretcher());
                                            break;
                                    }
                                    break;

                                case XmlNodeType.EndElement:
                                    // Only this rotator's end element (symbol 1) ends the loop.
                                    // Any other end tag listed in the table is ignored.
                                    switch (_rotatorSymbols[_reader.Name])
                                    {
                                        case 1: //Rotator
                                            Loop = false;
                                            break;
                                    }
                                    break;
                            }
                        }
                    }
                    else return;
                }
            }

            // Alignment and the box properties are built only after all children have been read,
            // so child Alignment or Borders elements anywhere in the body are included.
            ContentAlignment RotatorAlignment = GetContentAlignment("Alignment", Properties);
            Borders RotatorBorders = GetBorders("Borders", Properties);
            Spacings RotatorSpacings = GetSpacings("Spacings", Properties);
            Paddings RotatorPaddings = GetPaddings("Paddings", Properties);
            Background RotatorBackground = GetBackground("Background", Properties);

            // A null result leaves the rotator's current value unchanged, as with the canvas.
            if (RotatorAlignment != null) rotator.Alignment = RotatorAlignment;
            if (RotatorBorders != null) rotator.Borders = RotatorBorders;
            if (RotatorSpacings != null) rotator.Spacings = RotatorSpacings;
            if (RotatorPaddings != null) rotator.Paddings = RotatorPaddings;
            if (RotatorBackground != null) rotator.Background = RotatorBackground;
        }

        #endregion
    }

    #endregion
}
