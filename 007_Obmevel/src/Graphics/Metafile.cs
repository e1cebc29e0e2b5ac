/*
 * Reads a Windows metafile from a stream and replays its records as calls on an IGraphics. The
 * constructor works out the picture size, and Playback walks the same record list through Records.
 * It tracks the window origin and extent in a State, a stack of saved States for SaveDC and
 * RestoreDC, and an object table of pens, brushes and fonts that create, select and delete records
 * maintain. Points go through State.TranslateX and TranslateY, while lengths are scaled by
 * ScaleX/ExtentX and ScaleY/ExtentY. Both the constructor and Playback lock the stream, because
 * each moves its Position, and the stream is kept for every later Playback.
 */
using System;
using System.Collections.Generic;
using System.IO;
using Obmevel.WMF;

namespace Obmevel.Graphics
{
    /// <summary>
    /// A Windows metafile (WMF), usually with the placeable header. Width and Height are in pixels
    /// at 96 per inch; Playback draws the records onto any IGraphics.
    /// </summary>
    public class Metafile
    {
        /// <summary>
        /// Kept open for the object's lifetime; each Playback reads it again from the start.
        /// </summary>
        private Stream _stream;
        private float _width;
        private float _height;

        /// <summary>
        /// The whole file is read into memory up front, so the file is not held open afterwards.
        /// </summary>
        public Metafile(string source)
            : this(new MemoryStream(File.ReadAllBytes(source)))
        {
        }

        /// <summary>
        /// The size comes from the placeable header's box and units per inch, or else from the
        /// first SetWindowExt record.
        /// </summary>
        public Metafile(Stream stream)
        {
            if (stream == null)
                throw new ArgumentNullException("stream");
            _stream = stream;
            // Locks the same object Playback locks, so a shared stream is not repositioned by both
            // at once.
            lock (stream)
            {
                Reader reader = new Reader(stream);
                stream.Position = 0;
                // The placeable key, when present, is the first four bytes.
                if (reader.ReadUInt() == Defs.PlaceableKey)
                {
                    // Skips one 16-bit field, then reads the bounding box as left, top, right and
                    // bottom.
                    reader.ReadShort();
                    short left = reader.ReadShort();
                    short top = reader.ReadShort();
                    short right = reader.ReadShort();
                    short bottom = reader.ReadShort();
                    float inch = reader.ReadUShort();
                    // A units-per-inch value of zero would divide by zero, so 1440 is used
                    // instead.
                    if (inch <= 0) inch = 1440;
                    // Abs copes with a box stored reversed. For example, a box 2880 units wide at
                    // 1440 per inch gives 2880 * 96 / 1440 = 192 pixels.
                    _width = Math.Abs(right - left) * 96 / inch;
                    _height = Math.Abs(bottom - top) * 96 / inch;
                }
                else
                {
                    foreach (long position in Records(reader))
                    {
                        // SetWindowExt stores y before x, as WMF records store their arguments in
                        // reverse. With no such record, the size stays 0 by 0.
                        if (reader.ReadShort() == Defs.Functions.SetWindowExt)
                        {
                            _height = Math.Abs(reader.ReadShort());
                            _width = Math.Abs(reader.ReadShort());
                            break;
                        }
                    }
                }
            }
        }

        public Stream Stream
        {
            get { return _stream; }
        }

        public float Width
        {
            get { return _width; }
        }

        public float Height
        {
            get { return _height; }
        }

