using System.IO;
using Obmevel.Graphics;

namespace Obmevel.Readers.LEAF
{
    internal class Page : IPage
    {
        #region Private Fields

        private Document _document;

        private float _width;

        private float _height;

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

        public void Read(Reader reader)
        {
            _width = reader.ReadFloat();

            _height = reader.ReadFloat();

            _stream = reader.ReadStream();

            _stream.Position = 0;

            _stream = _document.Compressor.Inflate(_stream);

            _stream.Position = 0;
        }

        public void Render(IGraphics graphics)
        {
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
                    case 1:
                        {
                            int index = reader.ReadInt();

                            float size = reader.ReadFloat();

                            graphics.Font = _document.GetFont(index, size);

                            break;
                        }
                    case 2:
                        {
                            graphics.Font = null;

                            break;
                        }
                    case 3:
                        {
                            int index = reader.ReadInt();

                            graphics.Brush = _document.GetBrush(index);

                            break;
                        }
                    case 4:
                        {
                            graphics.Brush = null;

                            break;
                        }
                    case 5:
                        {
                            int index = reader.ReadInt();

                            graphics.Pen = _document.GetPen(index);

                            break;
                        }
                    case 6:
                        {
                            graphics.Pen = null;

                            break;
                        }
                    case 7:
                        {
                            float spacing = reader.ReadFloat();

                            graphics.CharSpacing = spacing;

                            break;
                        }
                    case 8:
                        {
                            bool value = reader.ReadBoolean();

                            graphics.AlternateFill = value;

                            break;
                        }
                    case 9:
                        {
                            float left = reader.ReadFloat();
                            float top = reader.ReadFloat();
                            float width = reader.ReadFloat();
                            float height = reader.ReadFloat();

                            graphics.SaveClip(left, top, width, height);

                            break;
                        }
                    case 10:
                        {
                            graphics.RestoreClip();

                            break;
                        }
                    case 11:
                        {
                            graphics.SaveState();

                            break;
                        }
                    case 12:
                        {
                            graphics.RestoreState();

                            break;
                        }
                    case 13:
                        {
                            float m11 = reader.ReadFloat();
                            float m12 = reader.ReadFloat();
                            float m21 = reader.ReadFloat();
                            float m22 = reader.ReadFloat();
                            float dx = reader.ReadFloat();
                            float dy = reader.ReadFloat();

                            graphics.Transform(new Matrix(m11, m12, m21, m22, dx, dy));

                            break;
                        }
                    case 14:
                        {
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
                    case 15:
                        {
                            graphics.EndHyperlink();

                            break;
                        }
                    case 16:
                        {
                            float left = reader.ReadFloat();

                            float top = reader.ReadFloat();

                            float width = reader.ReadFloat();

                            float height = reader.ReadFloat();

                            graphics.HyperlinkArea(left, top, width, height);

                            break;
                        }
                    case 17:
                        {
                            float x = reader.ReadFloat();
                            float y = reader.ReadFloat();

                            string text;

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
                    case 18:
                        {
                            float left = reader.ReadFloat();
                            float top = reader.ReadFloat();
                            float width = reader.ReadFloat();
                            float height = reader.ReadFloat();
                            PaintMode mode = (PaintMode)(byte)reader.ReadByte();

                            graphics.DrawRectangle(left, top, width, height, mode);

                            break;
                        }
                    case 19:
                        {
                            float left = reader.ReadFloat();
                            float top = reader.ReadFloat();
                            float width = reader.ReadFloat();
                            float height = reader.ReadFloat();
                            float rx = reader.ReadFloat();
                            float ry = reader.ReadFloat();
                            PaintMode mode = (PaintMode)(byte)reader.ReadByte();

                            graphics.DrawRoundRect(left, top, width, height, rx, ry, mode);

                            break;
                        }
                    case 20:
                        {
                            float x1 = reader.ReadFloat();
                            float y1 = reader.ReadFloat();
                            float x2 = reader.ReadFloat();
                            float y2 = reader.ReadFloat();

                            graphics.DrawLine(x1, y1, x2, y2);

                            break;
                        }
                    case 21:
                        {
                            PointCollection points = reader.ReadPoints();

                            graphics.DrawLines(points);

                            break;
                        }
                    case 22:
                        {
                            PointCollection points = reader.ReadPoints();
                            PaintMode mode = (PaintMode)(byte)reader.ReadByte();

                            graphics.DrawPolygon(points, mode);

                            break;
                        }
                    case 23:
                        {
                            float left = reader.ReadFloat();
                            float top = reader.ReadFloat();
                            float width = reader.ReadFloat();
                            float height = reader.ReadFloat();
                            PaintMode mode = (PaintMode)(byte)reader.ReadByte();

                            graphics.DrawEllipse(left, top, width, height, mode);

                            break;
                        }
                    case 24:
                        {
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
                    case 25:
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
                    case 26:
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
                    case 27:
                        {
                            PointCollection points = reader.ReadPoints();
                            float tension = reader.ReadFloat();

                            graphics.DrawCurve(points, tension);

                            break;
                        }
                    case 28:
                        {
                            PointCollection points = reader.ReadPoints();
                            float tension = reader.ReadFloat();
                            PaintMode mode = (PaintMode)(byte)reader.ReadByte();

                            graphics.DrawClosedCurve(points, tension, mode);

                            break;
                        }
                    case 29:
                        {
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
                    case 30:
                        {
                            PointCollection points = reader.ReadPoints();
                            PaintMode mode = (PaintMode)(byte)reader.ReadByte();

                            graphics.DrawBeziers(points, mode);

                            break;
                        }
                    case 31:
                        {
                            PaintMode mode = (PaintMode)(byte)reader.ReadByte();

                            graphics.StartShape(mode);

                            break;
                        }
                    case 32:
                        {
                            float x = reader.ReadFloat();
                            float y = reader.ReadFloat();

                            graphics.MoveTo(x, y);

                            break;
                        }
                    case 33:
                        {
                            float x = reader.ReadFloat();
                            float y = reader.ReadFloat();

                            graphics.LineTo(x, y);

                            break;
                        }
                    case 34:
                        {
                            float x1 = reader.ReadFloat();
                            float y1 = reader.ReadFloat();
                            float x2 = reader.ReadFloat();
                            float y2 = reader.ReadFloat();
                            float x3 = reader.ReadFloat();
                            float y3 = reader.ReadFloat();

                            graphics.CurveTo(x1, y1, x2, y2, x3, y3);

                            break;
                        }
                    case 35:
                        {
                            graphics.ClosePath();

                            break;
                        }
                    case 36:
                        {
                            graphics.EndShape();

                            break;
                        }
                    case 37:
                        {
                            int id = reader.ReadInt();

                            Image image = _document.GetImage(id);

                            float left = reader.ReadFloat();
                            float top = reader.ReadFloat();
                            float width = reader.ReadFloat();
                            float height = reader.ReadFloat();

                            graphics.DrawImage(image, left, top, width, height);

                            break;
                        }
                    case 38:
                        {
                            graphics.Flush();

                            break;
                        }
                }
            }
        }
        #endregion
    }
}
