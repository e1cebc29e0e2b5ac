/*
 * Writes a DateTime as a PDF date string, taking the zone offset from the local time zone at that
 * moment, and writes the text through String so any encryption applies.
 */
using System;

namespace Obmevel.PDF.Atoms
{
    /// <summary>
    /// Date string "D:YYYYMMDDHHmmSS+HH'mm'" in local time.
    /// </summary>
    internal class Date : IAtom
    {
        private DateTime _value;

        public Date(DateTime value)
        {
            _value = value;
        }

        public void Write(Writer writer)
        {
            TimeSpan offset = TimeZoneInfo.Local.GetUtcOffset(_value);
            // The sign is added by hand because hh and mm give unsigned parts, so an offset of
            // -5:30 writes -05'30'.
            string zone = (offset < TimeSpan.Zero ? "-" : "+") + offset.ToString("hh") + "'" + offset.ToString("mm") + "'";
            new String("D:" + _value.ToString("yyyyMMddHHmmss", System.Globalization.CultureInfo.InvariantCulture) + zone).Write(writer);
        }
    }
}
