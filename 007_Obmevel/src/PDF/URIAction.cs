/*
 * Writes an action that opens a URI, holding the given string as the URI entry of an Action
 * dictionary.
 */
using System;
using Obmevel.PDF.Atoms;

namespace Obmevel.PDF
{
    internal class URIAction : Action
    {
        private string _uri;

        public URIAction(string uri)
        {
            _uri = uri;
        }

        public override void Write(Writer writer)
        {
            writer.Write(_id);
            writer.Write(" 0 obj");
            writer.Write((byte)0x0A);

            var dictionary = new PDF.Atoms.Dictionary { WrapBound = 0x01 };
            dictionary.Add(new Name("Type"), new Name("Action"));
            dictionary.Add(new Name("S"), new Name("URI"));
            dictionary.Add(new Name("URI"), new PDF.Atoms.String(_uri));
            dictionary.Write(writer);
            writer.Write((byte)0x0A);
            writer.Write("endobj");
            writer.Write((byte)0x0A);
        }
    }
}
