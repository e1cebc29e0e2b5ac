/*
 * Draws a string around a circle as a report extension, one rotated character at a time, and
 * persists its settings to a binary stream. OnMeasure asks for a square big enough for the circle
 * plus one font ascent on each side. OnDraw centers the circle in the given box and moves along
 * the circle by character half-widths. Save and Load must handle the fields in the same order:
 * text, font data, font size, color, radius, angle.
 */
using System;
using System.IO;
using System.Text;

namespace Obmevel.ReportWriter.Extensions {
	
	using Report;
	using Graphics;
	
	public class TextOnCircle : IExtension {
		
		private String _factoryId;
		private String _id;
		
		private String _text;
		private Font _font;
		private Color _color;
		private float _radius;
		private float _angle;
		
		public TextOnCircle(String factoryId, String id) {
			_factoryId = factoryId;
			_id = id;
		}
		
		public String FactoryId { get { return _factoryId; } }
		
		public String Id { get { return _id; } }
		
		public String Text { get { return _text; } set { _text = value; } }
		
		public Font Font { get { return _font; } set { _font = value; } }
		
		public Color Color { get { return _color; } set { _color = value; } }
		
		public float Radius { get { return _radius; } set { _radius = value; } }
		
		public float Angle { get { return _angle; } set { _angle = value; } }
		
		public Size OnMeasure(IGraphics graphics) {
			graphics.Font = _font;
			// The side is 2 × (radius + ascent), so radius 50 and ascent 10 give a 120 × 120 box.
			float metric = (_radius + graphics.FontMetrics.Ascent) * 2;
			return new Size(metric, metric);
		}

		public void OnDraw(IGraphics graphics, float x, float y, float width, float height) {
			graphics.Font = _font;
			graphics.Brush = new SolidColorBrush(_color);
			float centerX = x + width / 2;
			float centerY = y + height / 2;
			// This is the baseline radius, so each glyph sits one ascent outside Radius.
			float metric = _radius + graphics.FontMetrics.Ascent;
			
			float charWidth = 0;
			float charHeight = graphics.FontMetrics.Height;
			int index = 0;
			int length = _text.Length;
			char charData = ' ';
			
			// With empty text, the loop below never runs and nothing is drawn.
			if (length > 0) {
				charData = _text[0];
				charWidth = graphics.CharWidth(charData);
			}
			
			// The angle starts at Angle, in degrees. Each pass draws one character, then advances
			// by that character's half-width and the next character's half-width, so neighbours
			// touch without overlapping.
			for (float angle = _angle; index < length;) {
				float radian = (float)(angle / 180 * System.Math.PI);
				float charX = (centerX + metric * (float)System.Math.Cos(radian));
				float charY = (centerY + metric * (float)System.Math.Sin(radian));
				// The state is saved and restored around the rotation so the rotation applies to
				// this glyph only.
				graphics.SaveState();
				// Adding 90 degrees turns the glyph tangent to the circle at its point.
				graphics.Rotate(charX, charY, 90 + angle);
				// Shifting left by half the width centers the glyph on its point on the circle.
				graphics.DrawString(charX - charWidth / 2, charY, charData.ToString());
				graphics.RestoreState();
				
				// This converts a half-width to the angle it subtends at radius metric. Width 10
				// at metric 50 gives atan(0.1), about 5.71 degrees.
				angle += (float)(System.Math.Atan(charWidth / 2 / metric) / System.Math.PI * 180);
				
				if (++index < length) {
					charData = _text[index];
					charWidth = graphics.CharWidth(charData);
					
					angle += (float)(System.Math.Atan(charWidth / 2 / metric) / System.Math.PI * 180);
				}
			}
		}

		public void Save(Stream stream) {
			Write(stream, _text);
			// Write moves the font stream's Position to 0 and reads it through, so the lock keeps
			// other code that locks this stream from moving it mid-copy.
			lock (_font.Stream) {
				Write(stream, _font.Stream);
			}
			Write(stream, _font.Size);
			Write(stream, _color);
			Write(stream, _radius);
			Write(stream, _angle);
		}
		
		/// <summary>
		/// Writes the int big-endian, most significant byte first. ReadInt reassembles it in the
		/// same order.
		/// </summary>
		private void Write(Stream stream, int value) {
			byte bit3 = (byte)(value >> 24);
			byte bit2 = (byte)(value >> 16);
			byte bit1 = (byte)(value >> 8);
			byte bit0 = (byte)value;
			
			stream.WriteByte(bit3);
			stream.WriteByte(bit2);
			stream.WriteByte(bit1);
			stream.WriteByte(bit0);
		}
		
