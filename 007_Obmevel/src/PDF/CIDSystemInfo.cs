/*
 * Holds the Registry, Ordering and Supplement of a CID font's character collection. It writes them
 * as a standalone dictionary object, which CIDFont refers to by reference. Set the properties
 * before Write runs.
 */
using Obmevel.PDF.Atoms;

namespace Obmevel.PDF
{
    internal class CIDSystemInfo : Object
    {
        private string _registry;
        private string _ordering;
        private int _supplement;

        public string Registry
        {
            get { return _registry; }
            set { _registry = value; }
        }

        public string Ordering
        {
            get { return _ordering; }
            set { _ordering = value; }
        }

        public int Supplement
        {
            get { return _supplement; }
            set { _supplement = value; }
        }

        public override void Write(Writer writer)
        {
            writer.Write(_id);
            writer.Write(" 0 obj");
            writer.Write((byte)Chars.LF);

            Dictionary dictionary = new Dictionary();
            dictionary.WrapBound = 1;

            // Registry and Ordering are left out when they are null or empty. Supplement is always
            // written, as 0 if it was never set.
            if ( !string.IsNullOrEmpty(_registry) )
                dictionary.Add(new Name("Registry"), new Atoms.String(_registry));
            if (!string.IsNullOrEmpty(_ordering))
                dictionary.Add(new Name("Ordering"), new Atoms.String(_ordering));
            
            dictionary.Add(new Name("Supplement"), new Integer(_supplement));

            dictionary.Write(writer);

            writer.Write((byte)Chars.LF);

            writer.Write("endobj");
            writer.Write((byte)Chars.LF);
        }
    }
}
