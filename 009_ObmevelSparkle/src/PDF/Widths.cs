/*
 * Collects character widths in order and writes them as a PDF array object. Callers add one value
 * per code with Add, and Write emits them either as given or with a fixed run of filler widths
 * inserted, depending on the flag chosen at construction.
 */
using System;
using System.Collections.Generic;

using Obmevel.Sparkle.PDF.Atoms;

namespace Obmevel.Sparkle.PDF
{
    internal class Widths : Object
    {
        private List<int> _content;
        private bool _solid;

        /// <summary>
        /// solid=true writes the widths exactly as added. solid=false inserts filler entries during
        /// Write.
        /// </summary>
        public Widths(bool solid)
        {
            _content = new List<int>(256);
            _solid = solid;
        }

        public void Add(int value)
        {
            _content.Add(value);
        }

        override public void Write(Writer writer)
        {
            writer.Write(_id);
            writer.Write(" 0 obj");
            writer.Write((byte)0x0A);
            {
                Obmevel.Sparkle.PDF.Atoms.Array array = new Obmevel.Sparkle.PDF.Atoms.Array();
                array.WrapBound = 16;
                int c = _content.Count;
                if (_solid)
                {
                    for (int i = 0; i < c; i++)
                    {
                        array.Add(new Obmevel.Sparkle.PDF.Atoms.Integer(_content[i]));
                    }
                }
                else
                {
                    // Six widths of 500 are inserted just before entry 26, and only if more than
                    // 26 entries exist. With 30 entries, 36 are written: entries 0–25, six 500s,
                    // then entries 26–29 at positions 32–35.
                    for (int i = 0; i < c; i++)
                    {
                        if (i == 26)
                        {
                            for (int j = 0; j < 6; j++)
                            {
                                array.Add(new Obmevel.Sparkle.PDF.Atoms.Integer(500));
                            }
                        }
                        array.Add(new Obmevel.Sparkle.PDF.Atoms.Integer(_content[i]));
                    }
                }

                array.Write(writer);
            }
            writer.Write((byte)0x0A);
            writer.Write("endobj");
            writer.Write((byte)0x0A);
        }
    }
}