        /// <summary>
        /// Positions the reader on each record's function word in turn (after the record size)
        /// and yields the record start; stops at the end record or the end of the stream.
        /// </summary>
        private static IEnumerable<long> Records(Reader reader)
        {
            Stream stream = reader.Stream;
            stream.Position = 0;
            // A placeable file has its 22-byte header first (the constructor reads its first 16
            // bytes), so the standard header starts there; otherwise it starts at 0.
            if (reader.ReadUInt() == Defs.PlaceableKey)
                stream.Position = 22;
            else
                stream.Position = 0;
            // The 18-byte metafile header precedes the records.
            stream.Position += 18;
            // Six bytes are needed for a record's size and function word.
            while (stream.Position + 6 <= stream.Length)
            {
                long start = stream.Position;
                uint size = reader.ReadUInt();
                // Sizes count 16-bit words, and a record holds at least its size and function
                // (three words). A smaller value would not advance the position, so the walk ends.
                if (size < 3)
                    yield break;
                // For example, a record of 5 words at offset 100 yields 100, and the next one
                // starts at 110.
                long next = start + size * 2;
                yield return start;
                // Set after the caller has read what it needs, so however far the caller read, the
                // walk stays on record boundaries.
                stream.Position = next;
            }
        }

        /// <summary>
        /// Draws the metafile with its top-left corner at x, y; scale is in percent of one pixel
        /// per point (100 draws a 96-pixel-wide picture 96 points wide).
        /// </summary>
        public void Playback(IGraphics graphics, float x, float y, float scale, FontManager fm)
        {
            lock (_stream)
            {
                Reader reader = new Reader(_stream);
                State state = new State();
                state.X = x;
                state.Y = y;
                // The whole window extent maps onto width × scale / 100 output units. For example,
                // a 200-pixel-wide picture at scale 50 with a window extent of 1000 makes each
                // logical unit 100 / 1000 = 0.1 wide.
                state.ExtentX = _width;
                state.ExtentY = _height;
                state.ScaleX = _width * scale / 100;
                state.ScaleY = _height * scale / 100;
                Stack<State> states = new Stack<State>();
                List<WMF.Object> objects = new List<WMF.Object>();
                // Text uses the last font selected here; RestoreDC rolls back state.Font but not
                // this variable.
                WMF.Font font = null;
                // Bracketing all records keeps the pen, brush and font changes made here from
                // leaking into the caller's graphics.
                graphics.SaveState();
                foreach (long start in Records(reader))
                {
                    short function = reader.ReadShort();
                    switch (function)
                    {
                        case Defs.Functions.SetWindowOrg:
                            // Arguments come in reverse order: y first, then x.
                            state.OffsetY = reader.ReadShort();
                            state.OffsetX = reader.ReadShort();
                            break;
                        case Defs.Functions.OffsetWindowOrg:
                            state.OffsetY += reader.ReadShort();
                            state.OffsetX += reader.ReadShort();
                            break;
                        case Defs.Functions.SetWindowExt:
                            state.ExtentY = reader.ReadShort();
                            state.ExtentX = reader.ReadShort();
                            break;
                        case Defs.Functions.SaveDC:
                            // A copy, so later changes to the current state do not alter the saved
                            // one.
                            State saved = new State();
                            saved.Assign(state);
                            states.Push(saved);
                            break;
                        case Defs.Functions.RestoreDC:
                            // Pops one level, and does nothing on an empty stack; the record's own
                            // argument is not read.
                            if (states.Count > 0)
                                state.Assign(states.Pop());
                            break;
                        case Defs.Functions.CreatePenIndirect:
                            AddObject(objects, new WMF.Pen(), reader);
                            break;
                        case Defs.Functions.CreateBrushIndirect:
                            AddObject(objects, new WMF.Brush(), reader);
                            break;
                        case Defs.Functions.CreateFontIndirect:
                            AddObject(objects, new WMF.Font(), reader);
                            break;
                        // These objects are never drawn, but they still take a table slot so that
                        // later indices line up with the file's numbering.
                        case Defs.Functions.CreatePalette:
                        case Defs.Functions.CreatePatternBrush:
                        case Defs.Functions.CreateDIBPatternBrush:
                        case Defs.Functions.CreateRegion:
                            AddObject(objects, new DefaultObject(), reader);
                            break;
                        case Defs.Functions.DeleteObject:
                            // Freeing the slot lets the next created object reuse it; an index
                            // past the table is ignored.
                            int deleted = reader.ReadUShort();
                            if (deleted < objects.Count)
                                objects[deleted] = null;
                            break;
                        case Defs.Functions.SelectObject:
                            int selected = reader.ReadUShort();
                            // An index past the table, a freed slot or a placeholder object leaves
                            // the selection unchanged.
                            WMF.Object obj = selected < objects.Count ? objects[selected] : null;
                            if (obj is WMF.Pen) state.Pen = (WMF.Pen)obj;
                            else if (obj is WMF.Brush) state.Brush = (WMF.Brush)obj;
                            else if (obj is WMF.Font) state.Font = font = (WMF.Font)obj;
                            break;
                        case Defs.Functions.SetTextColor:
                            state.TextColor = reader.ReadRGBColor();
                            break;
                        case Defs.Functions.SetBkColor:
                            state.BackColor = reader.ReadRGBColor();
                            break;
                        case Defs.Functions.SetBkMode:
                            state.BackMode = reader.ReadShort();
                            break;
                        case Defs.Functions.SetTextAlign:
                            state.TextAlignment = reader.ReadShort();
                            break;
                        case Defs.Functions.SetTextCharExtra:
                            state.CharacterExtra = reader.ReadShort();
                            break;
                        case Defs.Functions.SetPolyFillMode:
                            // The fill mode is set on the graphics directly, not on State, so
                            // SaveDC and RestoreDC do not restore it.
                            graphics.AlternateFill = reader.ReadShort() == Defs.FillMode.Alternate;
                            break;
                        case Defs.Functions.MoveTo:
                            float my = state.TranslateY(reader.ReadShort());
                            state.Position = new Point(state.TranslateX(reader.ReadShort()), my);
                            break;
                        case Defs.Functions.LineTo:
                            float ly = state.TranslateY(reader.ReadShort());
                            float lx = state.TranslateX(reader.ReadShort());
                            // The current position moves whether or not a pen was available to
                            // draw the line.
                            if (Select(graphics, state))
                                graphics.DrawLine(state.Position.X, state.Position.Y, lx, ly);
                            state.Position = new Point(lx, ly);
                            break;
                        case Defs.Functions.Rectangle:
                        case Defs.Functions.Ellipse:
                        case Defs.Functions.RoundRect:
                            float eh = 0, ew = 0;
                            // RoundRect carries the corner height and width ahead of the box; they
                            // are lengths, so they are scaled, not translated.
                            if (function == Defs.Functions.RoundRect)
                            {
                                eh = Math.Abs(reader.ReadShort() * state.ScaleY / state.ExtentY);
                                ew = Math.Abs(reader.ReadShort() * state.ScaleX / state.ExtentX);
                            }
                            float bottom = state.TranslateY(reader.ReadShort());
                            float right = state.TranslateX(reader.ReadShort());
                            float top = state.TranslateY(reader.ReadShort());
                            float left = state.TranslateX(reader.ReadShort());
                            PaintMode mode;
                            if (Paint(graphics, state, out mode))
                            {
                                // Corners may come in either order; for example, a translated left
                                // of 10 and right of 4 give x 4 and width 6.
                                float bx = Math.Min(left, right), by = Math.Min(top, bottom);
                                float bw = Math.Abs(right - left), bh = Math.Abs(bottom - top);
                                if (function == Defs.Functions.Rectangle) graphics.DrawRectangle(bx, by, bw, bh, mode);
                                else if (function == Defs.Functions.Ellipse) graphics.DrawEllipse(bx, by, bw, bh, mode);
                                else graphics.DrawRoundRect(bx, by, bw, bh, ew, eh, mode);
                            }
                            break;
                        case Defs.Functions.Polygon:
                        case Defs.Functions.Polyline:
                            // The point count comes first, then an x and y pair for each point.
                            PointCollection points = ReadPoints(reader, state, reader.ReadShort());
                            if (function == Defs.Functions.Polyline)
                            {
                                if (Select(graphics, state)) graphics.DrawLines(points);
                            }
                            else if (Paint(graphics, state, out mode))
                            {
                                graphics.DrawPolygon(points, mode);
                            }
                            break;
                        case Defs.Functions.PolyPolygon:
                            // All the per-polygon counts come before any points, so they are read
                            // first and then consumed in turn; each polygon is drawn on its own
                            // with the same mode.
                            int count = reader.ReadShort();
                            short[] counts = new short[count];
                            for (int i = 0; i < count; i++) counts[i] = reader.ReadShort();
                            bool paint = Paint(graphics, state, out mode);
                            foreach (short n in counts)
                            {
                                PointCollection polygon = ReadPoints(reader, state, n);
                                if (paint) graphics.DrawPolygon(polygon, mode);
                            }
                            break;
                        case Defs.Functions.Arc:
                        case Defs.Functions.Pie:
                        case Defs.Functions.Chord:
                            // The end point, start point and bounding box are stored in that
                            // order, each with y before x.
                            float yEnd = state.TranslateY(reader.ReadShort());
                            float xEnd = state.TranslateX(reader.ReadShort());
                            float yStart = state.TranslateY(reader.ReadShort());
                            float xStart = state.TranslateX(reader.ReadShort());
                            float ab = state.TranslateY(reader.ReadShort());
                            float ar = state.TranslateX(reader.ReadShort());
                            float at = state.TranslateY(reader.ReadShort());
                            float al = state.TranslateX(reader.ReadShort());
                            float ax = Math.Min(al, ar), ay = Math.Min(at, ab), aw = Math.Abs(ar - al), ah = Math.Abs(ab - at);
                            float cx = ax + aw / 2, cy = ay + ah / 2;
                            // Angles are taken from the box centre to each point in degrees via
                            // Atan2. A point straight right of the centre gives 0, and one at a
                            // larger y on the centre line gives 90. The pair is passed to the
                            // drawing calls end first.
                            float startAngle = (float)(Math.Atan2(yStart - cy, xStart - cx) * 180 / Math.PI);
                            float endAngle = (float)(Math.Atan2(yEnd - cy, xEnd - cx) * 180 / Math.PI);
                            if (function == Defs.Functions.Arc)
                            {
                                if (Select(graphics, state)) graphics.DrawArc(ax, ay, aw, ah, endAngle, startAngle);
                            }
                            else if (Paint(graphics, state, out mode))
                            {
                                if (function == Defs.Functions.Pie) graphics.DrawPie(ax, ay, aw, ah, endAngle, startAngle, mode);
                                else graphics.DrawChord(ax, ay, aw, ah, endAngle, startAngle, mode);
                            }
                            break;
                        case Defs.Functions.TextOut:
                            int length = reader.ReadShort();
                            string text = ReadText(reader, length);
                            // Records are word-aligned, so an odd-length string is followed by one
                            // pad byte before the coordinates.
                            if ((length & 1) != 0) reader.ReadByte();
                            float ty = state.TranslateY(reader.ReadShort());
                            float tx = state.TranslateX(reader.ReadShort());
                            DrawText(graphics, state, font, fm, tx, ty, text);
                            break;
                        case Defs.Functions.ExtTextOut:
                            float ey = state.TranslateY(reader.ReadShort());
                            float ex = state.TranslateX(reader.ReadShort());
                            int textLength = reader.ReadShort();
                            // The rectangle is present only when the options ask for opaque or
                            // clipped output. Only the opaque flag has an effect here: it fills
                            // the rectangle with the background colour, and no clipping is
                            // applied.
                            short options = reader.ReadShort();
                            if ((options & (Defs.TextOut.Opaque | Defs.TextOut.Clipped)) != 0)
                            {
                                float rl = state.TranslateX(reader.ReadShort());
                                float rt = state.TranslateY(reader.ReadShort());
                                float rr = state.TranslateX(reader.ReadShort());
                                float rb = state.TranslateY(reader.ReadShort());
                                if ((options & Defs.TextOut.Opaque) != 0)
                                {
                                    graphics.Brush = new SolidColorBrush(state.BackColor);
                                    graphics.DrawRectangle(Math.Min(rl, rr), Math.Min(rt, rb), Math.Abs(rr - rl), Math.Abs(rb - rt), PaintMode.Fill);
                                }
                            }
                            // Anything stored after the text in the record is not read, because
                            // Records jumps to the next record.
                            DrawText(graphics, state, font, fm, ex, ey, ReadText(reader, textLength));
                            break;
                        case Defs.Functions.StretchDIBits:
                        case Defs.Functions.DibStretchBlt:
                            // The raster operation and source rectangle are read past but not
                            // used, so the whole bitmap is drawn into the destination box.
                            reader.ReadUInt(); // raster operation
                            if (function == Defs.Functions.StretchDIBits) reader.ReadShort(); // usage
                            reader.ReadShort(); // source height
                            reader.ReadShort(); // source width
                            reader.ReadShort(); // source y
                            reader.ReadShort(); // source x
                            // Negative destination sizes are kept here and normalised below with
                            // Min and Abs, so a flipped box still draws.
                            float dh = reader.ReadShort() * state.ScaleY / state.ExtentY;
                            float dw = reader.ReadShort() * state.ScaleX / state.ExtentX;
                            float dy = state.TranslateY(reader.ReadShort());
                            float dx = state.TranslateX(reader.ReadShort());
                            // The bitmap has no length field of its own, so its size is what
                            // remains of the record. The record size is read again at its start,
                            // and the position is then restored.
                            long here = _stream.Position;
                            _stream.Position = start;
                            uint recordSize = reader.ReadUInt();
                            _stream.Position = here;
                            // For example, a record starting at 1000 with a size of 100 words ends
                            // at 1200; if the arguments end at 1026, the bitmap is 174 bytes.
                            int dibSize = (int)(start + recordSize * 2 - here);
                            // ToBitmapFile reads header fields up to offset 36, so shorter blocks
                            // are skipped and nothing is drawn.
                            if (dibSize > 40)
                            {
                                Image image = new Image(ToBitmapFile(reader.ReadBlock(dibSize)));
                                graphics.DrawImage(image, Math.Min(dx, dx + dw), Math.Min(dy, dy + dh), Math.Abs(dw), Math.Abs(dh));
                            }
                            break;
                    }
                }
                graphics.RestoreState();
            }
        }

