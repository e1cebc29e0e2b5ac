/*
 * Converts a string into the glyph indices a given GDI font would draw for it, using Uniscribe
 * through P/Invoke, and tests whether text needs complex script handling. The text is split into
 * script items, the items are put into visual order by their bidi levels, and each item is shaped
 * with the font selected into the device context. Shaping gives up and yields null when the font
 * can't show a character or produces a glyph missing from the caller's glyph-to-char map. Small
 * structs mirror the packed Uniscribe bit fields, and the Uniscribe and Win32 classes hold the
 * imports and result codes.
 */
using System;
using System.Collections.Generic;
using System.Runtime.InteropServices;
using System.Security;
using System.Text;

namespace Biz.Cylador.Tools.Ui.Rpt
{

    [SecurityCritical]
    internal class UniscribeProcessor
    {

        /// <summary>
        /// Returns true only when ScriptIsComplex, called with the complex flag, returns zero;
        /// Uniscribe returns S_OK (zero) when the string needs complex script processing and
        /// S_FALSE otherwise.
        /// </summary>
        [SecurityCritical]
        public static bool IsComplex(string vivstr)
        {
            return (Uniscribe.ScriptIsComplex(vivstr, vivstr.Length, Uniscribe.SIC_COMPLEX) == Uniscribe.SCRIPT_UNDEFINED);
        }


