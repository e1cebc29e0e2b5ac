/*
 * Abstract base class for shading objects, carrying an anti-alias flag that subclasses use.
 */
using Obmevel.PDF.Atoms;

namespace Obmevel.PDF
{
    internal abstract class Shading : Object
    {
        protected bool _antiAlias;

        public bool AntiAlias
        {
            get { return _antiAlias; }
            set { _antiAlias = value; }
        }
    }
}
