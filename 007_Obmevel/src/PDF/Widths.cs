/*
 * Collects glyph widths in Add order and writes them as an array object. In solid mode the values
 * appear exactly as given. Otherwise six extra entries of 500 are inserted just before the value
 * at index 26.
 */
using System;
using System.Collections.Generic;

namespace Obmevel.PDF
{
    internal class Widths : Object
    {
        private List<int> _content;
        private bool _solid;

        public Widths(bool solid)
        {
            _content = new List<int>(256);
            _solid = solid;
        }

        public void Add(int value)
        {
            _content.Add(value);
        }

        public override void Write(Writer writer)
        {
            writer.Write(_id);
            writer.Write(" 0 obj");
            writer.Write((byte)0x0A);

            var array = new Obmevel.PDF.Atoms.Array { WrapBound = 16};
            int count = _content.Count;
            // In solid mode the array has exactly as many entries as Add was called.
            if (_solid)
            {
                for (int i = 0; i < count; i++)
                {
                    array.Add(new Obmevel.PDF.Atoms.Integer(_content[i]));
                }
            }
            else
            {
                for (int i = 0; i < count; i++)
                {
                    // Before the value at index 26, six entries of 500 are added, which shifts it
                    // and every later value along by six. For example, 30 widths give 36 entries,
                    // with 500 at positions 26 to 31. With 26 or fewer widths nothing is inserted.
                    if (i == 26)
                    {
                        for (int j = 0; j < 6; j++)
                        {
                            array.Add(new Obmevel.PDF.Atoms.Integer(500));
                        }
                    }
                    array.Add(new Obmevel.PDF.Atoms.Integer(_content[i]));    
                }
            }
            
            array.Write(writer);
            writer.Write((byte)0x0A);
            writer.Write("endobj");
            writer.Write((byte)0x0A);
        }
    }
}
