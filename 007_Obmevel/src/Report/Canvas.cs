/*
 * Records drawing calls as a compact binary command stream in memory rather than painting them at
 * once. Each call writes a one-byte opcode from Functions, followed by its operands, through
 * Writer; Reader decodes the same layout. Fonts, brushes, pens and images are registered in
 * report-wide index tables, so the stream refers to them only by integer index. A stack of State
 * snapshots mirrors SaveState/SaveClip and RestoreState/RestoreClip. Text is laid out with
 * TrueType glyph widths to wrap and align lines. Measure sizes the canvas and places a projection
 * area for it into a page composition.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using Obmevel.Graphics;
using Obmevel.Utils;
using PointF = System.Drawing.PointF;
using RectangleF = System.Drawing.RectangleF;
using SizeF = System.Drawing.SizeF;
using TTFont = Obmevel.TTF.Font;

namespace Obmevel.Report
{
	/// <summary>
	/// Every canvas of the same report writes indexes into the same _report tables, so an index in
	/// this stream means the same font, brush, pen or image in any canvas of that report.
	/// </summary>
	internal class Canvas : Element, ICanvas, IChain
	{
		/// <summary>
		/// Opcodes that open each record in the command stream. The operands that follow each
		/// opcode are fixed by the matching Canvas method, and Reader must read them back in that
		/// same order.
		/// </summary>
		public static class Functions
		{
			public const byte Font = 0x01;
			public const byte ResetFont = 0x02;
			public const byte Brush = 0x03;
			public const byte ResetBrush = 0x04;
			public const byte Pen = 0x05;
			public const byte ResetPen = 0x06;
			public const byte CharSpacing = 0x07;
			public const byte AlternateFill = 0x08;
			public const byte SaveClip = 0x09;
			public const byte RestoreClip = 0x0A;
			public const byte SaveState = 0x0B;
			public const byte RestoreState = 0x0C;
			public const byte Transform = 0x0D;
			public const byte StartHyperlink = 0x0E;
			public const byte EndHyperlink = 0x0F;
			public const byte HyperlinkArea = 0x10;
			public const byte DrawString = 0x11;
			public const byte DrawRectangle = 0x12;
			public const byte DrawRoundRect = 0x13;
			public const byte DrawLine = 0x14;
			public const byte DrawLines = 0x15;
			public const byte DrawPolygon = 0x16;
			public const byte DrawEllipse = 0x17;
			public const byte DrawArc = 0x18;
			public const byte DrawPie = 0x19;
			public const byte DrawChord = 0x1A;
			public const byte DrawCurve = 0x1B;
			public const byte DrawClosedCurve = 0x1C;
			public const byte DrawBezier = 0x1D;
			public const byte DrawBeziers = 0x1E;
			public const byte StartShape = 0x1F;
			public const byte MoveTo = 0x20;
			public const byte LineTo = 0x21;
			public const byte CurveTo = 0x22;
			public const byte ClosePath = 0x23;
			public const byte EndShape = 0x24;
			public const byte DrawImage = 0x25;
		}

		/// <summary>
		/// Integers are written high byte first. Floats use BitConverter's byte order, which is the
		/// machine's, so the stream is read back correctly only on a machine with the same byte
		/// order. A bool takes one byte and a colour takes four bytes in A, R, G, B order.
		/// </summary>
		public class Writer
		{
			public Writer(Stream stream)
			{
				Stream = stream;
			}

			public Stream Stream { get; private set; }

			public void Write(byte b)
			{
				Stream.WriteByte(b);
			}

			/// <summary>
			/// For example, 0x1234 is written as the byte 0x12 followed by 0x34.
			/// </summary>
			public void Write(ushort value)
			{
				var by2 = (byte)(value >> 8);
				var by1 = (byte)value;

				Stream.WriteByte(by2);
				Stream.WriteByte(by1);
			}

			/// <summary>
			/// The shift is arithmetic and the cast keeps the low 8 bits, so -2 is written as FF
			/// FE.
			/// </summary>
			public void Write(short value)
			{
				var by2 = (byte)(value >> 8);
				var by1 = (byte)value;

				Stream.WriteByte(by2);
				Stream.WriteByte(by1);
			}

			public void Write(uint value)
			{
				var by4 = (byte)(value >> 24);
				var by3 = (byte)(value >> 16);
				var by2 = (byte)(value >> 8);
				var by1 = (byte)value;

				Stream.WriteByte(by4);
				Stream.WriteByte(by3);
				Stream.WriteByte(by2);
				Stream.WriteByte(by1);
			}

			public void Write(int value)
			{
				var by4 = (byte)(value >> 24);
				var by3 = (byte)(value >> 16);
				var by2 = (byte)(value >> 8);
				var by1 = (byte)value;

				Stream.WriteByte(by4);
				Stream.WriteByte(by3);
				Stream.WriteByte(by2);
				Stream.WriteByte(by1);
			}

			public void Write(float value)
			{
				var data = BitConverter.GetBytes(value);

				Stream.WriteByte(data[0]);
				Stream.WriteByte(data[1]);
				Stream.WriteByte(data[2]);
				Stream.WriteByte(data[3]);
			}

			public void Write(bool value)
			{
				if (value)
				{
					Stream.WriteByte(0x01);
				}
				else
				{
					Stream.WriteByte(0x00);
				}
			}

			public void Write(Color color)
			{
				Stream.WriteByte(color.A);
				Stream.WriteByte(color.R);
				Stream.WriteByte(color.G);
				Stream.WriteByte(color.B);
			}

			/// <summary>
			/// Six floats in the fixed order M11, M12, M21, M22, OffsetX, OffsetY, which ReadMatrix
			/// expects.
			/// </summary>
			public void Write(Matrix matrix)
			{
				Write(matrix.M11);
				Write(matrix.M12);
				Write(matrix.M21);
				Write(matrix.M22);
				Write(matrix.OffsetX);
				Write(matrix.OffsetY);
			}

			/// <summary>
			/// Writes the length as a 4-byte int, then each UTF-16 code unit as two bytes, high
			/// byte first. A surrogate pair therefore takes two entries, and a null text throws
			/// when Length is read.
			/// </summary>
			public void Write(string text)
			{
				Write(text.Length);

				foreach (var ch in text)
				{
					var by2 = (byte)(ch >> 8);
					var by1 = (byte)ch;

					Write(by2);
					Write(by1);
				}
			}

			/// <summary>
			/// Writes the point count as a 4-byte int, then each point as an X float followed by a
			/// Y float.
			/// </summary>
			public void Write(PointCollection points)
			{
				Write(points.Count);

				foreach (var point in points)
				{
					Write(point.X);
					Write(point.Y);
				}
			}
		}

		/// <summary>
		/// Mirror of Writer: each Read method consumes exactly the bytes that the matching Write
		/// produced, in the same order.
		/// </summary>
		public class Reader
		{
			public Reader(Stream stream)
			{
				Stream = stream;
			}

			public Stream Stream { get; private set; }

			/// <summary>
			/// Returns -1 at the end of the stream, as Stream.ReadByte does.
			/// </summary>
			public int ReadByte()
			{
				return Stream.ReadByte();
			}

			public ushort ReadUShort()
			{
				var by2 = Stream.ReadByte();
				var by1 = Stream.ReadByte();

				return (ushort)(by2 << 8 | by1);
			}

			/// <summary>
			/// The cast to short restores the sign, so the bytes FF FE give -2.
			/// </summary>
			public short ReadShort()
			{
				var by2 = Stream.ReadByte();
				var by1 = Stream.ReadByte();

				return (short)(by2 << 8 | by1);
			}

			public uint ReadUInt()
			{
				var by4 = Stream.ReadByte();
				var by3 = Stream.ReadByte();
				var by2 = Stream.ReadByte();
				var by1 = Stream.ReadByte();

				var m4 = by4 << 24;
				var m3 = by3 << 16;
				var m2 = by2 << 8;

				return (uint)(m4 | m3 | m2 | by1);
			}

			/// <summary>
			/// Shifting the first byte by 24 places it in the sign bit, so FF FF FF FE gives -2
			/// with no further cast.
			/// </summary>
			public int ReadInt()
			{
				var by4 = Stream.ReadByte();
				var by3 = Stream.ReadByte();
				var by2 = Stream.ReadByte();
				var by1 = Stream.ReadByte();

				var m4 = by4 << 24;
				var m3 = by3 << 16;
				var m2 = by2 << 8;

				return m4 | m3 | m2 | by1;
			}

			public float ReadFloat()
			{
				var data = new byte[4];
				data[0] = (byte)Stream.ReadByte();
				data[1] = (byte)Stream.ReadByte();
				data[2] = (byte)Stream.ReadByte();
				data[3] = (byte)Stream.ReadByte();

				return BitConverter.ToSingle(data, 0);
			}

			public bool ReadBoolean()
			{
				return Stream.ReadByte() != 0x00;
			}

			public Color ReadColor()
			{
				// The first byte read is the one Writer.Write(Color) wrote from color.A.
				var val = (byte)Stream.ReadByte();
				var red = (byte)Stream.ReadByte();
				var grn = (byte)Stream.ReadByte();
				var blu = (byte)Stream.ReadByte();

				return new Color(val, red, grn, blu);
			}

			public Matrix ReadMatrix()
			{
				var m11 = ReadFloat();
				var m12 = ReadFloat();
				var m21 = ReadFloat();
				var m22 = ReadFloat();
				var moX = ReadFloat();
				var moY = ReadFloat();

				return new Matrix(m11, m12, m21, m22, moX, moY);
			}

			/// <summary>
			/// Reads a 4-byte length n, then rebuilds each char from two bytes, high byte first.
			/// When n is 0 or less, the loop does not run.
			/// </summary>
			public string ReadString()
			{
				var i = 0;
				var n = ReadInt();

				var bf = new CharBuffer();

				for (; i < n; i++)
				{
					var c2 = Stream.ReadByte();
					var c1 = Stream.ReadByte();
					var ch = (char)(c2 << 8 | c1);

					bf.Add(ch);
				}

				return bf.ToString();
			}

			/// <summary>
			/// Reads a 4-byte count, then that many X/Y float pairs, in the layout
			/// Writer.Write(PointCollection) produces.
			/// </summary>
			public PointCollection ReadPoints()
			{
				var i = 0;
				var n = ReadInt();

				var points = new PointCollection();

				for (; i < n; i++)
				{
					var x = ReadFloat();
					var y = ReadFloat();

					points.Add(x, y);
				}

				return points;
			}
		}

		/// <summary>
		/// Snapshot pushed by SaveState and SaveClip and applied again by PopState. Matrix holds a
		/// clone, so later transforms do not change a saved snapshot.
		/// </summary>
		private class State
		{
			public Font Font { get; set; }
			public Brush Brush { get; set; }
			public Pen Pen { get; set; }
			public Matrix Matrix { get; set; }
			public float CharSpacing { get; set; }
			public bool AlternateFill { get; set; }
		}

		/// <summary>
		/// One laid-out text line. Start is inclusive and End is exclusive, both as indexes into
		/// the source text, so DrawString takes Substring(Start, End - Start). Width is the
		/// measured width used for alignment.
		/// </summary>
		private struct Line
		{
			public Line(int intStart, int intEnd, float sngWidth)
			{
				this.Start = intStart;
				this.End = intEnd;
				this.Width = sngWidth;
			}

			public readonly int Start;
			public readonly int End;
			public readonly float Width;
		}

		/// <summary>
		/// Exposes a canvas through IGraphics by forwarding each call. The Draw, Fill and Clip
		/// shorthands only choose PaintMode.Stroke, PaintMode.Fill or PaintMode.Clip.
		/// </summary>
		private class Proxy : IGraphics
		{
			private ICanvas _canvas;

			public Proxy(ICanvas canvas)
			{
				_canvas = canvas;
			}

			public Font Font
			{
				get { return _canvas.Font; }
				set { _canvas.Font = value; }
			}

			public Brush Brush
			{
				get { return _canvas.Brush; }
				set { _canvas.Brush = value; }
			}

			public Pen Pen
			{
				get { return _canvas.Pen; }
				set { _canvas.Pen = value; }
			}

			public FontMetrics FontMetrics
			{
				get { return _canvas.FontMetrics; }
			}

			public Matrix Transformation
			{
				get { return _canvas.Transformation; }
			}

			public bool HyperlinkStarted
			{
				get { return _canvas.HyperlinkStarted; }
			}

			public float CharSpacing
			{
				get { return _canvas.CharSpacing; }
				set { _canvas.CharSpacing = value; }
			}

			public bool AlternateFill
			{
				get { return _canvas.AlternateFill; }
				set { _canvas.AlternateFill = value; }
			}

			public void SaveClip(float x, float y, float width, float height)
			{
				_canvas.SaveClip(x, y, width, height);
			}

			public void RestoreClip()
			{
				_canvas.RestoreClip();
			}

			public void SaveState()
			{
				_canvas.SaveState();
			}

			public void RestoreState()
			{
				_canvas.RestoreState();
			}

			public void Transform(Matrix matrix)
			{
				_canvas.Transform(matrix);
			}

			public void Translate(float offsetX, float offsetY)
			{
				_canvas.Translate(offsetX, offsetY);
			}

			public void Rotate(float centerX, float centerY, float angle)
			{
				_canvas.Rotate(centerX, centerY, angle);
			}

			public void Scale(float scaleX, float scaleY)
			{
				_canvas.Scale(scaleX, scaleY);
			}

			public void Shear(float shearX, float shearY)
			{
				_canvas.Shear(shearX, shearY);
			}

			public void Skew(float skewX, float skewY)
			{
				_canvas.Skew(skewX, skewY);
			}

			public void StartHyperlink(string reference)
			{
				_canvas.StartHyperlink(reference);
			}

			public void StartHyperlink(int pageIndex, float x, float y)
			{
				_canvas.StartHyperlink(pageIndex, x, y);
			}

			public void EndHyperlink()
			{
				_canvas.EndHyperlink();
			}

			public void HyperlinkArea(float x, float y, float width, float height)
			{
				_canvas.HyperlinkArea(x, y, width, height);
			}

			public float CharWidth(char ch)
			{
				return _canvas.CharWidth(ch);
			}

			public float StringWidth(string text)
			{
				return _canvas.StringWidth(text);
			}

			public void DrawString(float x, float y, string text)
			{
				_canvas.DrawString(x, y, text);
			}

			public void DrawRectangle(float x, float y, float width, float height)
			{
				_canvas.DrawRectangle(x, y, width, height, PaintMode.Stroke);
			}

			public void DrawRectangle(float x, float y, float width, float height, PaintMode mode)
			{
				_canvas.DrawRectangle(x, y, width, height, mode);
			}

			public void DrawRoundRect(float x, float y, float width, float height, float ew, float eh)
			{
				_canvas.DrawRoundRect(x, y, width, height, ew, eh, PaintMode.Stroke);
			}

			public void FillRoundRect(float x, float y, float width, float height, float ew, float eh)
			{
				_canvas.DrawRoundRect(x, y, width, height, ew, eh, PaintMode.Fill);
			}

			public void ClipRoundRect(float x, float y, float width, float height, float ew, float eh)
			{
				_canvas.DrawRoundRect(x, y, width, height, ew, eh, PaintMode.Clip);
			}

			public void DrawRoundRect(float x, float y, float width, float height, float ew, float eh, PaintMode mode)
			{
				_canvas.DrawRoundRect(x, y, width, height, ew, eh, mode);
			}

			public void DrawLine(float x1, float y1, float x2, float y2)
			{
				_canvas.DrawLine(x1, y1, x2, y2);
			}

			public void DrawLines(PointCollection points)
			{
				_canvas.DrawLines(points);
			}

			public void DrawPolygon(PointCollection points)
			{
				_canvas.DrawPolygon(points, PaintMode.Stroke);
			}

			public void FillPolygon(PointCollection points)
			{
				_canvas.DrawPolygon(points, PaintMode.Fill);
			}

			public void ClipPolygon(PointCollection points)
			{
				_canvas.DrawPolygon(points, PaintMode.Clip);
			}

			public void DrawPolygon(PointCollection points, PaintMode mode)
			{
				_canvas.DrawPolygon(points, mode);
			}


			public void DrawEllipse(float x, float y, float width, float height)
			{
				_canvas.DrawEllipse(x, y, width, height, PaintMode.Stroke);
			}

			public void DrawEllipse(float x, float y, float width, float height, PaintMode mode)
			{
				_canvas.DrawEllipse(x, y, width, height, mode);
			}

			public void DrawArc(float x, float y, float width, float height, float startAngle, float endAngle)
			{
				_canvas.DrawArc(x, y, width, height, startAngle, endAngle, PaintMode.Stroke);
			}

			public void FillArc(float x, float y, float width, float height, float startAngle, float endAngle)
			{
				_canvas.DrawArc(x, y, width, height, startAngle, endAngle, PaintMode.Fill);
			}

			public void ClipArc(float x, float y, float width, float height, float startAngle, float endAngle)
			{
				_canvas.DrawArc(x, y, width, height, startAngle, endAngle, PaintMode.Clip);
			}

			public void DrawArc(float x, float y, float width, float height, float startAngle, float endAngle, PaintMode mode)
			{
				_canvas.DrawArc(x, y, width, height, startAngle, endAngle, mode);
			}

			public void DrawPie(float x, float y, float width, float height, float startAngle, float endAngle)
			{
				_canvas.DrawPie(x, y, width, height, startAngle, endAngle, PaintMode.Stroke);
			}

			public void FillPie(float x, float y, float width, float height, float startAngle, float endAngle)
			{
				_canvas.DrawPie(x, y, width, height, startAngle, endAngle, PaintMode.Fill);
			}

			public void ClipPie(float x, float y, float width, float height, float startAngle, float endAngle)
			{
				_canvas.DrawPie(x, y, width, height, startAngle, endAngle, PaintMode.Clip);
			}

			public void DrawPie(float x, float y, float width, float height, float startAngle, float endAngle, PaintMode mode)
			{
				_canvas.DrawPie(x, y, width, height, startAngle, endAngle, mode);
			}

			public void DrawChord(float x, float y, float width, float height, float startAngle, float endAngle)
			{
				_canvas.DrawChord(x, y, width, height, startAngle, endAngle, PaintMode.Stroke);
			}

			public void FillChord(float x, float y, float width, float height, float startAngle, float endAngle)
			{
				_canvas.DrawChord(x, y, width, height, startAngle, endAngle, PaintMode.Fill);
			}

			public void ClipChord(float x, float y, float width, float height, float startAngle, float endAngle)
			{
				_canvas.DrawChord(x, y, width, height, startAngle, endAngle, PaintMode.Clip);
			}

			public void DrawChord(float x, float y, float width, float height, float startAngle, float endAngle, PaintMode mode)
			{
				_canvas.DrawChord(x, y, width, height, startAngle, endAngle, mode);
			}

			public void DrawCurve(PointCollection points, float tension)
			{
				_canvas.DrawCurve(points, tension);
			}

			public void DrawClosedCurve(PointCollection points, float tension)
			{
				_canvas.DrawClosedCurve(points, tension, PaintMode.Stroke);
			}

			public void FillClosedCurve(PointCollection points, float tension)
			{
				_canvas.DrawClosedCurve(points, tension, PaintMode.Fill);
			}

			public void ClipClosedCurve(PointCollection points, float tension)
			{
				_canvas.DrawClosedCurve(points, tension, PaintMode.Clip);
			}

			public void DrawClosedCurve(PointCollection points, float tension, PaintMode mode)
			{
				_canvas.DrawClosedCurve(points, tension, mode);
			}

			public void DrawBezier(float x1, float y1, float x2, float y2, float x3, float y3, float x4, float y4)
			{
				_canvas.DrawBezier(x1, y1, x2, y2, x3, y3, x4, y4);
			}

			public void DrawBeziers(PointCollection points)
			{
				_canvas.DrawBeziers(points, PaintMode.Stroke);
			}

			public void FillBeziers(PointCollection points)
			{
				_canvas.DrawBeziers(points, PaintMode.Fill);
			}

			public void ClipBeziers(PointCollection points)
			{
				_canvas.DrawBeziers(points, PaintMode.Clip);
			}

			public void DrawBeziers(PointCollection points, PaintMode mode)
			{
				_canvas.DrawBeziers(points, mode);
			}

			public void StartShape(PaintMode mode)
			{
				_canvas.StartShape(mode);
			}

			public void MoveTo(float x, float y)
			{
				_canvas.MoveTo(x, y);
			}

			public void LineTo(float x, float y)
			{
				_canvas.LineTo(x, y);
			}

			public void CurveTo(float x1, float y1, float x2, float y2, float x3, float y3)
			{
				_canvas.CurveTo(x1, y1, x2, y2, x3, y3);
			}

			public void ClosePath()
			{
				_canvas.ClosePath();
			}

			public void EndShape()
			{
				_canvas.EndShape();
			}

			public void DrawImage(Obmevel.Graphics.Image image, float x, float y, float width, float height)
			{
				_canvas.DrawImage(image, x, y, width, height);
			}

			/// <summary>
			/// Commands are written straight into the canvas stream as they are called, so there is
			/// nothing buffered here to flush.
			/// </summary>
			public void Flush()
			{
				// nothing to do
			}
		}

		/// <summary>
		/// Tolerance added to the available width in PrepareText, so a line whose float sum lands a
		/// hair over the limit still fits.
		/// </summary>
		private const float EPSILON = .00001f;

		/// <summary>
		/// These start as the shared default instances. The public getters swap in a fresh instance
		/// before handing one out, so changes made through the result never touch the defaults.
		/// </summary>
		private Width _width;
		private Height _height;
		private Spacings _spacings;

		/// <summary>
		/// Writes into Stream. Every recording method goes through it, so the order of calls is the
		/// order of records.
		/// </summary>
		private readonly Writer _writer;

		/// <summary>
		/// Running total of all transforms applied so far, kept in step with the Transform records
		/// in the stream. Saved and restored with each State.
		/// </summary>
		private Matrix _matrix;
		/// <summary>
		/// One stack serves both SaveState and SaveClip. A RestoreState can therefore undo a
		/// SaveClip, and the reverse is also true.
		/// </summary>
		private readonly Stack<State> _states;

		/// <summary>
		/// Null while no font is set. CharWidth then returns 0, and PrepareText throws.
		/// </summary>
		private TTFont _ttFont;
		private Font _font;
		private Brush _brush;
		private Pen _pen;

		/// <summary>
		/// Font metrics already multiplied by the font size. When Font is set to null they keep
		/// their previous values.
		/// </summary>
		private float _fontSize;
		private float _fontAscent;
		private float _fontDescent;
		private float _fontHeight;

		private bool _hyperlinkStarted;
		private float _charSpacing;
		private bool _alternateFill;

		/// <summary>
		/// When set, Measure places the canvas at this offset from the scene origin, and it takes
		/// no vertical space in the flow.
		/// </summary>
		public Location Location { get; private set; }
		public bool KeepWithNext { get; set; }
		/// <summary>
		/// Holds every recorded command, written from position 0 onward.
		/// </summary>
		public MemoryStream Stream { get; private set; }

		public Canvas(Report report, IElement parent)
			: base(report, parent)
		{
			_width = DefaultWidth;
			_height = DefaultHeight;
			_spacings = DefaultSpacings;

			Stream = new MemoryStream();
			_writer = new Writer(Stream);

			_matrix = new Matrix();
			_states = new Stack<State>();

			// Assigned directly, so no AlternateFill record is written for the starting value. The
			// setter records only later changes from it.
			_alternateFill = true;
		}

		public Canvas(Report report, IElement parent, Location location)
			: this(report, parent)
		{
			Location = location;
		}

		public override ElementType Type
		{
			get { return ElementType.Canvas; }
		}

		#region ICanvas properties

		/// <summary>
		/// Accessing Width replaces the shared DefaultWidth with a new Width first. Assigning null
		/// puts the default back.
		/// </summary>
		public Width Width
		{
			get
			{
				if (ReferenceEquals(_width, DefaultWidth))
				{
					_width = new Width();
				}

				return _width;
			}
			set { _width = value ?? DefaultWidth; }
		}

		public Height Height
		{
			get
			{
				if (ReferenceEquals(_height, DefaultHeight))
				{
					_height = new Height();
				}

				return _height;
			}
			set { _height = value ?? DefaultHeight; }
		}

		public Spacings Spacings
		{
			get
			{
				if (ReferenceEquals(_spacings, DefaultSpacings))
				{
					_spacings = new Spacings();
				}

				return _spacings;
			}
			set { _spacings = value ?? DefaultSpacings; }
		}

		/// <summary>
		/// Assigning the same reference writes nothing. A font is registered in the report once:
		/// its index is the dictionary count before adding, and it is appended to Fonts at the same
		/// position, so for example the third new font gets index 2 and Fonts[2]. After that, the
		/// TrueType data is loaded from the font's stream and the metrics are scaled by size.
		/// </summary>
		public Font Font
		{
			get { return _font; }
			set
			{
				if (ReferenceEquals(_font, value)) return;

				_font = value;

				if (_font != null)
				{
					if (_report.FontIndexes.ContainsKey(_font))
					{
						_writer.Write(Functions.Font);
						_writer.Write(_report.FontIndexes[_font]);
					}
					else
					{
						var intNewIndex = _report.FontIndexes.Count;

						_report.FontIndexes.Add(_font, intNewIndex);
						_report.Fonts.Add(_font);

						_writer.Write(Functions.Font);
						_writer.Write(intNewIndex);
					}

					_ttFont = _report.TrueTypeFontManager.GetFont(_font.Stream);
					_font.TTFont = _ttFont;

					_fontSize = _font.Size;
					_fontAscent = _fontSize * _ttFont.Ascent;
					_fontDescent = _fontSize * _ttFont.Descent;
					_fontHeight = _fontSize * _ttFont.Height;
				}
				else
				{
					// Records a ResetFont and clears _ttFont. Text measuring needs a font set
					// again after this.
					_writer.Write(Functions.ResetFont);
					_ttFont = null;
				}
			}
		}

		/// <summary>
		/// Works like Font: the same reference writes nothing, a new brush gets index
		/// BrushIndexes.Count and is appended to Brushes, and null writes ResetBrush.
		/// </summary>
		public Brush Brush
		{
			get { return _brush; }
			set
			{
				if (ReferenceEquals(_brush, value)) return;

				_brush = value;

				if (_brush != null)
				{
					if (_report.BrushIndexes.ContainsKey(_brush))
					{
						_writer.Write(Functions.Brush);
						_writer.Write(_report.BrushIndexes[_brush]);
					}
					else
					{
						var intNewIndex = _report.BrushIndexes.Count;

						_report.BrushIndexes.Add(_brush, intNewIndex);
						_report.Brushes.Add(_brush);

						_writer.Write(Functions.Brush);
						_writer.Write(intNewIndex);
					}
				}
				else
				{
					_writer.Write(Functions.ResetBrush);
				}
			}
		}

		/// <summary>
		/// Works like Font: the same reference writes nothing, a new pen gets index
		/// PenIndexes.Count and is appended to Pens, and null writes ResetPen.
		/// </summary>
		public Pen Pen
		{
			get { return _pen; }
			set
			{
				if (ReferenceEquals(_pen, value)) return;

				_pen = value;

				if (_pen != null)
				{
					if (_report.PenIndexes.ContainsKey(_pen))
					{
						_writer.Write(Functions.Pen);
						_writer.Write(_report.PenIndexes[_pen]);
					}
					else
					{
						var intNewIndex = _report.PenIndexes.Count;

						_report.PenIndexes.Add(_pen, intNewIndex);
						_report.Pens.Add(_pen);

						_writer.Write(Functions.Pen);
						_writer.Write(intNewIndex);
					}
				}
				else
				{
					_writer.Write(Functions.ResetPen);
				}
			}
		}

		public FontMetrics FontMetrics
		{
			get
			{
				return new FontMetrics(_fontAscent, _fontDescent, _fontHeight);
			}
		}

		public Matrix Transformation
		{
			// Returns a clone, so a caller changing the result does not change the recorded
			// transform.
			get { return _matrix.Clone(); }
		}

		public bool HyperlinkStarted
		{
			get { return _hyperlinkStarted; }
		}

		public float CharSpacing
		{
			get { return _charSpacing; }
			// Writes a record only when the exact float value changes.
			set
			{
				if (_charSpacing != value)
				{
					_charSpacing = value;

					_writer.Write(Functions.CharSpacing);
					_writer.Write(_charSpacing);
				}
			}
		}

		public bool AlternateFill
		{
			get { return _alternateFill; }
			set
			{
				if (_alternateFill != value)
				{
					_alternateFill = value;

					_writer.Write(Functions.AlternateFill);
					_writer.Write(_alternateFill);
				}
			}
		}

		/// <summary>
		/// Records the clip rectangle and then saves the state. The clip is undone by RestoreClip,
		/// or by any other pop of the shared stack.
		/// </summary>
		public void SaveClip(float x, float y, float width, float height)
		{
			_writer.Write(Functions.SaveClip);

			_writer.Write(x);
			_writer.Write(y);
			_writer.Write(width);
			_writer.Write(height);

			PushState();
		}

		/// <summary>
		/// On an empty stack nothing is written. This keeps the recorded restores from outnumbering
		/// the saves.
		/// </summary>
		public void RestoreClip()
		{
			if (_states.Count > 0)
			{
				_writer.Write(Functions.RestoreClip);
				PopState();
			}
		}

		public void SaveState()
		{
			_writer.Write(Functions.SaveState);
			PushState();
		}

		public void RestoreState()
		{
			if (_states.Count > 0)
			{
				_writer.Write(Functions.RestoreState);
				PopState();
			}
		}

		private void PushState()
		{
			var state = new State
			{
				Font = _font,
				Brush = _brush,
				Pen = _pen,
				Matrix = _matrix.Clone(),
				CharSpacing = _charSpacing,
				AlternateFill = _alternateFill
			};

			_states.Push(state);
		}

		/// <summary>
		/// Font, Brush and Pen are restored through their setters, which write a record only when
		/// the reference differs. The matrix, char spacing and alternate fill are restored directly
		/// and write nothing, because the RestoreState or RestoreClip record already covers them.
		/// </summary>
		private void PopState()
		{
			var state = _states.Pop();

			Font = state.Font;
			Brush = state.Brush;
			Pen = state.Pen;
			_matrix = state.Matrix;
			_charSpacing = state.CharSpacing;
			_alternateFill = state.AlternateFill;
		}

		/// <summary>
		/// Records the matrix and prepends it to _matrix, so it applies before the transforms
		/// already in place.
		/// </summary>
		public void Transform(Matrix matrix)
		{
			if (matrix == null) throw new ArgumentNullException("matrix");

			_writer.Write(Functions.Transform);
			_writer.Write(matrix);

			_matrix.Multiply(matrix, MatrixOrder.Prepend);
		}

		/// <summary>
		/// Translate, Rotate, Scale, Shear and Skew each build a fresh matrix and pass it through
		/// Transform, so both the stream and _matrix are updated.
		/// </summary>
		public void Translate(float offsetX, float offsetY)
		{
			var matrix = new Matrix();
			matrix.Translate(offsetX, offsetY, MatrixOrder.Prepend);

			Transform(matrix);
		}

		public void Rotate(float centerX, float centerY, float angle)
		{
			var matrix = new Matrix();
			matrix.RotateAt(angle, new Point(centerX, centerY), MatrixOrder.Prepend);

			Transform(matrix);
		}

		public void Scale(float scaleX, float scaleY)
		{
			var matrix = new Matrix();
			matrix.Scale(scaleX, scaleY, MatrixOrder.Prepend);

			Transform(matrix);
		}

		public void Shear(float shearX, float shearY)
		{
			var matrix = new Matrix();
			matrix.Shear(shearX, shearY, MatrixOrder.Prepend);

			Transform(matrix);
		}

		public void Skew(float skewX, float skewY)
		{
			var matrix = new Matrix();
			matrix.Skew(skewX, skewY, MatrixOrder.Prepend);

			Transform(matrix);
		}


		/// <summary>
		/// A null reference is ignored: nothing is written and HyperlinkStarted does not change.
		/// The bool written after the opcode marks the record as an external reference (true) or a
		/// page target (false).
		/// </summary>
		public void StartHyperlink(string reference)
		{
			if (reference != null)
			{
				_writer.Write(Functions.StartHyperlink);
				_writer.Write(true);
				_writer.Write(reference);

				_hyperlinkStarted = true;
			}
		}

		/// <summary>
		/// The page form writes false, then the page index as an int, then the target x and y.
		/// </summary>
		public void StartHyperlink(int pageIndex, float x, float y)
		{
			_writer.Write(Functions.StartHyperlink);
			_writer.Write(false);
			_writer.Write(pageIndex);
			_writer.Write(x);
			_writer.Write(y);

			_hyperlinkStarted = true;
		}

		/// <summary>
		/// Written and cleared whatever HyperlinkStarted was.
		/// </summary>
		public void EndHyperlink()
		{
			_writer.Write(Functions.EndHyperlink);
			_hyperlinkStarted = false;
		}

		public void HyperlinkArea(float x, float y, float width, float height)
		{
			_writer.Write(Functions.HyperlinkArea);

			_writer.Write(x);
			_writer.Write(y);
			_writer.Write(width);
			_writer.Write(height);
		}


		/// <summary>
		/// Glyph widths are divided by 1000 and scaled by the font size, then the char spacing is
		/// added. For example, size 10 and glyph width 500 give 10 * 500 / 1000 = 5, plus the
		/// spacing.
		/// </summary>
		public float CharWidth(char ch)
		{
			if (_ttFont == null)
			{
				return 0f;
			}

			return (_fontSize * _ttFont.GlyphWidth(ch) / 1000f) + _charSpacing;
		}

		public float StringWidth(string text)
		{
			// Control characters below 32 are measured as a space.
			return text.Sum(c => this.CharWidth(c < 32 ? (char)32 : c));
		}


		public void DrawString(PointF pt, string text)
		{
			this.DrawString(pt.X, pt.Y, text);
		}

		public void DrawString(float x, float y, string text)
		{
			if (text == null) throw new ArgumentNullException("text");

			_writer.Write(Functions.DrawString);

			_writer.Write(x);
			_writer.Write(y);
			_writer.Write(text);
		}

		/// <summary>
		/// A width of zero or less means the text has no limit, so only line breaks split it.
		/// PrepareText uses only the rectangle's width, so the 10000 height has no effect. The
		/// result is the widest line by the line count times the font height.
		/// </summary>
		public SizeF MeasureText(string text, float sngWidth)
		{
			if (string.IsNullOrEmpty(text)) return SizeF.Empty;

			if (sngWidth <= 0f) sngWidth = float.MaxValue;

			var lines = PrepareText(new RectangleF(0f, 0f, sngWidth, 10000f), text);

			return new SizeF(lines.Select(l => l.Width).Max(), lines.Count * _fontHeight);
		}

		/// <summary>
		/// Lays out the text with PrepareText and emits one DrawString record per line. For
		/// example, with Y=100, Height=50, two lines and font height 12, Middle starts at 100 + (50
		/// - 24) / 2 = 113. Each later line moves down by the font height, and an unknown alignment
		/// value throws ArgumentException.
		/// </summary>
		public void DrawString(RectangleF rct, string text, HorizontalAlignment eHorizontal = HorizontalAlignment.Left, VerticalAlignment eVertical = VerticalAlignment.Top)
		{
			var lines = PrepareText(rct, text);

			float y;
			float h = lines.Count * _fontHeight;

			switch (eVertical)
			{
				case VerticalAlignment.Top:
					y = rct.Y;
					break;
				case VerticalAlignment.Middle:
					y = rct.Y + (rct.Height - h) / 2f;
					break;
				case VerticalAlignment.Bottom:
					y = rct.Bottom - h;
					break;
				default:
					throw new ArgumentException();
			}

			foreach (var line in lines)
			{
				float x;
				switch (eHorizontal)
				{
					case HorizontalAlignment.Left:
						x = rct.X;
						break;
					case HorizontalAlignment.Center:
						x = rct.X + (rct.Width - line.Width) / 2f;
						break;
					case HorizontalAlignment.Right:
						x = rct.Right - line.Width;
						break;
					default:
						throw new ArgumentException();
				}

				this.DrawString(x, y, text.Substring(line.Start, line.End - line.Start));

				y += _fontHeight;
			}
		}

		/// <summary>
		/// Greedy wrapping. Each newline closes a line, and CRLF counts as one break. Whitespace
		/// and most punctuation mark a break point. When a character does not fit, the line ends
		/// after the last break point, or before that character if there is none. For example, with
		/// width 20 and 5 per char, "ab cd" gives lines "ab " with width 10 and "cd" with width 10.
		/// </summary>
		private List<Line> PrepareText(RectangleF rct, string text)
		{
			if (_ttFont == null) throw new InvalidOperationException("Canvas cannot layout text: no TrueType font defined");

			var result = new List<Line>();

			var intStart = 0;
			var position = 0;
			var sngWidth = 0f;
			var lastSpace = 0;
			var widthSpace = 0f;

			while (position < text.Length)
			{
				var ch = text[position];
				// Computed the same way as CharWidth, but without CharWidth's null check, which
				// the throw above makes unnecessary.
				var chw = (_fontSize * _ttFont.GlyphWidth(ch) / 1000f) + _charSpacing;

				if (ch == '\n' || ch == '\r')
				{
					// The newline itself is not part of the line, because End is the newline's
					// index.
					result.Add(new Line(intStart, position, sngWidth));

					lastSpace = 0;
					sngWidth = 0f;

					if (ch == '\r' && position < text.Length - 1 && text[position + 1] == '\n')
					{
						position++;
					}

					position++;
					intStart = position;
				}
				else if (char.IsWhiteSpace(ch))
				{
					// widthSpace keeps the width up to the space, so a line broken here keeps the
					// space in its text but leaves it out of its Width. Spaces are added even past
					// the limit and never cause a break.
					lastSpace = position;
					widthSpace = sngWidth;

					sngWidth += chw;
					position++;
				}
				else
				{
					// An empty line always accepts its first character, even when that character
					// is wider than rct.Width. Without this, the loop would never advance.
					if (sngWidth + chw <= rct.Width + EPSILON || sngWidth == 0f)
					{
						sngWidth += chw;
						position++;

						if (char.IsPunctuation(ch))
						{
							var blnBreakAfter = true;

							// '%', '(' and ')' are not break points, and neither is '.' followed
							// by a digit, so a number such as "3.14" stays whole.
							switch (ch)
							{
								case '%':
								case '(':
								case ')':
									blnBreakAfter = false;
									break;
								case '.':
									if (position < text.Length && char.IsNumber(text[position]))
									{
										blnBreakAfter = false;
									}
									break;
							}

							if (blnBreakAfter)
							{
								widthSpace = sngWidth;
								// Marks the punctuation itself as the break point. Its width is
								// already included, so the line ends after it.
								lastSpace = position - 1;
							}
						}
					}
					else
					{
						// Uses a break point only when it lies after the line start. The position
						// moves back to just after it, and the skipped characters are measured
						// again on the next line.
						if (lastSpace > intStart)
						{
							position = lastSpace + 1;
							sngWidth = widthSpace;
						}

						// position is not advanced here, so the character that did not fit is
						// taken up again at the start of the new line.
						result.Add(new Line(intStart, position, sngWidth));

						lastSpace = 0;

						intStart = position;
						sngWidth = 0f;
					}
				}
			}

			// A zero-width remainder adds no line, so text ending in a newline gets no empty last
			// line.
			if (sngWidth > 0f)
			{
				result.Add(new Line(intStart, text.Length, sngWidth));
			}

			return result;
		}


		/// <summary>
		/// Layout: opcode, x, y, width, height as floats, then the PaintMode as one byte. Both
		/// overloads write the same record.
		/// </summary>
		public void DrawRectangle(RectangleF rct, PaintMode mode = PaintMode.Stroke)
		{
			_writer.Write(Functions.DrawRectangle);

			_writer.Write(rct.X);
			_writer.Write(rct.Y);
			_writer.Write(rct.Width);
			_writer.Write(rct.Height);
			_writer.Write((byte)mode);
		}

		public void DrawRectangle(float x, float y, float width, float height, PaintMode mode = PaintMode.Stroke)
		{
			_writer.Write(Functions.DrawRectangle);

			_writer.Write(x);
			_writer.Write(y);
			_writer.Write(width);
			_writer.Write(height);
			_writer.Write((byte)mode);
		}

		/// <summary>
		/// Same as the rectangle record, with the corner ellipse width and height added before the
		/// mode byte.
		/// </summary>
		public void DrawRoundRect(float x, float y, float width, float height, float ew, float eh, PaintMode mode = PaintMode.Stroke)
		{
			_writer.Write(Functions.DrawRoundRect);

			_writer.Write(x);
			_writer.Write(y);
			_writer.Write(width);
			_writer.Write(height);
			_writer.Write(ew);
			_writer.Write(eh);
			_writer.Write((byte)mode);
		}

		public void DrawRoundRect(RectangleF rct, float ew, float eh, PaintMode mode = PaintMode.Stroke)
		{
			_writer.Write(Functions.DrawRoundRect);

			_writer.Write(rct.X);
			_writer.Write(rct.Y);
			_writer.Write(rct.Width);
			_writer.Write(rct.Height);
			_writer.Write(ew);
			_writer.Write(eh);
			_writer.Write((byte)mode);
		}

		public void DrawLine(float x1, float y1, float x2, float y2)
		{
			_writer.Write(Functions.DrawLine);

			_writer.Write(x1);
			_writer.Write(y1);
			_writer.Write(x2);
			_writer.Write(y2);
		}

		public void DrawLine(PointF A, PointF B)
		{
			_writer.Write(Functions.DrawLine);

			_writer.Write(A.X);
			_writer.Write(A.Y);
			_writer.Write(B.X);
			_writer.Write(B.Y);
		}

		/// <summary>
		/// Needs at least two points. The record holds the point list and no mode.
		/// </summary>
		public void DrawLines(PointCollection points)
		{
			if (points == null) throw new ArgumentNullException("points");
			if (points.Count < 2) throw new ArgumentOutOfRangeException("points", "[2, ...]");

			_writer.Write(Functions.DrawLines);
			_writer.Write(points);
		}

		/// <summary>
		/// Needs at least three points, and the mode byte comes after the point list.
		/// </summary>
		public void DrawPolygon(PointCollection points, PaintMode mode = PaintMode.Stroke)
		{
			if (points == null) throw new ArgumentNullException("points");
			if (points.Count < 3) throw new ArgumentOutOfRangeException("points", "[3, ...]");

			_writer.Write(Functions.DrawPolygon);
			_writer.Write(points);
			_writer.Write((byte)mode);
		}

		public void DrawEllipse(RectangleF rct, PaintMode mode = PaintMode.Stroke)
		{
			this.DrawEllipse(rct.X, rct.Y, rct.Width, rct.Height, mode);
		}

		public void DrawEllipse(float x, float y, float width, float height, PaintMode mode = PaintMode.Stroke)
		{
			_writer.Write(Functions.DrawEllipse);

			_writer.Write(x);
			_writer.Write(y);
			_writer.Write(width);
			_writer.Write(height);
			_writer.Write((byte)mode);
		}

		public void DrawArc(float x, float y, float width, float height, float startAngle, float endAngle, PaintMode mode = PaintMode.Stroke)
		{
			_writer.Write(Functions.DrawArc);

			_writer.Write(x);
			_writer.Write(y);
			_writer.Write(width);
			_writer.Write(height);
			_writer.Write(startAngle);
			_writer.Write(endAngle);
			_writer.Write((byte)mode);
		}

		public void DrawPie(float x, float y, float width, float height, float startAngle, float endAngle, PaintMode mode = PaintMode.Stroke)
		{
			_writer.Write(Functions.DrawPie);

			_writer.Write(x);
			_writer.Write(y);
			_writer.Write(width);
			_writer.Write(height);
			_writer.Write(startAngle);
			_writer.Write(endAngle);
			_writer.Write((byte)mode);
		}

		public void DrawChord(float x, float y, float width, float height, float startAngle, float endAngle, PaintMode mode = PaintMode.Stroke)
		{
			_writer.Write(Functions.DrawChord);

			_writer.Write(x);
			_writer.Write(y);
			_writer.Write(width);
			_writer.Write(height);
			_writer.Write(startAngle);
			_writer.Write(endAngle);
			_writer.Write((byte)mode);
		}


		/// <summary>
		/// Needs at least four points. The tension float follows the point list.
		/// </summary>
		public void DrawCurve(PointCollection points, float  tension)
		{
			if (points == null) throw new ArgumentNullException("points");
			if (points.Count < 4) throw new ArgumentOutOfRangeException("points", "[4, ...]");

			_writer.Write(Functions.DrawCurve);
			_writer.Write(points);
			_writer.Write(tension);
		}

		public void DrawClosedCurve(PointCollection points, float  tension, PaintMode mode = PaintMode.Stroke)
		{
			if (points == null) throw new ArgumentNullException("points");
			if (points.Count < 4) throw new ArgumentOutOfRangeException("points", "[4, ...]");

			_writer.Write(Functions.DrawClosedCurve);
			_writer.Write(points);
			_writer.Write(tension);
			_writer.Write((byte)mode);
		}

		public void DrawBezier(float x1, float y1, float x2, float y2, float x3, float y3, float x4, float y4)
		{
			_writer.Write(Functions.DrawBezier);

			_writer.Write(x1);
			_writer.Write(y1);
			_writer.Write(x2);
			_writer.Write(y2);
			_writer.Write(x3);
			_writer.Write(y3);
			_writer.Write(x4);
			_writer.Write(y4);
		}

		/// <summary>
		/// Writes the same record as the eight-float overload, and needs exactly four points.
		/// </summary>
		public void DrawBezier(PointF[] aPoints)
		{
			if (aPoints.Length != 4)
			{
				throw new ArgumentException("aPoints: wrong length");
			}

			_writer.Write(Functions.DrawBezier);

			for (var i = 0; i <= 3; i++)
			{
				_writer.Write(aPoints[i].X);
				_writer.Write(aPoints[i].Y);
			}
		}

		/// <summary>
		/// Needs 3k + 1 points with k of at least 1, that is the start point plus three points per
		/// segment. So 4, 7 and 10 are accepted, while 6 is rejected.
		/// </summary>
		public void DrawBeziers(PointCollection points, PaintMode mode = PaintMode.Stroke)
		{
			if (points == null) throw new ArgumentNullException("points");

			var n = points.Count;
			if (n < 4 || ((n - 1) % 3) != 0)
			{
				throw new ArgumentOutOfRangeException("points", "[4, ...] AND MOD 3");
			}

			_writer.Write(Functions.DrawBeziers);
			_writer.Write(points);
			_writer.Write((byte)mode);
		}


		/// <summary>
		/// Opens a path that MoveTo, LineTo, CurveTo and ClosePath add to and EndShape ends. This
		/// canvas writes each record as called and makes no pairing check.
		/// </summary>
		public void StartShape(PaintMode mode)
		{
			_writer.Write(Functions.StartShape);
			_writer.Write((byte)mode);
		}

		public void MoveTo(float x, float y)
		{
			_writer.Write(Functions.MoveTo);

			_writer.Write(x);
			_writer.Write(y);
		}

		public void MoveTo(PointF pt)
		{
			_writer.Write(Functions.MoveTo);

			_writer.Write(pt.X);
			_writer.Write(pt.Y);
		}

		public void LineTo(float x, float y)
		{
			_writer.Write(Functions.LineTo);

			_writer.Write(x);
			_writer.Write(y);
		}

		public void LineTo(PointF pt)
		{
			_writer.Write(Functions.LineTo);

			_writer.Write(pt.X);
			_writer.Write(pt.Y);
		}

		public void CurveTo(float x1, float y1, float x2, float y2, float x3, float y3)
		{
			_writer.Write(Functions.CurveTo);

			_writer.Write(x1);
			_writer.Write(y1);
			_writer.Write(x2);
			_writer.Write(y2);
			_writer.Write(x3);
			_writer.Write(y3);
		}

		public void CurveTo(PointF P1, PointF P2, PointF P3)
		{
			_writer.Write(Functions.CurveTo);

			_writer.Write(P1.X);
			_writer.Write(P1.Y);
			_writer.Write(P2.X);
			_writer.Write(P2.Y);
			_writer.Write(P3.X);
			_writer.Write(P3.Y);
		}

		public void ClosePath()
		{
			_writer.Write(Functions.ClosePath);
		}

		public void EndShape()
		{
			_writer.Write(Functions.EndShape);
		}


		/// <summary>
		/// A null image writes nothing. A new image is registered like a font: its index is the
		/// current count, and it is appended to Images. The record is the opcode, the int index,
		/// then x, y, width and height.
		/// </summary>
		public void DrawImage(Obmevel.Graphics.Image image, float x, float y, float width, float height)
		{
			// Here is only Adding to report. Normal Output is part of serialize
			if (image == null) return;

			_writer.Write(Functions.DrawImage);

			if (_report.ImageIndexes.ContainsKey(image))
			{
				_writer.Write(_report.ImageIndexes[image]);
			}
			else
			{
				var intNewIndex = _report.ImageIndexes.Count;

				_report.ImageIndexes.Add(image, intNewIndex);
				_report.Images.Add(image);

				_writer.Write(intNewIndex);
			}

			_writer.Write(x);
			_writer.Write(y);
			_writer.Write(width);
			_writer.Write(height);
		}

		#endregion


		#region IElement properties

		/// <summary>
		/// Unlike the Width property, this returns the field as it is, possibly the shared default,
		/// without replacing it.
		/// </summary>
		public Width GetWidth()
		{
			return _width;
		}

		public Height GetHeight()
		{
			return _height;
		}

		public Spacings GetSpacings()
		{
			return _spacings;
		}

		/// <summary>
		/// Width comes from the scene width less the left and right spacings. Relative values are
		/// percentages of that, so a scene of 500 with spacings 20 and 20 at 50% gives 460 * 50 /
		/// 100 = 230. Height is worked out the same way from ResidualHeight. Negative results
		/// become 0, and an unknown type leaves 0.
		/// </summary>
		public override MeasureResult Measure(Obmevel.Report.Projection.Composition composition, IGraphics graphics, bool breakApart)
		{
			var intWidth = 0f;
			var intHeight = 0f;

			switch (_width.Type)
			{
				case WidthType.Default:
					intWidth = composition.Scene.Width - _spacings.Left - _spacings.Right;
					break;
				case WidthType.Direct:
					intWidth = ((DirectWidth)_width).Value;
					break;
				case WidthType.Relative:
					intWidth = ((composition.Scene.Width - _spacings.Left - _spacings.Right) * ((RelativeWidth)_width).Value) / 100f;
					break;
			}

			if (intWidth < 0f) intWidth = 0f;

			switch (_height.Type)
			{
				case HeightType.Default:
					intHeight = composition.ResidualHeight - _spacings.Top - _spacings.Bottom;
					break;
				case HeightType.Direct:
					intHeight = ((DirectHeight)_height).Value;
					break;
				case HeightType.Relative:
					intHeight = ((composition.ResidualHeight - _spacings.Top - _spacings.Bottom) * ((RelativeHeight)_height).Value) / 100f;
					break;
			}

			if (intHeight < 0f) intHeight = 0f;

			var area = new Projection.Canvas.Canvas(this);

			area.Parent = composition;
			area.Left = composition.Scene.Left;
			area.Top = composition.Scene.Top;
			area.Width = intWidth;
			area.Height = intHeight;
			area.Spacings = _spacings;

			// A positioned canvas is offset from the scene origin and rotated by the location's
			// angle. A flow canvas is placed below the content already laid out.
			if (Location != null)
			{
				area.Left += Location.Left;
				area.Top += Location.Top;
				area.Angle = Location.Angle;
			}
			else
			{
				area.Left += _spacings.Left;
				area.Top += composition.ActiveHeight + _spacings.Top;
			}

			// Only a flow canvas can be refused. If breakApart is false and its height exceeds the
			// space left, it resets and reports None. A Default height always equals that space,
			// so it always fits.
			if (Location == null && area.Height > composition.ResidualHeight - _spacings.Top - _spacings.Bottom && !breakApart)
			{
				Reset();
				return MeasureResult.None;
			}

			area.ResetScene();

			composition.Content.Add(area);

			// Keeps the first area produced, even when Measure runs again later.
			if (_area == null) _area = area;

			// Only a flow canvas moves the composition down, by its height plus the top and bottom
			// spacings.
			if (Location == null) composition.ActiveHeight += area.Height + _spacings.Top + _spacings.Bottom;

			return MeasureResult.All;
		}

		/// <summary>
		/// Each call returns a new Proxy wrapping this canvas. Drawing through it records into this
		/// canvas's stream.
		/// </summary>
		public IGraphics AsGraphics()
		{
			return new Proxy(this);
		}

		/// <summary>
		/// Calls visitor.Process and then visitor.Exit for this canvas, with no child elements
		/// visited between them.
		/// </summary>
		public override void Process(IVisitor visitor)
		{
			visitor.Process(this);
			visitor.Exit(this);
		}
		#endregion
	}
}
