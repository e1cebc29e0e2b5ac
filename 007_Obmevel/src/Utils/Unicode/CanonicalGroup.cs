namespace Obmevel.Utils.Unicode
{
    /// <summary>
    /// Coarse grouping of combining marks, stored in one byte.
    /// </summary>
    internal enum CanonicalGroup : byte
    {
        Default = 0,    // [NONE]
        Above = 1,      // AC_NSM
        Below = 2,      // OV
        Script = 3,     // VIRAMA
    }
}
