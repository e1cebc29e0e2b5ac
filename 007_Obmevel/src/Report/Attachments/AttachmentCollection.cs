/*
 * A plain list of Attachment objects with no members of its own.
 */
using System.Collections.Generic;
using Obmevel.Report.Text;

namespace Obmevel.Report.Attachments
{
  internal class AttachmentCollection : List<Attachment>
  {
  }
}
