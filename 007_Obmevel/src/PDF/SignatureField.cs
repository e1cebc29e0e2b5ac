/*
 * Writes the form field that carries the signature: an invisible signature field on the first page
 * whose value is the Signature object. Adding the field to the document also adds its signature
 * through AddNotify.
 */
using Obmevel.PDF.Atoms;
using System;

namespace Obmevel.PDF
{
    internal class SignatureField : Object
    {
        private Signature _signature;

        public SignatureField(Signature signature)
        {
            _signature = signature;
        }

        public override void AddNotify()
        {
            _document.Add(_signature);
        }
        
        public override void Write(Writer writer)
        {
            writer.Write(_id);
            writer.Write(" 0 obj");
            writer.Write((byte)Chars.LF);

            Dictionary dictionary = new Dictionary();
            dictionary.WrapBound = 1;

            dictionary.Add(new Name("FT"), new Name("Sig"));
            dictionary.Add(new Name("T"), new Atoms.String("Signature"));
            // A zero-size rectangle gives the field no visible area on the page.
            dictionary.Add(new Name("Rect"), new Rectangle(0, 0, 0, 0));
            // The document must have at least one page by the time Write runs.
            dictionary.Add(new Name("P"), new Reference(_document.Pages[0]));
            dictionary.Add(new Name("V"), new Reference(_signature));
            // Flag 1 is the PDF ReadOnly field flag.
            dictionary.Add(new Name("Ff"), new Integer(1));

            dictionary.Write(writer);

            writer.Write((byte)Chars.LF);

            writer.Write("endobj");
            writer.Write((byte)Chars.LF);
        }
    }
}
