/*
 * Collects pairs of a Unicode character and a font code, then serializes them as a CMap program
 * inside a deflated, optionally encrypted PDF stream object. Write reads the font's resource name,
 * composite flag and encoding through the stored font reference. For composite fonts the codes are
 * written as two bytes over a 0000–FFFF codespace. For other fonts the codes are written as one
 * byte over the encoding's index range, or 00–FF when there is no encoding. Pairs are emitted in
 * insertion order, in bfchar blocks of at most 100.
 */
using System.Collections.Generic;
using System.IO;
using Obmevel.Sparkle.PDF.Atoms;
using Obmevel.Sparkle.Utils;

namespace Obmevel.Sparkle.PDF
{
    // Unicode mapping.
    // Compare to fonts, concept of Unicode mapping is lightweight by itself.
    // But serialization into PDF format is a burden. Thus a reverse reference to font.
    internal class UnicodeMap : Object
    {
        // Mapping content.
        private List<UnicodeItem> _content;

        /// <summary>
        /// Write dereferences Font on this reference, so it must be set with a font by the time the
        /// map is serialized.
        /// </summary>
        private FontReference _fontReference;

        /// <summary>
        /// Character mapper constructor.
        /// </summary>
        /// <param name="fontReference">
        /// Font reference to which we belong.
        /// </param>
        public UnicodeMap(FontReference fontReference)
        {
            // 256 is only the starting capacity, and the list grows past it as needed.
            _content = new List<UnicodeItem>(256);
            _fontReference = fontReference;
        }

        // Add one character mapping.
        public void Add(char ch, int code)
        {
            // Pairs are neither deduplicated nor sorted, so each call becomes its own bfchar line,
            // in call order.
            _content.Add(new UnicodeItem(ch, code));
        }