        /// <summary>
        /// Puts the object into the first free table slot, as the metafile's object table does.
        /// </summary>
        private static void AddObject(List<WMF.Object> objects, WMF.Object obj, Reader reader)
        {
            // The object reads its own arguments before it takes a slot.
            obj.Load(reader);
            // The lowest free slot is reused: with [pen, null, brush], a new font goes to index 1.
            int index = objects.IndexOf(null);
            if (index < 0)
                objects.Add(obj);
            else
                objects[index] = obj;
        }

        /// <summary>
        /// Sets the current pen (and brush, for shapes) on the output; false when nothing would be
        /// drawn.
        /// </summary>
        private static bool Select(IGraphics graphics, State state)
        {
            // With no pen selected, a black pen one logical unit wide is used. A null from GetPen
            // leaves the graphics with no pen, and the result is false.
            Pen pen = state.Pen != null ? state.Pen.GetPen(state) : new Pen(Colors.Black, Math.Abs(state.ScaleX / state.ExtentX));
            graphics.Pen = pen;
            return pen != null;
        }

        private static bool Paint(IGraphics graphics, State state, out PaintMode mode)
        {
            // With no brush selected, white is the fill. Select runs first so the pen is set too.
            Brush brush = state.Brush != null ? state.Brush.GetBrush() : new SolidColorBrush(Colors.White);
            bool stroke = Select(graphics, state);
            graphics.Brush = brush;
            // Brush and pen give FillStroke, brush alone gives Fill, and pen alone gives Stroke;
            // with neither, the caller draws nothing.
            mode = brush != null ? (stroke ? PaintMode.FillStroke : PaintMode.Fill) : PaintMode.Stroke;
            return brush != null || stroke;
        }