        /// <summary>
        /// Returns the glyphs of the whole text in visual item order, or null when an item can't be
        /// shaped with this font or yields a glyph that is not a key of lcvnroGlyphAChar. The font
        /// is selected into vivhdc only for the shaping loop.
        /// </summary>
        [SecurityCritical]
        public static ushort[] avnumGlyphsDeTexto(IntPtr vivhdc, IntPtr vivhfont, string text, bool vivblnRTLParagraph, Dictionary<ushort, char> lcvnroGlyphAChar)
        {

            SCRIPT_ITEM[] itemsDesc;
            int cItems = 0;
            // One slot more than the text length, because ScriptItemize also writes a closing item
            // whose iCharPos marks the end of the text; the length loop reads item index+1 even
            // for the last real item. For a 3-char text the tries allocate 4, 8, 16 items and so
            // on.
            int vlionroItemsDesc = text.Length + 1;

            SCRIPT_CONTROL sc = new SCRIPT_CONTROL();
            SCRIPT_STATE ss = new SCRIPT_STATE();
            // Level 1 makes the paragraph base direction right-to-left; zero leaves it
            // left-to-right.
            if (vivblnRTLParagraph) ss.uBidiLevel = 1;

            int result;


            do
            {
                itemsDesc = new SCRIPT_ITEM[vlionroItemsDesc];
                result = Uniscribe.ScriptItemize(text, text.Length, itemsDesc.Length, ref sc, ref ss, itemsDesc, ref cItems);
                if (result != Win32.S_OK && result != Win32.E_OUTOFMEMORY)
                    throw new Exception("ScriptItemize returned 0x" + result.ToString("X"));

                // The doubled size is used only when the call reported E_OUTOFMEMORY, meaning the
                // array was too small; any other failure has already thrown.
                vlionroItemsDesc *= 2;
            }
            while (result == Win32.E_OUTOFMEMORY);

            byte[] vlavnLevels = new byte[cItems];
            int[] vlavnVisualToLogical = new int[cItems];
            int[] vlavnLogicalToVisual = new int[cItems];
            int[] charsInItems = new int[cItems];

            for (int itemIndex = 0; itemIndex < cItems; itemIndex++)
            {
                vlavnLevels[itemIndex] = itemsDesc[itemIndex].analysis.state.uBidiLevel;
                charsInItems[itemIndex] = itemsDesc[itemIndex + 1].iCharPos - itemsDesc[itemIndex].iCharPos;
            }

            // Turns the per-item bidi levels into a visual-to-logical map, so the shaping loop
            // walks items in display order.
            Uniscribe.ScriptLayout(cItems, vlavnLevels, vlavnVisualToLogical, vlavnLogicalToVisual);

            // Script cache shared by every ScriptShape call in this method and freed once in the
            // finally block.
            IntPtr psc = IntPtr.Zero;

            List<ushort> vlavnGlyphs = new List<ushort>(text.Length);

            IntPtr prevFont = Win32.SelectObject(vivhdc, vivhfont);

            try
            {
                for (int itemIndex = 0; itemIndex < cItems; itemIndex++)
                {
                    // itemIndex is a visual position; the map gives back the logical item, whose
                    // char position and length index the original text.
                    SCRIPT_ITEM item = itemsDesc[vlavnVisualToLogical[itemIndex]];
                    SCRIPT_ANALYSIS sa = item.analysis;

                    int vlionroGlyphsGenerados = 0;
                    int vlionroCaracteresDesc = charsInItems[vlavnVisualToLogical[itemIndex]];

                    // Starts with two more glyph slots than chars: 5 for a 3-char item, then 10
                    // after an out-of-memory result.
                    int capacidadVectorGlyphs = vlionroCaracteresDesc + 2;

                    ushort[] glyphs;

                    do
                    {
                        glyphs = new ushort[capacidadVectorGlyphs];
                        short[] clusters = new short[glyphs.Length];
                        SCRIPT_VISATTR[] attributes = new SCRIPT_VISATTR[glyphs.Length];

                        result = Uniscribe.ScriptShape(vivhdc, ref psc, text.Substring(item.iCharPos, vlionroCaracteresDesc), vlionroCaracteresDesc, glyphs.Length, ref sa, glyphs, clusters, attributes, ref vlionroGlyphsGenerados);

                        // Hay ciertos caracteres que no están definidos en esta tipografía. En estos casos el resultado
                        // no se transforma en ninguno de los glifos que la tipografía podría emplear para visualizarlos,
                        // sino que directamente se retorna error. Simplemente comunicamos este hecho al invocador para
                        // no prolongar el análisis
                        if (result == unchecked((int)0x80040200)) {
                            return null;
                        }


                        if (result != Win32.S_OK && result != Win32.E_OUTOFMEMORY)
                            throw new Exception("ScriptShape returned 0x" + result.ToString("X"));

                        capacidadVectorGlyphs *= 2;
                    }
                    while (result == Win32.E_OUTOFMEMORY);

                    // Only the first vlionroGlyphsGenerados entries are filled; the rest of the
                    // array is spare capacity.
                    for (int i = 0; i < vlionroGlyphsGenerados; i++) {
                        // El carácter no está soportado por la tipografía
                        if (!lcvnroGlyphAChar.ContainsKey(glyphs[i]))
                        {
                            return null;
                        }
                        vlavnGlyphs.Add(glyphs[i]);
                    }
                }
            }
            finally
            {
                // Runs on every exit path, including both null returns and thrown exceptions, so
                // the DC gets its previous font back and the cache is released.
                Win32.SelectObject(vivhdc, prevFont);
                Uniscribe.ScriptFreeCache(ref psc);
            }
            return vlavnGlyphs.ToArray();
        }

    }

    [StructLayout(LayoutKind.Sequential, CharSet = CharSet.Ansi)]
    internal struct SCRIPT_ANALYSIS
    {
        internal ushort word1;
        internal SCRIPT_STATE state;
        /// <summary>
        /// eScript is the low ten bits of word1 (mask 1023); the setter keeps the upper six bits
        /// (mask 64512) and ORs the new value in, and Convert.ToUInt16 throws for values outside 0
        /// to 65535.
        /// </summary>
        internal int eScript { get { return (word1 & 1023); } set { word1 &= unchecked((ushort)64512); word1 |= Convert.ToUInt16(value); } }
    }

