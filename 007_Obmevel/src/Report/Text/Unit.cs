/*
 * Defines the base for the three kinds of text unit: words, spaces and line ends. Each unit keeps
 * the style and hyperlink given at construction. Width, height and ascent start at zero and are
 * filled in later by measuring code. Subclasses report their kind through Type, so callers can
 * branch on UnitType.
 */
using System;

namespace Obmevel.Report.Text
{
    enum UnitType
    {
        Word,
        Space,
        EOL
    }

    abstract class Unit
    {
        protected Style _style;
        protected Hyperlink _hyperlink;
        protected float _width;
        protected float _height;
        protected float _ascent;

        /// <summary>
        /// 单元初值化
        /// </summary>
        public Unit(Style style, Hyperlink hyperlink)
        {
            // Neither argument is checked for null, and neither has a setter, so both stay fixed
            // for the unit's life.
            _style = style;
            _hyperlink = hyperlink;
        }

        public Style Style
        {
            get { return _style; }
        }

        public Hyperlink Hyperlink
        {
            get { return _hyperlink; }
        }

        /// <summary>
        /// 单元类型
        /// </summary>
        public abstract UnitType Type { get; }

        /// <summary>
        /// 单元宽度
        /// </summary>
        public float Width
        {
            get { return _width; }
            set { _width = value; }
        }

        /// <summary>
        /// 单元高度
        /// </summary>
        public float Height
        {
            get { return _height; }
            set { _height = value; }
        }

        /// <summary>
        /// 单元基线
        /// </summary>
        public float Ascent
        {
            get { return _ascent; }
            set { _ascent = value; }
        }
    }
}
