/*
 * Builds the document's form object, which lists one signature field and sets the form-wide
 * signature flags. Adding the form to the document runs AddNotify, which adds the field, and the
 * field then adds its signature, so one Add call registers all three objects.
 */
using Obmevel.PDF.Atoms;

namespace Obmevel.PDF
{
    internal class AcroForm : Object
    {
        private SignatureField _sf;

        public AcroForm(Signature signature)
        {
            _sf = new SignatureField(signature);
        }

        public override void AddNotify()
        {
            _document.Add(_sf);
        }

        public override void Write(Writer writer)
        {
            writer.Write(_id);
            writer.Write(" 0 obj");
            writer.Write((byte)Chars.LF);

            Dictionary dictionary = new Dictionary();
            dictionary.WrapBound = 1;

            Obmevel.PDF.Atoms.Array array = new Obmevel.PDF.Atoms.Array();

            array.Add(new Reference(_sf));

            dictionary.Add(new Name("Fields"), array);
            // Value 3 sets both SigFlags bits defined by PDF: SignaturesExist (1) and AppendOnly
            // (2).
            dictionary.Add(new Name("SigFlags"), new Integer(3));

            dictionary.Write(writer);

            writer.Write((byte)Chars.LF);

            writer.Write("endobj");
            writer.Write((byte)Chars.LF);
        }
    }
}
