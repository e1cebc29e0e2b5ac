/*
 * Writes a link action as its own PDF indirect object whose dictionary has Type Action, subtype S
 * set to URI, and the stored URI as its target.
 */
using System;
using Obmevel.Sparkle.PDF.Atoms;

namespace Obmevel.Sparkle.PDF
{
    internal class URIAction : Action
    {
        private string _uri;

        public URIAction(string uri)
        {
            _uri = uri;
        }

        /// <summary>
        /// The constructor stores the URI unchanged; it becomes a string atom only here, when
        /// written.
        /// </summary>
        public override void Write(Writer writer)
        {
            writer.Write(_id);
            writer.Write(" 0 obj");
            writer.Write((byte)0x0A);
            {
                Dictionary action = new Dictionary();
                action.WrapBound = 0x01;
                action.Add(new Atoms.Name("Type"), new Atoms.Name("Action"));
                action.Add(new Atoms.Name("S"), new Atoms.Name("URI"));
                action.Add(new Atoms.Name("URI"), new Atoms.String(_uri));
                action.Write(writer);
                writer.Write((byte)0x0A);
            }
            writer.Write("endobj");
            writer.Write((byte)0x0A);
        }
    }
}
