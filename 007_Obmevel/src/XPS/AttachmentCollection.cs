/*
 * A plain List of Attachment objects with no members of its own.
 */
using System.Collections.Generic;

namespace Obmevel.XPS
{
    internal class AttachmentCollection : List<Attachment>
    {
        public AttachmentCollection()
            : base()
        {
        }
    }
}
