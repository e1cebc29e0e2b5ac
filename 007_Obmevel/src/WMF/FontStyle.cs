/*
 * Font attribute bit flags that combine with OR, e.g. Bold | Underline = 9.
 */
using System;

namespace Obmevel.WMF
{
    [Flags()]
    internal enum FontStyle
    {
        Regular = 0,
        Bold = 1,
        Italic = 2,
        Strikeout = 4,
        Underline = 8,
    }
}
