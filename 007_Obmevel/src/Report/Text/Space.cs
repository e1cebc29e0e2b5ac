/*
 * Represents blank space between words as a text unit. Extra starts at zero and changes only
 * through its property.
 */
using System;

namespace Obmevel.Report.Text
{
    class Space : Unit
    {
        private float _extra; //每个文档坐标的额外空间；用于调整行的后空白

        public Space(Style style, Hyperlink hyperlink)
            : base(style, hyperlink)
        {
        }

        public override UnitType Type
        {
            get { return UnitType.Space; }
        }

        public float Extra
        {
            get { return _extra; }
            set { _extra = value; }
        }
    }
}
