/*
 * Holds one LEAF page and replays its drawing commands onto an IGraphics target. Read takes the
 * page size and a compressed command block from the document stream and keeps the inflated result.
 * Render walks that block from the start, reading one command byte and its operands at each step,
 * and passes them to the matching graphics call. Fonts, brushes, pens and images are looked up by
 * index in the owning Document. Each command's operand layout is fixed, so the bytes written and
 * the reads below must agree exactly.
 */
using System.IO;
using Obmevel.Graphics;
using Functions = Obmevel.LEAF.Graphics.Functions;

namespace Obmevel.Readers.LEAF
{
    internal class Page : IPage
    {
        #region Private Fields

        /// <summary>
        /// The owning document, used for resource lookups, the shared inflater and the version
        /// check in DrawString.
        /// </summary>
        private Document _document;

        private float _width;

        private float _height;

        /// <summary>
        /// The inflated command bytes. Read sets them, and each Render rewinds them, so a page can
        /// be rendered any number of times.
        /// </summary>
        private Stream _stream;

        #endregion

        #region Constructors

        public Page(Document document)
        {
            _document = document;
        }

        #endregion

        #region Public Properties

        public Document Document
        {
            get { return _document; }
        }

        public float Width
        {
            get { return _width; }
        }

        public float Height
        {
            get { return _height; }
        }

        #endregion

        #region Public Methods

        /// <summary>
        /// Width and height come first, then a length-prefixed compressed block. The first rewind
        /// is needed because ReadStream leaves the position at the end. The second prepares the
        /// inflated stream for Render.
        /// </summary>
        public void Read(Reader reader)
        {
            _width = reader.ReadFloat();

            _height = reader.ReadFloat();

            _stream = reader.ReadStream();

            _stream.Position = 0;

            _stream = _document.Compressor.Inflate(_stream);

            _stream.Position = 0;
        }

