/*
 * Base class for pattern resources. The index sets the resource name, so index 3 gives "P3", and
 * subclasses write the transform matrix that callers can replace.
 */
using System;
using Obmevel.Graphics;
using Obmevel.PDF.Atoms;

namespace Obmevel.PDF
{
    internal class Pattern : Object
    {
        protected int _index;
        protected Matrix _matrix;

        public Pattern(int index)
        {
            _index = index;
            _matrix = new Matrix();
        }

        public Matrix Matrix
        {
            set { _matrix = value; }
        }
        
        public string ResourceName()
        {
            return "P" + _index;
        }
    }
}
