/*
 * Describes a PDF graphics state object that carries stroke and fill opacity, and is referenced
 * from content by a name built from its index. Equality and hashing depend only on the two
 * opacities, not on the index, so two instances with the same opacities compare equal.
 */
using System;
using System.Collections.Generic;
using Obmevel.PDF.Atoms;

namespace Obmevel.PDF
{
    internal class ExtGState : Object
    {
        #region Переменные класса
        private int _index;
        private float _strokeOpacity;
        private float _fillOpacity;
        #endregion

        #region Конструктор
        /// <summary>
        /// Конструктор с параметрами
        /// </summary>
        /// <param name="index">Индекс внутренней нумерации</param>
        /// <param name="strokeOpacity">Непрозрачность обводки при операциях рисования</param>
        /// <param name="fillOpacity">Непрозрачность заливки при операциях рисования</param>
        public ExtGState(int index, float strokeOpacity, float fillOpacity)
        {
            _index = index;
            _strokeOpacity = strokeOpacity;
            _fillOpacity = fillOpacity;
        }
        #endregion

        #region Свойства
        public float StrokeOpacity
        {
            get { return _strokeOpacity; }
        }

        public float FillOpacity
        {
            get { return _fillOpacity; }
        }

        #endregion

        #region Методы класса
        public string ResourceName()
        {
            // Index 2 gives "GS2".
            return "GS" + _index.ToString();
        }
        #endregion

        #region Перегрузка методов класса Object
        public override void Write(Writer writer)
        {
            writer.Write(_id);
            writer.Write(" 0 obj");
            writer.Write((byte)10);

            Dictionary dict = new Dictionary();
            dict.WrapBound = 1;
            dict.Add(new Name("Type"), new Name("ExtGState"));
            // CA sets the stroke opacity and ca sets the fill opacity in the PDF graphics state
            // dictionary.
            dict.Add(new Name("CA"), new Real(_strokeOpacity));
            dict.Add(new Name("ca"), new Real(_fillOpacity));

            dict.Write(writer);

            writer.Write((byte)10);
            writer.Write("endobj");
            writer.Write((byte)10);
        }

        public override int GetHashCode()
        {
            // Combines both opacities, shifting the fill hash right by 3 so that swapped values
            // usually hash differently. It uses the same fields as Equals, so equal instances hash
            // alike.
            return (_strokeOpacity.GetHashCode() ^ (_fillOpacity.GetHashCode() >> 3));
        }

        public override bool Equals(object obj)
        {
            if (obj == null)
            {
                return false;
            }

            if (obj == this)
            {
                return true;
            }

            // Any other type compares unequal, and the index takes no part in the comparison.
            if (obj is ExtGState)
            {
                ExtGState objGS = (ExtGState)obj;
                if ((this._strokeOpacity == objGS.StrokeOpacity)
                    && (this._fillOpacity == objGS.FillOpacity))
                {
                    return true;
                }
            }
            return false;
        }
        #endregion
    }
}
