/*
 * A list of FontReference items that adds nothing beyond List itself.
 */
using System.Collections.Generic;

namespace Obmevel.Sparkle.PDF
{
    internal class FontReferenceCollection : List<FontReference>
    {
        public FontReferenceCollection()
        {
        }
    }
}
