namespace Obmevel.Utils.Unicode
{
    /// <summary>
    /// Numeric values are the Unicode canonical combining class numbers, so they must not be
    /// renumbered.
    /// </summary>
    internal enum CanonicalClass : byte
    {
        /// <summary>
        /// Zero marks characters that are never reordered during canonical ordering.
        /// </summary>
        Z   = 0,    // Not_Reordered
        Ov  = 1,    // Overlay
        Nuk = 7,    // Nukta
        HKVm = 8,   // Horizontal_Anjusha, HKV_Matra
        Vir = 9,    // Virama

        /// <summary>
        /// Only the values listed are recognized; any other class number read from data has no
        /// named member.
        /// </summary>
        AtBL = 200, // Attached_Below_Left
        AtB = 202,  // Attached_Below
        AtBR = 204, // Attached_Below_Right
        AtL = 208,  // Attached_Left
        AtR = 210,  // Attached_Right
        AtAL = 212, // Attached_Above_Left
        AtA = 214,  // Attached_Above
        AtAR = 216, // Attached_Above_Right

        BL = 218,   // Below_Left
        B = 220,    // Below
        BR = 222,   // Below_Right
        L = 224,    // Left
        R = 226,    // Right
        AL = 228,   // Above_Left
        A = 230,    // Above
        AR = 232,   // Above_Right
        DB = 233,   // Double_Below
        DA = 234,   // Double_Above
        BIS = 240,  // Iota_Subscript
    }
}