        private static PointCollection ReadPoints(Reader reader, State state, int count)
        {
            PointCollection points = new PointCollection();
            for (int i = 0; i < count; i++)
            {
                // Unlike single-point records, point arrays store x before y.
                float px = state.TranslateX(reader.ReadShort());
                points.Add(px, state.TranslateY(reader.ReadShort()));
            }
            return points;
        }

        private static string ReadText(Reader reader, int length)
        {
            // ISO-8859-1 maps each byte to the character with the same code, so exactly length
            // bytes become length characters.
            return System.Text.Encoding.GetEncoding("ISO-8859-1").GetString(reader.ReadBlock(length));
        }

        /// <summary>
        /// Draws text in the text color with the selected font; the point is moved from the
        /// alignment's reference (baseline, bottom, center, right) to the top left that
        /// IGraphics.DrawString takes, and an escapement turns the text about that point.
        /// </summary>
        private static void DrawText(IGraphics graphics, State state, WMF.Font font, FontManager fm, float x, float y, string text)
        {
            // Without a selected font, Arial 12 logical units high is used, scaled to output
            // units.
            graphics.Font = font != null ? font.GetFont(state, fm) : fm.GetFont("Arial", Math.Abs(12 * state.ScaleY / state.ExtentY), false, false);
            graphics.Brush = new SolidColorBrush(state.TextColor);
            graphics.CharSpacing = state.CharacterExtra * state.ScaleX / state.ExtentX;
            short align = state.TextAlignment;
            graphics.SaveState();
            // Escapement is in tenths of a degree, so 900 turns the text by -90 degrees about the
            // reference point. The rotation comes before the alignment shifts, so those shifts
            // follow the text's direction.
            if (font != null && font.Escapement != 0)
                graphics.Rotate(x, y, -font.Escapement / 10f);
            // Center must match all of its bits and is tested before Right; for example, text 40
            // wide, centred at x 100, starts at 80.
            if ((align & Defs.TextAlignment.Center) == Defs.TextAlignment.Center)
                x -= graphics.StringWidth(text) / 2;
            else if ((align & Defs.TextAlignment.Right) != 0)
                x -= graphics.StringWidth(text);
            // BaseLine is likewise tested in full before Bottom, and the y shifts by the ascent or
            // the full height so that it lands on the top edge.
            if ((align & Defs.TextAlignment.BaseLine) == Defs.TextAlignment.BaseLine)
                y -= graphics.FontMetrics.Ascent;
            else if ((align & Defs.TextAlignment.Bottom) != 0)
                y -= graphics.FontMetrics.Height;
            graphics.DrawString(x, y, text);
            graphics.RestoreState();
        }

