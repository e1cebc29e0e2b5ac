/*
 * Builds the text-object part of a PDF content stream. The setters only record font, fill,
 * character spacing and position, and mark what changed. OutText, while the operator is open and
 * has a font, emits only the pending state operators (pattern or color, Tc, Tm or Td, Tf) and then
 * the characters as one or more Tj strings. Open and Close write BT and ET, and OutText clears
 * _empty so the selecting Semaphore flushes the buffer.
 */
using System;
using Obmevel.Utils;

namespace Obmevel.PDF.Operators
{
	internal class TextOperator: Operator
	{
		private Font _font;
		private string _fontName;
		private float _fontSize;
		private int _referenceIndex;
		
		private float _offsetX;
		private float _offsetY;
		private float _posX;
		private float _posY;

		private float _fillR;
		private float _fillG;
		private float _fillB;
		private Pattern _fillPattern;

		private float _charSpacing;

		private bool _applyFont;
		private bool _applyMatrix;
		private bool _applyFillColor;
		private bool _applyFillPattern;
		private bool _applyCharSpacing;

		public TextOperator(Document document): base(document)
		{
			_referenceIndex = -1;
		}

		/// <summary>
		/// Name, size and reference index are compared with the last recorded values, and only a
		/// change sets _applyFont, so calling again with the same font emits no extra Tf.
		/// </summary>
		public void SetFont(Font font)
		{
			if(_fontName == null || _fontName != font.Name)
			{
				_fontName = font.Name;
				_applyFont = true;
			}
			if(_fontSize != font.Size)
			{
				_fontSize = font.Size;
				_applyFont = true;
			}
			if(_referenceIndex != font.ReferenceIndex)
			{
				_referenceIndex = font.ReferenceIndex;
				_applyFont = true;
			}
			_font = font;
		}
	
		/// <summary>
		/// Pattern and solid color exclude each other: setting one cancels the pending other, so
		/// only the last one set is emitted.
		/// </summary>
		public void SetFillPattern(Pattern pattern)
		{
			_fillPattern = pattern;
			_applyFillPattern = true;
			_applyFillColor = false;
		}
		
		public void SetFillColor(float r,float g,float b)
		{
			_fillR = r;
			_fillG = g;
			_fillB = b;
			_applyFillColor = true;
			_applyFillPattern = false;
		}

		public void SetCharSpacing(float value)
		{
			_charSpacing = value;
			_applyCharSpacing = true;
		}

		/// <summary>
		/// Only records the target; OutText later turns it into an absolute Tm or a relative Td.
		/// </summary>
		public void SetPosition(float x,float y)
		{
			_offsetX = x;
			_offsetY = y;
		}

