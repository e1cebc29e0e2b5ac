/*
 * Enumerations for the RTF reader: the kind of group being parsed, a font's family, and a
 * paragraph's alignment.
 */
namespace Obmevel.Readers.RTF
{
    internal enum Target { Default, Format, Symbol, Unicode, FontTable, ColorTable,
        InfoGroup, DocumentProperties, SectionProperties, ParagraphProperties,
        TableProperties, CharacterProperties, Field, Image, Skip }
    internal enum FontFamily { Default, Roman, Swiss, Modern, Script, Decor, Tech, Bidi }
    internal enum ParagraphAlignment { LeftAligned, Centered, RightAligned, Justified, Distributed }
}
