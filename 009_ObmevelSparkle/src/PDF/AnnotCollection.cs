/*
 * Plain list of link annotations with no added behaviour.
 */
using System.Collections.Generic;

namespace Obmevel.Sparkle.PDF
{
    internal class AnnotCollection : List<Annot>
    {
        public AnnotCollection()
        {

        }
    }
}