        // Serialization.
        public override void Write(Writer writer)
        {
            writer.Write(_id);
            writer.Write(" 0 obj");
            writer.Write((byte)10);

            MemoryStream content = new MemoryStream();
            Writer contentWriter = new Writer(content);

            contentWriter.Write("/CIDInit /ProcSet findresource begin");
            contentWriter.Write((byte)10);
            contentWriter.Write("12 dict begin");
            contentWriter.Write((byte)10);

            contentWriter.Write("begincmap");
            contentWriter.Write((byte)10);
            // Both the registry and the CMap name are built from the font's ResourceName with "+0"
            // appended.
            contentWriter.Write("/CIDSystemInfo <</Registry (" + _fontReference.Font.ResourceName() + "+0) /Supplement 0 >> def");
            contentWriter.Write((byte)10);
            contentWriter.Write("/CMapName /" + _fontReference.Font.ResourceName() + "+0 def");
            contentWriter.Write((byte)10);
            contentWriter.Write("/CMapType 2 def");
            contentWriter.Write((byte)10);

            // Composite fonts use two-byte codes, matching the two-byte hex pairs written in the
            // composite loop below.
            if (_fontReference.Font.Composite)
            {
                contentWriter.Write("1 begincodespacerange <0000><FFFF> endcodespacerange");
            }
            else
            {
                Encoding encoding = _fontReference.Encoding;

                if (encoding != null)
                {
                    // FirstIndex and LastIndex are cast to byte, so only their low 8 bits bound
                    // the one-byte codespace.
                    contentWriter.Write("1 begincodespacerange <" + Converter.ToHex((byte)encoding.FirstIndex) +
                                        "><" +
                                        Converter.ToHex((byte)encoding.LastIndex) + "> endcodespacerange");
                }
                else
                {
                    contentWriter.Write("1 begincodespacerange <" + Converter.ToHex(0) + "><" +
                                        Converter.ToHex(255) + "> endcodespacerange");
                }
            }

            contentWriter.Write((byte)10);

            // List could have more than 100 entries in map, split them into groups.
            int total = _content.Count;
            int count = 100; // PDF limit is 100 pairs per item.
            int shift = 0;
            // Blocks are cut at 100 pairs: with 250 items, total goes 250→150→50, writing blocks
            // of 100, 100 and 50, then drops to −50 and stops. With exactly 200 items there are
            // two full blocks. An empty map writes no bfchar block at all.
            while (total > 0)
            {
                if (total < 100)
                {
                    count = total;
                }

                contentWriter.Write(count + " beginbfchar");
                contentWriter.Write((byte)10);
                if (_fontReference.Font.Composite)
                {
                    for (int i = 0; i < count; i++)
                    {
                        UnicodeItem item = _content[i + shift];
                        // Only the low 16 bits of Code are kept; for example, 0x0123 splits into
                        // hi 0x01 and lo 0x23, written before the character's two bytes.
                        byte hi = (byte)(item.Code >> 8);
                        byte lo = (byte)item.Code;
                        byte uh = (byte)(item.Char >> 8);
                        byte ul = (byte)(item.Char);
                        contentWriter.Write("<" + Converter.ToHex(hi) + Converter.ToHex(lo) + "> <" +
                                            Converter.ToHex(uh) + Converter.ToHex(ul) + ">");
                        contentWriter.Write((byte)10);
                    }
                }
                else
                {
                    for (int i = 0; i < count; i++)
                    {
                        UnicodeItem item = _content[i + shift];
                        byte uh = (byte)(item.Char >> 8);
                        byte ul = (byte)(item.Char);
                        // A simple font keeps only the low byte of Code, while the character is
                        // still written as two bytes.
                        contentWriter.Write("<" + Converter.ToHex((byte)item.Code) + "><" + Converter.ToHex(uh)
                                            + Converter.ToHex(ul) + ">");
                        contentWriter.Write((byte)10);
                    }
                }

                contentWriter.Write("endbfchar");
                contentWriter.Write((byte)10);

                // Subtracting a fixed 100 rather than count is harmless on the last block, because
                // total then becomes zero or negative and the loop ends.
                total -= 100;
                shift += 100;
            }

            contentWriter.Write("endcmap");
            contentWriter.Write((byte)10);
            contentWriter.Write("CMapName currentdict /CMap defineresource pop");
            contentWriter.Write((byte)10);
            contentWriter.Write("end");
            contentWriter.Write((byte)10);
            contentWriter.Write("end");

            Dictionary dictionary = new Dictionary();
            dictionary.WrapBound = 1;
            // The CMap text was written through contentWriter, which leaves the stream positioned
            // at its end, so it is rewound before deflating.
            content.Position = 0;
            content = _document.Compressor.Deflate(content);

            // And encryption.
            Encryptor encryptor = writer.Encryptor;
            // Encryption is applied to the already-deflated bytes, so a reader must decrypt before
            // inflating.
            if (encryptor != null)
            {
                content.Position = 0;
                content = encryptor.Cipher.Encrypt(content, encryptor.Key);
            }

            // Length is measured after compression and encryption, matching the bytes written out
            // as the stream body.
            dictionary.Add(new Name("Length"),
                           new Long(content.Length));
            dictionary.Add(new Name("Filter"), new Name("FlateDecode"));
            dictionary.Write(writer);
            writer.Write((byte)10);
            writer.Write("stream");
            writer.Write((byte)13);
            writer.Write((byte)10);
            writer.WriteUnchecked(content.ToArray());

            // By PDF standard (section A.1) this should be EOL, 
            // but they hadn't take into consideration an ability to contain EOL inside.
            writer.Write((byte)13);
            writer.Write((byte)10);
            writer.Write("endstream");
            writer.Write((byte)10);
            writer.Write("endobj");
            writer.Write((byte)10);
        }

        // One glyph mapping.
        private class UnicodeItem
        {
            // Character.
            private char _ch;

            // Code.
            private int _code;

            // Item constructor.
            public UnicodeItem(char ch, int code)
            {
                _ch = ch;
                _code = code;
            }

            public char Char
            {
                get
                {
                    return _ch;
                }
            }

            public int Code
            {
                get
                {
                    return _code;
                }
            }
        }
    }
}