		public void OutText(string text)
		{
			if(_active && _font != null)
			{
				int length = text.Length;
				// Empty text and a single character at or below the space code (32) emit nothing,
				// not even pending color or position operators.
				if(length == 0 || (length == 1 && text[0] <= 32)) return;
				if(_applyFillPattern)
				{
					_writer.Write("/Pattern cs ");
					_writer.Write("/");
					_writer.Write(_fillPattern.ResourceName());
					_writer.Write(" scn ");
					_applyFillPattern = false;
				}
				
				if(_applyFillColor)
				{
					float c,m,y,k,val;
					switch(_document.ColorSpace)
					{
						case ColorSpace.Gray:
							// Luminance weighting, for example pure red (1,0,0) gives 0.3.
							val = 0.3f * _fillR + 0.59f * _fillG + 0.11f * _fillB;
							_writer.Write(val);
							_writer.Write(" g ");
							break;
						case ColorSpace.RGB:
							_writer.Write(_fillR);
							_writer.Write(" ");
							_writer.Write(_fillG);
							_writer.Write(" ");
							_writer.Write(_fillB);
							_writer.Write(" rg ");
							break;
						case ColorSpace.CMYK:
							// For RGB (0.2,0.5,0.8): c=0.8, m=0.5, y=0.2, k=min=0.2, giving 0.6
							// 0.3 0 0.2 k.
							c = 1 - _fillR;
							m = 1 - _fillG;
							y = 1 - _fillB;
							k = c;
							if(k > m) k = m;
							if(k > y) k = y;
							c -= k;
							m -= k;
							y -= k;
							_writer.Write(c);
							_writer.Write(" ");
							_writer.Write(m);
							_writer.Write(" ");
							_writer.Write(y);
							_writer.Write(" ");
							_writer.Write(k);
							_writer.Write(" k ");
							break;
						// Other color spaces write nothing, but the flag below is still cleared.
						default:
							break;
					}
					_applyFillColor = false;
				}
				
				if(_applyCharSpacing)
				{
					_writer.Write(_charSpacing);
					_writer.Write(" Tc ");
					_applyCharSpacing = false;
				}

				if(_applyMatrix)
				{
					// Absolute text matrix with the vertical axis mirrored, placing the text at
					// the recorded offset.
					_writer.Write("1 0 0 -1 ");
					_writer.Write(_offsetX);
					_writer.Write(" ");
					_writer.Write(_offsetY);
					_writer.Write(" Tm ");
					_applyMatrix = false;
				}
				else
				{
					// Td moves relative to the previous text position, with dy inverted to match
					// the mirrored matrix; from (10,20) to (15,50) this writes 5 -30 Td. _posX and
					// _posY start at zero, so without an earlier ForseApplyMatrix the first Td is
					// measured from the origin.
					float dx = _offsetX - _posX;
					float dy = _posY - _offsetY;
					_writer.Write(dx);
					_writer.Write(" ");
					_writer.Write(dy);
					_writer.Write(" Td ");
				}
				
				_posX = _offsetX;
				_posY = _offsetY;

				bool dirty = false;
				for(int i=0; i<length; i++)
				{
					char ch = text[i];
					int charcode = _font.CharCode(ch);
					// Checked after each CharCode call, so a change of the font's reference index
					// between characters closes the open string and emits a new Tf before
					// continuing.
					if(_applyFont || _referenceIndex != _font.ReferenceIndex)
					{
						_applyFont = false;
						_referenceIndex = _font.ReferenceIndex;
						if(dirty)
						{
							// The closing delimiter must match the opening one: > for hex strings
							// of composite fonts, ) for literal strings.
							if(_font.Composite) _writer.Write("> Tj ");
							else _writer.Write(") Tj ");
							dirty = false;
						}
						_writer.Write("/");
						_writer.Write(_font.ResourceName());
						_writer.Write(" ");
						_writer.Write(_fontSize);
						_writer.Write(" Tf ");
					}
					if(dirty == false)
					{
						if(_font.Composite) _writer.Write("<");
						else _writer.Write("(");
						dirty = true;
					}
					
					if(_font.Composite)
					{
						// Composite fonts take two bytes per character, high byte first, each
						// written through Converter.ToHex inside the hex string.
						byte ch1 = (byte)((charcode >> 8) & 0xff);
						byte ch2 = (byte)(charcode & 0xff);
						
						_writer.Write(Converter.ToHex(ch1));
						_writer.Write(Converter.ToHex(ch2));
					}
					else if(_font.Symbolic)
					{
						// Symbolic fonts write each code as a backslash escape with the digits
						// from Converter.ToOctal.
						_writer.Write("\\" + Converter.ToOctal(charcode));
					}
					else
					{
						_writer.Write((char)(charcode));
					}
					
				}
				if(dirty)
				{
					if(_font.Composite) _writer.Write("> Tj ");
					else _writer.Write(") Tj ");
					dirty = false;
				}
				// Marks the buffer as holding output so FlushWrite copies it.
				_empty = false;
			}
		}

		public override void Open()
		{
			// The guard keeps repeated Open calls from writing a second BT; Close guards ET the
			// same way.
			if(_active == false)
			{
				_writer.Write((byte)'\n');
				_writer.Write("BT");
				_writer.Write((byte)'\n');
				_active = true;
			}
		}

		public override void Close()
		{
			if(_active == true)
			{
				_writer.Write((byte)'\n');
				_writer.Write("ET");
				_writer.Write((byte)'\n');
				_active = false;
			}
		}
		
		/// <summary>
		/// Makes the next OutText emit Tf even if the font has not changed.
		/// </summary>
		public void ForceApplyFont()
		{
			_applyFont = true;
		}

		/// <summary>
		/// Makes the next OutText emit an absolute Tm instead of a relative Td.
		/// </summary>
		public void ForseApplyMatrix()
		{
			_applyMatrix = true;
		}
	}
}
