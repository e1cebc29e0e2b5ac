namespace Obmevel.Utils.Unicode
{
    /// <summary>
    /// Canonical combining classes of the combining diacritical marks (U+0300 to U+036F) and the
    /// placement group of each class.
    /// </summary>
    internal static class Defs
    {
        private static readonly byte[] CombiningDiacriticalMarks = new byte[] {
            230, 230, 230, 230, 230, 230, 230, 230, 230, 230, 230, 230, 230, 230, 230, 230,
            230, 230, 230, 230, 230, 232, 220, 220, 220, 220, 232, 216, 220, 220, 220, 220,
            220, 202, 202, 220, 220, 220, 220, 202, 202, 220, 220, 220, 220, 220, 220, 220,
            220, 220, 220, 220, 1, 1, 1, 1, 1, 220, 220, 220, 220, 230, 230, 230,
            230, 230, 230, 230, 230, 240, 230, 220, 220, 220, 230, 230, 230, 220, 220, 0,
            230, 230, 230, 220, 220, 220, 220, 230, 232, 220, 220, 230, 233, 234, 234, 233,
            234, 234, 233, 230, 230, 230, 230, 230, 230, 230, 230, 230, 230, 230, 230, 230 };

        /// <summary>
        /// Indexed by canonical class: above, below or script (virama) placement.
        /// </summary>
        public static readonly byte[] CanonicalGroupMap = new byte[256];

        static Defs()
        {
            foreach (CanonicalClass c in new[] { CanonicalClass.AtAL, CanonicalClass.AtA, CanonicalClass.AtAR, CanonicalClass.AL, CanonicalClass.A, CanonicalClass.AR, CanonicalClass.DA })
                CanonicalGroupMap[(byte)c] = (byte)CanonicalGroup.Above;
            foreach (CanonicalClass c in new[] { CanonicalClass.AtBL, CanonicalClass.AtB, CanonicalClass.AtBR, CanonicalClass.BL, CanonicalClass.B, CanonicalClass.BR, CanonicalClass.DB, CanonicalClass.BIS })
                CanonicalGroupMap[(byte)c] = (byte)CanonicalGroup.Below;
            CanonicalGroupMap[(byte)CanonicalClass.Vir] = (byte)CanonicalGroup.Script;
        }

        /// <summary>
        /// Not_Reordered (0) for characters outside the combining diacritical marks.
        /// </summary>
        public static CanonicalClass GetCanonicalClass(char ch)
        {
            if (ch >= '\u0300' && ch <= '\u036F')
                return (CanonicalClass)CombiningDiacriticalMarks[ch - '\u0300'];
            return CanonicalClass.Z;
        }
    }
}
