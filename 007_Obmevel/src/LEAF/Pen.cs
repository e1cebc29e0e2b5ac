/*
 * Wraps a graphics pen with the index the document gave it, and writes its record on the first
 * Write only; later calls write nothing. The record holds the pen tag, index, color, width, style,
 * cap and join (each as a single byte), miter limit and dash pattern.
 */
using System;

namespace Obmevel.LEAF
{
    internal class Pen
    {
        #region Fields

        private int _index;
        private Obmevel.Graphics.Pen _pen;
        private bool _published;

        #endregion

        #region Constructor

        public Pen(int index, Obmevel.Graphics.Pen pen)
        {
            _index = index;
            _pen = pen;
        }

        #endregion

        #region Properties

        public int Index
        {
            get { return _index; }
        }

        #endregion

        #region Methods

        public void Write(Writer writer)
        {
            if (!_published)
            {
                writer.Write(Elements.Pen);
                writer.Write(_index);
                writer.Write(_pen.Color);
                writer.Write(_pen.Width);
                writer.Write((byte)_pen.Style);
                writer.Write((byte)_pen.Cap);
                writer.Write((byte)_pen.Join);
                writer.Write(_pen.MiterLimit);
                writer.Write(_pen.Pattern);

                _published = true;
            }
        }

        #endregion
    }
}
