using System;

namespace Obmevel.ReportWriter
{
    /// <summary>
    /// Product identity strings kept as constants so they are compiled into callers.
    /// </summary>
    internal static class Info
    {
        public const string Company = "Obmevel Technologies";
        public const string Product = "Obmevel Report Writer";
        /// <summary>
        /// As a const, this value is copied into any referencing assembly at build time, so those
        /// assemblies must be rebuilt when it changes.
        /// </summary>
        public const string Version = "10.1.157";
        public const string Copyright = "\u00A9 2003-2012 Obmevel Technologies, Canada.";
    }
}
