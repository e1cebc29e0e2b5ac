/*
 * List of attachments that EmbeddedFiles registers and writes as one Names array.
 */
using System.Collections.Generic;

namespace Obmevel.PDF
{
	internal class AttachmentCollection : List<Attachment>
	{
	}
}
