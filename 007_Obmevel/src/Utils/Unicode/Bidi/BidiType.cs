namespace Obmevel.Utils.Unicode.Bidi
{
    /// <summary>
    /// Bidirectional character types; stored as a byte, and the table data depends on this order.
    /// </summary>
    internal enum BidiType : byte
    {
        /// <summary>
        /// Strong and explicit types come first, then weak and neutral ones.
        /// </summary>
        L,      // Left-to-Right
        LRE,    // Left-to-Right Explicit
        LRO,    // Left-to-Right Override
        R,      // Right-to-Left
        AL,     // Right-to-Left Arabic
        RLE,    // Right-to-Left Explicit
        RLO,    // Right-to-Left Override
        PDF,    // Pop Directional Format

        EN,     // European Number
        ES,     // European Number Separator
        ET,     // European Number Terminator

        AN,     // Arabic Number


        CS,     // Common Number Separator
        NSM,    // Non-Spacing Mark
        BN,     // Boundary Neutral
        B,      // Paragraph Separator
        S,      // Segment Separator
        WS,     // White Space
        ON,     // Other Neutrals

        // Explicit Unicode Line Breaking Class
        J,      // Justification    

        // Explicit Unicode Bidi Format Characters
        LRM,    // Left-to-Right Mark
        /// <summary>
        /// The marks are separate members so explicit format characters can be told apart from the
        /// other types.
        /// </summary>
        RLM,    // Right-to-Left Mark
    }
}