		/// <summary>
		/// BitConverter uses the machine's byte order, unlike the int writer. ReadFloat decodes
		/// with BitConverter in the same way.
		/// </summary>
		private void Write(Stream stream, float value) {
			byte[] buffer = BitConverter.GetBytes(value);
			stream.WriteByte(buffer[0]);
			stream.WriteByte(buffer[1]);
			stream.WriteByte(buffer[2]);
			stream.WriteByte(buffer[3]);
		}
		
		private void Write(Stream stream, Color color) {
			stream.WriteByte(color.A);
			stream.WriteByte(color.R);
			stream.WriteByte(color.G);
			stream.WriteByte(color.B);
		}
		
		/// <summary>
		/// The length prefix counts chars, and each char takes two bytes, high byte first. "Hi"
		/// therefore takes 4 + 4 bytes.
		/// </summary>
		private void Write(Stream stream, String text) {
			Write(stream, text.Length);
			foreach (char charData in text) {
				byte bitH = (byte)(charData >> 8);
				byte bitL = (byte)charData;
				stream.WriteByte(bitH);
				stream.WriteByte(bitL);
			}
		}
		
		/// <summary>
		/// Copies the whole source stream from position 0, behind a length prefix.
		/// </summary>
		private void Write(Stream stream, Stream s) {
			int length = (int)s.Length;
			byte[] buffer = new byte[length];
			s.Position = 0;
			s.Read(buffer, 0, length);
			Write(stream, length);
			stream.Write(buffer, 0, length);
		}

		/// <summary>
		/// The reads must follow Save's field order exactly.
		/// </summary>
		public void Load(Stream stream) {
			_text = ReadString(stream);
			Stream s = ReadStream(stream);
			float fontSize = ReadFloat(stream);
			_font = new Font(s, fontSize);
			_color = ReadColor(stream);
			_radius = ReadFloat(stream);
			_angle = ReadFloat(stream);
		}
		
		private int ReadInt(Stream stream) {
			int bit3 = stream.ReadByte();
			int bit2 = stream.ReadByte();
			int bit1 = stream.ReadByte();
			int bit0 = stream.ReadByte();
			// A high byte of 0x80 or more lands in the sign bit and gives a negative result, which
			// the length checks reject.
			bit3 <<= 24;
			bit2 <<= 16;
			bit1 <<= 8;
			return bit3 | bit2 | bit1 | bit0;
		}
		
		private float ReadFloat(Stream stream) {
			byte[] value = new byte[4];
			value[0] = (byte)stream.ReadByte();
			value[1] = (byte)stream.ReadByte();
			value[2] = (byte)stream.ReadByte();
			value[3] = (byte)stream.ReadByte();
			return BitConverter.ToSingle(value, 0);
		}
		
		private Color ReadColor(Stream stream) {
			byte alpha = (byte)stream.ReadByte();
			byte red = (byte)stream.ReadByte();
			byte green = (byte)stream.ReadByte();
			byte blue = (byte)stream.ReadByte();
			return new Color(alpha, red, green, blue);
		}
		
		private String ReadString(Stream stream) {
			int index = 0;
			int length = ReadInt(stream);
			if (length < 0) {
				throw new InvalidDataException("Invalid text length.");
			}
			StringBuilder sb = new StringBuilder();
			
			while (index < length) {
				int bitH = stream.ReadByte();
				int bitL = stream.ReadByte();
				// ReadByte returns -1 at end of stream, so a truncated string throws instead of
				// appending garbage.
				if (bitH < 0 || bitL < 0) {
					throw new EndOfStreamException();
				}
				sb.Append((char)((bitH << 8) | bitL));
				index++;
			}
			
			return sb.ToString();
		}
		
		private Stream ReadStream(Stream stream) {
			int length = ReadInt(stream);
			if (length < 0) {
				throw new InvalidDataException("Invalid stream length.");
			}
			MemoryStream result = new MemoryStream();
			byte[] buffer = new byte[4096];
			int remaining = length;
			// Read may return fewer bytes than requested, so the copy loops in chunks of up to
			// 4096 bytes until length bytes have arrived.
			while (remaining > 0) {
				int count = stream.Read(buffer, 0, System.Math.Min(buffer.Length, remaining));
				if (count <= 0) {
					throw new EndOfStreamException();
				}
				result.Write(buffer, 0, count);
				remaining -= count;
			}
			// Rewinds the stream so the Font constructor reads the font data from its start.
			result.Position = 0;
			return result;
		}

	}
}
