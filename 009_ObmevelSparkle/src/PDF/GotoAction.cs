/*
 * Writes a GoTo action object that sends the viewer to a destination; annotations reference it
 * through their A entry.
 */
using System;

using Obmevel.Sparkle.PDF.Atoms;

namespace Obmevel.Sparkle.PDF
{
    internal class GotoAction : Action
    {
        private Obmevel.Sparkle.PDF.Atoms.Destination _destination;

        public GotoAction(Obmevel.Sparkle.PDF.Atoms.Destination destination)
        {
            _destination = destination;
        }

        override public void Write(Writer writer)
        {
            writer.Write(_id);
            writer.Write(" 0 obj");
            writer.Write((byte)0x0A);
            Obmevel.Sparkle.PDF.Atoms.Dictionary dictionary = new Obmevel.Sparkle.PDF.Atoms.Dictionary();
            dictionary.WrapBound = 1;
            dictionary.Add(new Obmevel.Sparkle.PDF.Atoms.Name("Type"), new Obmevel.Sparkle.PDF.Atoms.Name("Action"));
            dictionary.Add(new Obmevel.Sparkle.PDF.Atoms.Name("S"), new Obmevel.Sparkle.PDF.Atoms.Name("GoTo"));
            // The destination atom is written inline inside the dictionary rather than as a
            // separate object, so it needs no id of its own.
            dictionary.Add(new Obmevel.Sparkle.PDF.Atoms.Name("D"), _destination);
            dictionary.Write(writer);
            writer.Write((byte)0x0A);
            writer.Write("endobj");
            writer.Write((byte)0x0A);
        }
    }
}
