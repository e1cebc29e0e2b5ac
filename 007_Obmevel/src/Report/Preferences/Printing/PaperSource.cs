namespace Obmevel.Report.Preferences.Printing
{
    /// <summary>
    /// Each value names a paper feed source a printer can draw sheets from. The numbers are written
    /// out explicitly, so a reordering of the members keeps every stored or exchanged value the
    /// same.
    /// </summary>
    public enum PaperSource
    {
        /// <summary>
        /// Zero is the default for an unset field of this type, so an unset paper source reads as
        /// Default.
        /// </summary>
        Default = 0,

        /// <summary>Auto or Sheet feeder</summary>
        AutomaticFeed = 1,

        /// <summary>Cassette Paper Feed</summary>
        Cassette = 2,

        /// <summary>Custom Paper Feed</summary>
        Custom = 3,

        /// <summary>Envelope Paper Feed</summary>
        Envelope = 4,

        /// <summary>
        ///  Take data from a predefined source known to the printer (such as tray 1,
        ///  tray 2, or bin 3). Use when the application specifies that
        ///  the printer should use a predefined source for its data.
        /// </summary>
        FormSource = 5,

        /// <summary>Higher Capacity Paper Feed</summary>
        LargeCapacity = 6,

        /// <summary>Large Paper Feed</summary>
        LargeFormat = 7,

        /// <summary>Lower Paper Feed</summary>
        Lower = 8,

        /// <summary>Use when the printer should require each sheet to be manually fed.</summary>
        Manual = 9,

        /// <summary>Take data from a manual feed. Use when the printer should use a manual feed attachment for its data.</summary>
        ManualFeed = 10,

        /// <summary>Middle Paper Feed</summary>
        Middle = 11,

        /// <summary>Small Paper Feed</summary>
        SmallFormat = 12,

        /// <summary>Tractor Paper Feed</summary>
        TractorFeed = 13,

        /// <summary>Upper Paper Feed</summary>
        Upper = 14,
    }
}