        /// <summary>
        /// Prefixes a device-independent bitmap with the 14-byte file header so it reads as a
        /// BMP file.
        /// </summary>
        private static MemoryStream ToBitmapFile(byte[] dib)
        {
            // Reads the info header's size, its bits per pixel at offset 14 and its used-colour
            // count at offset 32.
            int headerSize = BitConverter.ToInt32(dib, 0);
            int bitCount = BitConverter.ToInt16(dib, 14);
            int colors = BitConverter.ToInt32(dib, 32);
            // A count of zero at 8 bits or fewer means a full palette: at 8 bits that is 256
            // entries, or 1024 bytes.
            if (colors == 0 && bitCount <= 8) colors = 1 << bitCount;
            MemoryStream stream = new MemoryStream();
            BinaryWriter writer = new BinaryWriter(stream);
            writer.Write((byte)'B');
            writer.Write((byte)'M');
            // The file size, followed by a zero reserved field. BinaryWriter writes little-endian,
            // as BMP requires.
            writer.Write(14 + dib.Length);
            writer.Write(0);
            // Pixel data starts after the file header, info header and palette: 14 + 40 + 1024 =
            // 1078 for an 8-bit bitmap with a 40-byte header.
            writer.Write(14 + headerSize + colors * 4);
            writer.Write(dib);
            // The writer is not disposed, so the stream stays open; it is rewound so that Image
            // reads from the 'BM' signature.
            stream.Position = 0;
            return stream;
        }
    }
}
