/*
 * Marks a line break among text units, keeping the style and hyperlink in effect there.
 */
using System;

namespace Obmevel.Report.Text
{
    class EOL : Unit
    {
        public EOL(Style style, Hyperlink hyperlink)
            : base(style, hyperlink)
        {
        }

        public override UnitType Type
        {
            get { return UnitType.EOL; }
        }
    }
}
