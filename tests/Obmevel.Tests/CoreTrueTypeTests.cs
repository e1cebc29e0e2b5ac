using System.IO;
using Xunit;

namespace Obmevel.Tests
{
    /// <summary>
    /// Fonts are found through fontconfig and embedded as subsets holding only the glyphs used.
    /// </summary>
    public class CoreTrueTypeTests
    {
        private static TTF.Font Arial()
        {
            // The standard font class reads the family's file (Liberation Sans under Linux).
            return new TTF.Font(new Graphics.Fonts.Arial(12).Stream);
        }

        [Fact]
        public void StandardFontResolvesToATrueTypeFontWithMetrics()
        {
            var font = Arial();
            Assert.False(string.IsNullOrEmpty(font.Name));
            Assert.True(font.Ascent > 0.5f && font.Ascent < 1.2f);
            Assert.True(font.GlyphWidth('W') > font.GlyphWidth('i'));
            Assert.True(font.ContainsGlyph('A'));
        }

        [Fact]
        public void SubsetKeepsOnlyTheActiveGlyphsAndTheirComponents()
        {
            var font = Arial();
            var active = new TTF.ActiveGlyphs();
            // Ä is a composite of A and the dieresis in Liberation Sans; the subset must bring
            // its components along.
            active.Add(font.GlyphId('H'));
            active.Add(font.GlyphId('\u00C4'));
            // Ѐ is made of È, itself a composite of E and the grave.
            active.Add(font.GlyphId('\u0400'));
            // With the name, OS/2 and post tables kept, as LEAF embeds it, the subset reads back as
            // a font; PDF leaves those tables out.
            var subset = font.Subset(active, true, true);
            Assert.True(font.Subset(active, false, false).Length < subset.Length);

            Assert.True(subset.Length < font.Stream.Length / 2);
            subset.Position = 0;
            var small = new TTF.Font(subset);
            Assert.NotNull(small.GlyphBox('H'));
            Assert.NotNull(small.GlyphBox('\u00C4'));
            Assert.NotNull(small.GlyphBox('A'));
            Assert.NotNull(small.GlyphBox('E'));
            Assert.Null(small.GlyphBox('Z'));
            Assert.True(active.Contains(font.GlyphId('A')));
            Assert.True(active.Contains(0));
            // Widths are read from hmtx, which the subset keeps whole.
            Assert.Equal(font.GlyphWidth('Z'), small.GlyphWidth('Z'));
        }
    }
}
