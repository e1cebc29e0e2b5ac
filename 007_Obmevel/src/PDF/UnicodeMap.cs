/*
 * Builds a ToUnicode CMap stream that maps the character codes a font uses back to Unicode
 * characters. Add records pairs in call order, and duplicates are kept. Write produces the CMap
 * text with a codespace range that depends on whether the font is composite, emits the pairs in
 * bfchar blocks, and then deflates and optionally encrypts the text the same way Stream does.
 */
using System;
using System.Collections.Generic;
using System.IO;
using Obmevel.PDF.Atoms;
using Obmevel.Utils;

namespace Obmevel.PDF
{
    internal class UnicodeMap : Object
    {
        private List<UnicodeItem> _content;
        private FontReference _fontReference;

        public UnicodeMap(FontReference fontReference)
        {
            _content = new List<UnicodeItem>(256);
            _fontReference = fontReference;
        }

        public void Add(char ch, int code)
        {
            _content.Add(new UnicodeItem(ch, code));
        }

        public override void Write(Writer writer)
        {
            writer.Write(_id);
            writer.Write(" 0 obj");
            writer.Write((byte)0x0A);

            var content = new MemoryStream();
            var map = new Writer(content);
            // The CMap text is built in its own memory buffer so that it can be compressed before
            // Length is known.
            map.Write(@"/CIDInit /ProcSet findresource begin");
            map.Write((byte)0x0A);
            map.Write(@"12 dict begin");
            map.Write((byte)0x0A);
            map.Write(@"begincmap");
            map.Write((byte)0x0A);
            // The registry and the CMap name both come from the font's resource name with "+0"
            // appended.
            map.Write(@"/CIDSystemInfo <</Registry (" + _fontReference.Font.ResourceName() + "+0) /Supplement 0 >> def");
            map.Write((byte)0x0A);
            map.Write(@"/CMapName /" + _fontReference.Font.ResourceName() + "+0 def");
            map.Write((byte)0x0A);
            map.Write(@"/CMapType 2 def");
            map.Write((byte)0x0A);
            if (_fontReference.Font.Composite)
            {
                // Composite fonts use two-byte codes, so the codespace covers 0000 to FFFF.
                map.Write(@"1 begincodespacerange <0000><FFFF> endcodespacerange");
            }
            else
            {
                // A simple font's single-byte codespace runs from its encoding's first to last
                // index, or 00 to FF if it has no encoding.
                Encoding encoding = _fontReference.Encoding;
                if (encoding != null)
                {
                    map.Write("1 begincodespacerange <" + Converter.ToHex((byte)encoding.FirstIndex) + "><" +
                              Converter.ToHex((byte)encoding.LastIndex) + "> endcodespacerange");
                }
                else
                {
                    map.Write("1 begincodespacerange <" + Converter.ToHex((byte)0x00) + "><" + Converter.ToHex((byte)0xFF) + "> endcodespacerange");
                }
            }
            map.Write((byte)0x0A);

            int count = _content.Count;
            // Pairs go out in bfchar blocks of at most 100. For example, 250 pairs give blocks of
            // 100, 100 and then 50, because the final pass lowers limit to the 50 that remain.
            // With no pairs, no block is written.
            int limit = 100;
            int offset = 0;
            while (count > 0)
            {
                if (count < 100)
                {
                    limit = count;
                }
                map.Write(limit + " beginbfchar");
                map.Write((byte)0x0A);
                if (_fontReference.Font.Composite)
                {
                    for (int i = 0; i < limit; i++)
                    {
                        UnicodeItem item = _content[i + offset];
                        // A composite code is split into a high byte and a low byte; for example,
                        // code 0x0123 is written as <0123>.
                        byte b0 = (byte)((item.Code >> 8) & 0xFF);
                        byte b1 = (byte)item.Code;
                        // The character is written as its two UTF-16 bytes.
                        byte c0 = (byte)((item.Char >> 8) & 0xFF);
                        byte c1 = (byte)item.Char;
                        map.Write("<" + Converter.ToHex(b0) + Converter.ToHex(b1) +
                                  "> <" + Converter.ToHex(c0) + Converter.ToHex(c1) + ">");
                        map.Write((byte)0x0A);    
                    }
                }
                else
                {
                    for (int i = 0; i < limit; i++)
                    {
                        UnicodeItem item = _content[i + offset];
                        byte c0 = (byte)((item.Char >> 8) & 0xFF);
                        byte c1 = (byte)item.Char;
                        // A simple font's code is cut to one byte to match the single-byte
                        // codespace.
                        map.Write("<" + Converter.ToHex((byte)item.Code) + 
                                  "><" + Converter.ToHex(c0) + Converter.ToHex(c1) + ">");
                        map.Write((byte)0x0A);
                    }
                }
                map.Write(@"endbfchar");
                map.Write((byte)0x0A);
                // These counters always step by 100; after a short final block count goes negative
                // and the loop ends.
                count -= 100;
                offset += 100;
            }

            map.Write(@"endcmap");
            map.Write((byte)0x0A);
            map.Write(@"CMapName currentdict /CMap defineresource pop");
            map.Write((byte)0x0A);
            map.Write(@"end");
            map.Write((byte)0x0A);
            map.Write(@"end");

            var dictionary = new PDF.Atoms.Dictionary { WrapBound = 0x01 };

            content.Position = 0;
            content = _document.Compressor.Deflate(content);

            Encryptor encryptor = writer.Encryptor;
            if (encryptor != null)
            {
                content.Position = 0;
                content = encryptor.Cipher.Encrypt(content, encryptor.Key);
            }

            // As in Stream, Length is the size after deflation and encryption.
            dictionary.Add(new Name("Length"), new PDF.Atoms.Long(content.Length));
            dictionary.Add(new Name("Filter"), new Name("FlateDecode"));

            dictionary.Write(writer);
            writer.Write((byte)0x0A);
            writer.Write("stream");
            writer.Write((byte)0x0D);
            writer.Write((byte)0x0A);
            writer.WriteUnchecked(content.ToArray());
            writer.Write((byte)0x0D);
            writer.Write((byte)0x0A);
            writer.Write("endstream");
            writer.Write((byte)0x0A);
            writer.Write("endobj");
            writer.Write((byte)0x0A);
        }

        private class UnicodeItem
        {
            private char _ch;
            private int _code;

            public UnicodeItem(char ch, int code)
            {
                _ch = ch;
                _code = code;
            }

            public char Char
            {
                get { return _ch; }
            }

            public int Code
            {
                get { return _code; }
            }
        }
    }
}