        /// <summary>
        /// Reads until ReadByte returns -1 at the end of the page stream. A byte that matches no
        /// command is skipped on its own, so each known command must consume exactly its operands,
        /// or the bytes that follow are taken as commands.
        /// </summary>
        public void Render(IGraphics graphics)
        {
            // A fresh Reader over the page's own stream keeps rendering apart from the document
            // stream and its position.
            Reader reader = new Reader(_stream);

            reader.Stream.Position = 0;

            while (true)
            {
                int cmd = reader.ReadByte();

                if (cmd == -1)
                {
                    break;
                }

                switch (cmd)
                {
                    // The font is looked up by both index and size. An unknown index sets a null
                    // font, the same result as ResetFont.
                    case Functions.SetFont:
                        {
                            int index = reader.ReadInt();

                            float size = reader.ReadFloat();

                            graphics.Font = _document.GetFont(index, size);

                            break;
                        }
                    case Functions.ResetFont:
                        {
                            graphics.Font = null;

                            break;
                        }
                    // A brush needs only an index, because its type and colors were fixed when the
                    // document loaded. An unknown index gives null.
                    case Functions.SetBrush:
                        {
                            int index = reader.ReadInt();

                            graphics.Brush = _document.GetBrush(index);

                            break;
                        }
                    case Functions.ResetBrush:
                        {
                            graphics.Brush = null;

                            break;
                        }
                    // A pen is resolved the same way as a brush. Width, dash and joins come from
                    // the pen chunk, not from the page.
                    case Functions.SetPen:
                        {
                            int index = reader.ReadInt();

                            graphics.Pen = _document.GetPen(index);

                            break;
                        }
                    // Reset commands carry no operands and clear the matching graphics setting to
                    // null.
                    case Functions.ResetPen:
                        {
                            graphics.Pen = null;

                            break;
                        }
                    // The spacing float is passed through unchanged; its effect is up to the
                    // graphics target.
                    case Functions.CharSpacing:
                        {
                            float spacing = reader.ReadFloat();

                            graphics.CharSpacing = spacing;

                            break;
                        }
                    case Functions.AlternateFill:
                        {
                            // A one-byte flag in which any non-zero value, including -1 at the end
                            // of the stream, turns alternate fill on.
                            bool value = reader.ReadBoolean();

                            graphics.AlternateFill = value;

                            break;
                        }
                    case Functions.SaveClip:
                        {
                            // The clip box is read as left, top, width and height; RestoreClip
                            // below carries no operands.
                            float left = reader.ReadFloat();
                            float top = reader.ReadFloat();
                            float width = reader.ReadFloat();
                            float height = reader.ReadFloat();

                            graphics.SaveClip(left, top, width, height);

                            break;
                        }
                    case Functions.RestoreClip:
                        {
                            graphics.RestoreClip();

                            break;
                        }
                    // SaveState and RestoreState carry no operands; matching them is left to the
                    // command stream and the target.
                    case Functions.SaveState:
                        {
                            graphics.SaveState();

                            break;
                        }
                    case Functions.RestoreState:
                        {
                            graphics.RestoreState();

                            break;
                        }
                    case Functions.Transform:
                        {
                            // Six floats in m11, m12, m21, m22, dx, dy order, the same layout
                            // Reader.ReadMatrix uses for brush transforms.
                            float m11 = reader.ReadFloat();
                            float m12 = reader.ReadFloat();
                            float m21 = reader.ReadFloat();
                            float m22 = reader.ReadFloat();
                            float dx = reader.ReadFloat();
                            float dy = reader.ReadFloat();

                            graphics.Transform(new Matrix(m11, m12, m21, m22, dx, dy));

                            break;
                        }
                    case Functions.StartHyperlink:
                        {
                            // The flag chooses the operand form. True is followed by a destination
                            // string, and false by an integer id plus left and top floats.
                            bool hasDestination = reader.ReadBoolean();

                            string destination;

                            if (hasDestination)
                            {
                                destination = reader.ReadString();

                                graphics.StartHyperlink(destination);
                            }
                            else
                            {
                                int id = reader.ReadInt();
                                float left = reader.ReadFloat();
                                float top = reader.ReadFloat();

                                graphics.StartHyperlink(id, left, top);
                            }

                            break;
                        }
                    // EndHyperlink carries no operands.
                    case Functions.EndHyperlink:
                        {
                            graphics.EndHyperlink();

                            break;
                        }
                    case Functions.HyperlinkArea:
                        {
                            // The area is a box read as left, top, width and height.
                            float left = reader.ReadFloat();

                            float top = reader.ReadFloat();

                            float width = reader.ReadFloat();

                            float height = reader.ReadFloat();

                            graphics.HyperlinkArea(left, top, width, height);

                            break;
                        }
                    case Functions.DrawString:
                        {
                            // The text position comes before the text itself.
                            float x = reader.ReadFloat();
                            float y = reader.ReadFloat();

                            string text;

                            // Version 1.0 stores text as 16-bit characters with the high byte
                            // first, and any other version stores UTF-8. The length then counts
                            // bytes rather than characters, so "é" has length 1 in version 1.0 and
                            // 2 otherwise.
                            if (_document.Info.Version == 1.0)
                            {
                                text = reader.ReadString();
                            }
                            else
                            {
                                text = reader.ReadUTF8String();
                            }

                            graphics.DrawString(x, y, text);

                            break;
                        }
                    case Functions.DrawRectangle:
                        {
                            float left = reader.ReadFloat();
                            float top = reader.ReadFloat();
                            float width = reader.ReadFloat();
                            float height = reader.ReadFloat();
                            // The mode byte is cast through byte, so a -1 at the end of the stream
                            // becomes 255 before the PaintMode cast.
                            PaintMode mode = (PaintMode)(byte)reader.ReadByte();

                            graphics.DrawRectangle(left, top, width, height, mode);

                            break;
                        }
                    case Functions.DrawRoundRect:
                        {
                            float left = reader.ReadFloat();
                            float top = reader.ReadFloat();
                            float width = reader.ReadFloat();
                            float height = reader.ReadFloat();
                            // A rounded rectangle adds the corner radii rx and ry after its box,
                            // then the mode.
                            float rx = reader.ReadFloat();
                            float ry = reader.ReadFloat();
                            PaintMode mode = (PaintMode)(byte)reader.ReadByte();

                            graphics.DrawRoundRect(left, top, width, height, rx, ry, mode);

                            break;
                        }
                    case Functions.DrawLine:
                        {
                            // Lines carry no paint mode, unlike the closed shapes that follow.
                            float x1 = reader.ReadFloat();
                            float y1 = reader.ReadFloat();
                            float x2 = reader.ReadFloat();
                            float y2 = reader.ReadFloat();

                            graphics.DrawLine(x1, y1, x2, y2);

                            break;
                        }
                    case Functions.DrawLines:
                        {
                            // A point list is an int count followed by x, y float pairs, and it
                            // stops short if the stream ends.
                            PointCollection points = reader.ReadPoints();

                            graphics.DrawLines(points);

                            break;
                        }
                    case Functions.DrawPolygon:
                        {
                            PointCollection points = reader.ReadPoints();
                            PaintMode mode = (PaintMode)(byte)reader.ReadByte();

                            graphics.DrawPolygon(points, mode);

                            break;
                        }
                    case Functions.DrawEllipse:
                        {
                            float left = reader.ReadFloat();
                            float top = reader.ReadFloat();
                            float width = reader.ReadFloat();
                            float height = reader.ReadFloat();
                            PaintMode mode = (PaintMode)(byte)reader.ReadByte();

                            graphics.DrawEllipse(left, top, width, height, mode);

                            break;
                        }
                    case Functions.DrawArc:
                        {
                            // Arc, pie and chord share one layout: a box, a start angle, a sweep
                            // angle, then the mode.
                            float left = reader.ReadFloat();
                            float top = reader.ReadFloat();
                            float width = reader.ReadFloat();
                            float height = reader.ReadFloat();
                            float startAngle = reader.ReadFloat();
                            float sweepAngle = reader.ReadFloat();
                            PaintMode mode = (PaintMode)(byte)reader.ReadByte();

                            graphics.DrawArc(left, top, width, height, startAngle, sweepAngle, mode);

                            break;
                        }
                    case Functions.DrawPie:
                        {
                            float left = reader.ReadFloat();
                            float top = reader.ReadFloat();
                            float width = reader.ReadFloat();
                            float height = reader.ReadFloat();
                            float startAngle = reader.ReadFloat();
                            float sweepAngle = reader.ReadFloat();
                            PaintMode mode = (PaintMode)(byte)reader.ReadByte();

                            graphics.DrawPie(left, top, width, height, startAngle, sweepAngle, mode);

                            break;
                        }
                    case Functions.DrawChord:
                        {
                            float left = reader.ReadFloat();
                            float top = reader.ReadFloat();
                            float width = reader.ReadFloat();
                            float height = reader.ReadFloat();
                            float startAngle = reader.ReadFloat();
                            float sweepAngle = reader.ReadFloat();
                            PaintMode mode = (PaintMode)(byte)reader.ReadByte();

                            graphics.DrawChord(left, top, width, height, startAngle, sweepAngle, mode);

                            break;
                        }
                    case Functions.DrawCurve:
                        {
                            // A curve carries a tension float after its points. The closed form
                            // also reads a mode.
                            PointCollection points = reader.ReadPoints();
                            float tension = reader.ReadFloat();

                            graphics.DrawCurve(points, tension);

                            break;
                        }
                    case Functions.DrawClosedCurve:
                        {
                            PointCollection points = reader.ReadPoints();
                            float tension = reader.ReadFloat();
                            PaintMode mode = (PaintMode)(byte)reader.ReadByte();

                            graphics.DrawClosedCurve(points, tension, mode);

                            break;
                        }
                    case Functions.DrawBezier:
                        {
                            // A single Bezier takes four explicit x, y pairs and no mode.
                            float x1 = reader.ReadFloat();
                            float y1 = reader.ReadFloat();
                            float x2 = reader.ReadFloat();
                            float y2 = reader.ReadFloat();
                            float x3 = reader.ReadFloat();
                            float y3 = reader.ReadFloat();
                            float x4 = reader.ReadFloat();
                            float y4 = reader.ReadFloat();

                            graphics.DrawBezier(x1, y1, x2, y2, x3, y3, x4, y4);

                            break;
                        }
                    case Functions.DrawBeziers:
                        {
                            // A Bezier chain takes a point list followed by a mode.
                            PointCollection points = reader.ReadPoints();
                            PaintMode mode = (PaintMode)(byte)reader.ReadByte();

                            graphics.DrawBeziers(points, mode);

                            break;
                        }
                    case Functions.StartShape:
                        {
                            // StartShape opens a path that MoveTo, LineTo, CurveTo and ClosePath
                            // extend until EndShape. The mode is given only here, at the start.
                            PaintMode mode = (PaintMode)(byte)reader.ReadByte();

                            graphics.StartShape(mode);

                            break;
                        }
                    case Functions.MoveTo:
                        {
                            float x = reader.ReadFloat();
                            float y = reader.ReadFloat();

                            graphics.MoveTo(x, y);

                            break;
                        }
                    case Functions.LineTo:
                        {
                            float x = reader.ReadFloat();
                            float y = reader.ReadFloat();

                            graphics.LineTo(x, y);

                            break;
                        }
                    case Functions.CurveTo:
                        {
                            // CurveTo reads three x, y pairs in order and passes them straight
                            // through.
                            float x1 = reader.ReadFloat();
                            float y1 = reader.ReadFloat();
                            float x2 = reader.ReadFloat();
                            float y2 = reader.ReadFloat();
                            float x3 = reader.ReadFloat();
                            float y3 = reader.ReadFloat();

                            graphics.CurveTo(x1, y1, x2, y2, x3, y3);

                            break;
                        }
                    case Functions.ClosePath:
                        {
                            graphics.ClosePath();

                            break;
                        }
                    case Functions.EndShape:
                        {
                            graphics.EndShape();

                            break;
                        }
                    case Functions.DrawImage:
                        {
                            // The image id comes before its box. An unknown id passes a null image
                            // to DrawImage.
                            int id = reader.ReadInt();

                            Image image = _document.GetImage(id);

                            float left = reader.ReadFloat();
                            float top = reader.ReadFloat();
                            float width = reader.ReadFloat();
                            float height = reader.ReadFloat();

                            graphics.DrawImage(image, left, top, width, height);

                            break;
                        }
                    case Functions.Flush:
                        {
                            // Flush carries no operands.
                            graphics.Flush();

                            break;
                        }
                }
            }
        }
        #endregion
    }
}
