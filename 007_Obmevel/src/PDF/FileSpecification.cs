/*
 * Writes one attachment's Filespec dictionary. It holds the attachment's Name under F, its
 * Description under Desc only when that is not null or empty, and an EF dictionary.
 */
using System;
using System.Collections.Generic;

using Obmevel.PDF;
using Obmevel.PDF.Atoms;

namespace Obmevel.PDF
{
	internal class FileSpecification : Object
	{
		private Attachment _attachment;

		/*
		 * construction
		 */
		public FileSpecification(Attachment attachment)
		{
			if (attachment == null) throw new ArgumentNullException("attachment");
			_attachment = attachment;
		}

		/*
		 * write to output
		 */
		public override void Write(Writer writer)
		{
			writer.Write(_id);
			writer.Write(" 0 obj");
			writer.Write((byte)10);
			Dictionary dictionary = new Dictionary();
			dictionary.WrapBound = 1;
			dictionary.Add(new Name("Type"), new Name("Filespec"));
			dictionary.Add(new Name("F"), new Atoms.String(_attachment.Name));
			if(!string.IsNullOrEmpty(_attachment.Description)) dictionary.Add(new Name("Desc"), new Atoms.String(_attachment.Description));
			Dictionary dictionary2 = new Dictionary();
			// EF's F entry is a reference to the attachment object itself, not an inline copy.
			dictionary2.Add(new Name("F"), new Reference(_attachment));
			dictionary.Add(new Name("EF"), dictionary2);
			dictionary.Write(writer);
			writer.Write((byte)10);
			writer.Write("endobj");
			writer.Write((byte)10);
		}
	}
}
