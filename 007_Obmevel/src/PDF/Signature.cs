/*
 * Produces a PDF digital signature in two passes. Write emits the signature dictionary with blank
 * padding where Contents and ByteRange go, sized from a trial signature. After the whole document
 * has been written, Apply fills ByteRange with the offsets around the Contents gap. It then signs
 * every byte outside that gap as a detached CMS signature made with the certificate, and writes
 * that signature over the Contents padding. Apply uses the markers created in Write, so Write must
 * run first.
 */
using System;

using System.Security.Cryptography;
using System.Security.Cryptography.X509Certificates;
using System.Security.Cryptography.Pkcs;

using Obmevel.PDF.Atoms;

namespace Obmevel.PDF
{
    internal class Signature : Object
    {
        private X509Certificate2 _certificate;
        private string _reason;
        private string _location;
        private string _contactInfo;

        private Marker _contents;
        private Marker _byteRange;

        public Signature(X509Certificate2 certificate, string reason, string location, string contactInfo)
        {
            _certificate = certificate;
            _location = location;
            _contactInfo = contactInfo;
            _reason = reason;
        }

        public override void Write(Writer writer)
        {
            writer.Write(_id);
            writer.Write(" 0 obj");
            writer.Write((byte)Chars.LF);

            Dictionary dictionary = new Dictionary();
            dictionary.WrapBound = 1;

            // A throwaway signature over one zero byte is computed only to learn how large the
            // encoded signature is.
            SignedCms signedCms = new SignedCms(new ContentInfo(new byte[1]), true);
            CmsSigner cmsSigner = new CmsSigner(_certificate);
            signedCms.ComputeSignature(cmsSigner);

            // Reserves two characters per signature byte plus two more. A 3000-byte trial
            // signature gives a placeholder of 6002 spaces.
            _contents = new Marker(new Padding(' ', signedCms.Encode().Length * 2 + 2));
            // 50 characters leave room for the four-integer array that Apply writes later.
            _byteRange = new Marker(new Padding(' ', 50));

            dictionary.Add(new Name("Type"), new Name("Sig"));
            dictionary.Add(new Name("Filter"), new Name("Adobe.PPKLite", false));
            dictionary.Add(new Name("SubFilter"), new Name("adbe.pkcs7.detached", false));
            dictionary.Add(new Name("Contents"), _contents);
            dictionary.Add(new Name("ByteRange"), _byteRange);
            dictionary.Add(new Name("M"), new Date(DateTime.Now));

            if (!string.IsNullOrEmpty(_reason))
                dictionary.Add(new Name("Reason"), new Atoms.String(_reason));

            if (!string.IsNullOrEmpty(_location))
                dictionary.Add(new Name("Location"), new Atoms.String(_location));

            if (!string.IsNullOrEmpty(_contactInfo))
                dictionary.Add(new Name("ContactInfo"), new Atoms.String(_contactInfo));

            dictionary.Write(writer);

            writer.Write((byte)Chars.LF);

            writer.Write("endobj");
            writer.Write((byte)Chars.LF);
        }

        public void Apply(Writer writer)
        {
            Obmevel.PDF.Atoms.Array array = new Obmevel.PDF.Atoms.Array();

            // ByteRange covers every byte except the Contents placeholder. With a 10000-byte file
            // and Contents at 800..4000 it becomes [0 800 4000 6000].
            array.Add(new Integer(0));
            array.Add(new Integer(_contents.Start));
            array.Add(new Integer(_contents.End));
            array.Add(new Integer((int)writer.Stream.Length - _contents.End));

            // The array is written over the start of the padding in place, so the file length and
            // all offsets stay the same.
            writer.Stream.Position = _byteRange.Start;
            array.Write(writer);

            // The buffer joins the bytes before and after the placeholder, 800 + 6000 = 6800 in
            // the example. It is read after the ByteRange array is written, so the signed bytes
            // include that array.
            byte[] buffer = new byte[(int)writer.Stream.Length - _contents.End + _contents.Start];

            writer.Stream.Position = 0;
            writer.Stream.Read(buffer, 0, _contents.Start);

            writer.Stream.Position = _contents.End;
            writer.Stream.Read(buffer, _contents.Start, (int)writer.Stream.Length - _contents.End);

            // The second argument true makes the signature detached, so only the signature is
            // embedded and not the signed bytes.
            SignedCms signedCms = new SignedCms(new ContentInfo(buffer), true);
            CmsSigner cmsSigner = new CmsSigner(_certificate);
            signedCms.ComputeSignature(cmsSigner);

            Literal literal = new Literal(signedCms.Encode());

            writer.Stream.Position = _contents.Start;
            literal.Write(writer);
        }
    }
}