    [StructLayout(LayoutKind.Sequential, CharSet = CharSet.Ansi)]
    internal struct SCRIPT_STATE
    {
        internal ushort word1;
        /// <summary>
        /// The getter masks the low four bits and takes byte 0 of BitConverter's output, the low
        /// byte on little-endian machines; the setter clears the low five bits (mask 65504) before
        /// ORing the new level in.
        /// </summary>
        internal byte uBidiLevel { get { byte[] b = BitConverter.GetBytes(word1 & 15); return b[0]; } set { word1 &= unchecked((ushort)65504); word1 |= Convert.ToUInt16(value); } }
    }

    [SecuritySafeCritical]
    sealed class Uniscribe
    {

        internal const int USP_E_SCRIPT_NOT_IN_FONT = 512;

        internal const int SCRIPT_UNDEFINED = 0;

        internal const int SIC_COMPLEX = 1;

        [DllImport("usp10.dll")]
        [SecuritySafeCritical]
        internal static extern int ScriptItemize(
            [MarshalAs(UnmanagedType.LPWStr)] string pwcInChars,
            int cInChars,
            int cMaxItems,
            ref SCRIPT_CONTROL psControl,
            ref SCRIPT_STATE psState,
            [Out] [In] SCRIPT_ITEM[] pItems,
            ref int pcItems
        );

        [DllImport("usp10.dll")]
        [SecuritySafeCritical]
        internal static extern int ScriptIsComplex(
            [MarshalAs(UnmanagedType.LPWStr)] string pwcInChars,
            int cInChars,
            int dwFlags
        );

        [DllImport("usp10.dll")]
        [SecuritySafeCritical]
        internal static extern int ScriptLayout(
            int cRuns,
            [MarshalAs(UnmanagedType.LPArray)] byte[] pbLevel,
            [Out] [MarshalAs(UnmanagedType.LPArray)] int[] piVisualToLogical,
            [Out] [MarshalAs(UnmanagedType.LPArray)] int[] piLogicalToVisual
        );

        [DllImport("usp10.dll")]
        [SecuritySafeCritical]
        internal static extern int ScriptShape(
            IntPtr hdc,
            ref IntPtr psc,
            [MarshalAs(UnmanagedType.LPWStr)] string pwcChars,
            int cChars,
            int cMaxGlyphs,
            ref SCRIPT_ANALYSIS psa,
            [Out] [MarshalAs(UnmanagedType.LPArray)] ushort[] pwOutGlyphs,
            [Out] [MarshalAs(UnmanagedType.LPArray)] short[] pwLogClust,
            [Out] [MarshalAs(UnmanagedType.LPArray)] SCRIPT_VISATTR[] psva,
            ref int pcGlyphs
        );

        [DllImport("usp10.dll")]
        [SecuritySafeCritical]
        internal static extern int ScriptGetProperties(
            out IntPtr ppScriptProperties,
            out int pNumScripts
        );

        [DllImport("usp10.dll")]
        [SecuritySafeCritical]
        internal static extern int ScriptFreeCache(
            ref IntPtr psc
        );

    }

    /// <summary>
    /// SelectObject returns the object previously selected into the DC, which the shaping code
    /// keeps so it can put it back.
    /// </summary>
    sealed class Win32
    {

        internal const int S_OK = 0;

        internal const int DEFAULT_CHARSET = 1;
        internal const int OUT_TT_ONLY_PRECIS = 7;
        internal const int E_OUTOFMEMORY = unchecked((int)0x8007000EL);

        [DllImport("gdi32.dll")]
        internal static extern IntPtr SelectObject(IntPtr hDC, IntPtr gdiobj);
        [DllImport("gdi32.dll")]
        internal static extern int DeleteObject(IntPtr hObject);

        [DllImport("gdi32.dll", CharSet = CharSet.Unicode)]
        internal static extern IntPtr CreateFont(
                    int nHeight,
                    int nWidth,
                    int nEscapement,
                    int nOrientation,
                    int fnWeight,
                    uint fdwItalic,
                    uint fdwUnderline,
                    uint fdwStrikeOut,
                    uint fdwCharSet,
                    uint fdwOutputPrecision,
                    uint fdwClipPrecision,
                    uint fdwQuality,
                    uint fdwPitchAndFamily,
                    string lpszFace
                );

    }

}
