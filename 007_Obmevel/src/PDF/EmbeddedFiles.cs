/*
 * Writes the embedded-files Names array, pairing each attachment's resource name string with a
 * reference to its FileSpecification, in collection order. AddNotify passes every attachment to
 * _document.Add.
 */
using System;
using System.Collections.Generic;

using Obmevel.PDF.Atoms;

namespace Obmevel.PDF
{
	internal class EmbeddedFiles : Object
	{
		/// <summary>
		/// Kept by reference, not copied, so changes made to the collection later show up in
		/// AddNotify and Write.
		/// </summary>
		private AttachmentCollection _attachments;

		/*
		 * construction
		 */
		public EmbeddedFiles(AttachmentCollection attachments)
		{
			if (attachments == null) throw new ArgumentNullException("attachments");
			_attachments = attachments;
		}

		public override void AddNotify()
		{
			foreach (Attachment attachment in _attachments)
			{
				_document.Add(attachment);
			}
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
			Atoms.Array array = new Atoms.Array();
			array.WrapBound = 16;
			foreach (Attachment attachment in _attachments)
			{
				array.Add(new Atoms.String(attachment.ResourceName()));
				array.Add(new Reference(attachment.FileSpecification));
			}
			dictionary.Add(new Name("Names"), array);
			dictionary.Write(writer);
			writer.Write((byte)10);
			writer.Write("endobj");
			writer.Write((byte)10);
		}
	}
}
