/*
 * Wraps an unsigned 64-bit value as a Number atom and writes it unchanged through the writer.
 */
using System;

namespace Obmevel.PDF.Atoms
{
    internal class Flags : Number
    {
        private ulong _value;

        public Flags(ulong value)
        {
            _value = value;
        }

        public override void Write(Writer writer)
        {
            writer.Write(_value);
        }
    }
}
