/*
 * Drives the RTF reader and the HTML reader directly and records what they produce. For RTF,
 * Recorder is the callback. The reader pushes characters and keywords into it, and it reads the
 * reader's current character state to mark bold, so its Reader field must be set before Read
 * starts. For HTML, ReadHtml pulls elements one by one and turns tags, content and white space
 * into short strings, giving one list to compare in document order.
 */
using System.Collections.Generic;
using System.IO;
using System.Text;
using Obmevel.Readers.RTF;
using Xunit;
using HtmlReader = Obmevel.Readers.HTML.Reader;

namespace Obmevel.Tests
{
    /// <summary>
    /// The rules of the RTF and HTML parsers that text import rests on.
    /// </summary>
    public class IoParserTests
    {
        /// <summary>
        /// Records the characters the RTF parser hands on, with the bold state each one had.
        /// </summary>
        private class Recorder : ICallback
        {
            /// <summary>
            /// Set after construction, because the reader is built with the recorder and the
            /// recorder then reads the reader's state; OnChar fails while this is null.
            /// </summary>
            public Reader Reader;
            public readonly StringBuilder Text = new StringBuilder();
            /// <summary>
            /// Gets one character for each character of Text: the character itself when bold, '_'
            /// otherwise, so the two strings line up.
            /// </summary>
            public readonly StringBuilder Bold = new StringBuilder();

            public void OnStart() { }
            public void OnEnd() { }
            public void OnInfo(Info info) { }
            public void OnImage(Obmevel.Graphics.Image image, int width, int height) { }

            public void OnKeyword(Keyword keyword)
            {
                // Keywords add text only for the symbol 'G', as a newline; all other keywords are
                // dropped.
                if (keyword.Symbol == 'G')
                    Text.Append('\n');
            }

            public void OnChar(char ch)
            {
                Text.Append(ch);
                Bold.Append(Reader.State.Character.Bold ? ch : '_');
            }

            /// <summary>
            /// Right-to-left characters are recorded like any others, while DBCS bytes add nothing.
            /// </summary>
            public void OnCharRTL(char ch) { OnChar(ch); }
            public void OnCharDBCS(byte value, TextEncoding encoding) { }
        }

        private static Recorder ReadRtf(string rtf)
        {
            var recorder = new Recorder();
            recorder.Reader = new Reader(new MemoryStream(Encoding.ASCII.GetBytes(rtf)), recorder);
            // Read parses the whole input before it returns, so the recorder is complete when it
            // is handed back.
            recorder.Reader.Read();
            return recorder;
        }

        [Fact]
        public void RtfGroupsRestoreTheFormattingOfTheirParent()
        {
            var recorder = ReadRtf(@"{\rtf1 a{\b b{\i c}d}e\b f\b0 g}");

            Assert.Equal("abcdefg", recorder.Text.ToString());
            // Trace: a is plain; b, c and d are bold inside the \b group, and \i does not change
            // that. e is plain once the group closes, f is bold after the top-level \b, and g is
            // plain after \b0.
            Assert.Equal("_bcd_f_", recorder.Bold.ToString());
        }

        [Fact]
        public void RtfEscapesGiveTheirCharacters()
        {
            var recorder = ReadRtf(@"{\rtf1\ansi\uc1 caf\'e9 \u8364? \{x\} \\ \tab.\par end}");

            Assert.Equal("caf\u00e9 \u20ac {x} \\ \t.\nend", recorder.Text.ToString());
        }

        [Fact]
        public void RtfTablesAndUnknownKeywordsAddNoText()
        {
            var recorder = ReadRtf(@"{\rtf1{\fonttbl{\f0\fswiss Arial;}{\f1 Times New Roman;}}{\colortbl;\red255\green0\blue0;}" +
                @"{\*\generator Some Writer;}\unknownword12 text\par}");

            Assert.Equal("text\n", recorder.Text.ToString());
            Assert.Equal("Arial", recorder.Reader.Fonts[0].Name);
            Assert.Equal("Times New Roman", recorder.Reader.Fonts[1].Name);
            // Colour entry 0 is the empty one before the first ';', so the red colour is entry 1.
            Assert.Equal(255, recorder.Reader.Colors[1].R);
            Assert.Equal(0, recorder.Reader.Colors[1].G);
        }

        private static List<string> ReadHtml(string html)
        {
            var items = new List<string>();
            var reader = new HtmlReader(new StringReader(html));
            // Next returns null at the end of the input, which ends the loop.
            for (var element = reader.Next(); element != null; element = reader.Next())
            {
                // Elements of any other type add nothing to the list.
                if (element is Obmevel.Readers.HTML.StartTag)
                    items.Add("<" + ((Obmevel.Readers.HTML.StartTag)element).Name + ">");
                else if (element is Obmevel.Readers.HTML.EndTag)
                    items.Add("</" + ((Obmevel.Readers.HTML.EndTag)element).Name + ">");
                else if (element is Obmevel.Readers.HTML.Content)
                    items.Add(((Obmevel.Readers.HTML.Content)element).Text);
                else if (element is Obmevel.Readers.HTML.WhiteSpace)
                    items.Add(" ");
            }
            return items;
        }

        [Fact]
        public void HtmlNestedTagsComeInDocumentOrderWithEntitiesDecoded()
        {
            var items = ReadHtml("<p>Fish &amp; <b>chips <i>&lt;hot&gt;</i></b>&#65;</p>");

            // Entities are decoded inside content, so &lt;hot&gt; is one item and &#65; gives A;
            // white space between words is an item of its own.
            Assert.Equal(new[] { "<p>", "Fish", " ", "&", " ", "<b>", "chips", " ", "<i>", "<hot>", "</i>", "</b>", "A", "</p>" },
                items.ToArray());
        }

        [Fact]
        public void HtmlUnknownTagsAndAttributesAreReadLikeAnyOther()
        {
            var reader = new HtmlReader(new StringReader("<blink speed=\"3\" on>x</blink>"));
            var tag = (Obmevel.Readers.HTML.StartTag)reader.Next();

            Assert.Equal("blink", tag.Name);
            // GetAttribute with the default 0 returns the attribute value "3" as the number 3.
            Assert.Equal(3, tag.GetAttribute("speed", 0));
            // An attribute written without a value still counts as present.
            Assert.True(tag.ContainsAttribute("on"));
            Assert.Equal("x", ((Obmevel.Readers.HTML.Content)reader.Next()).Text);
            Assert.Equal("blink", ((Obmevel.Readers.HTML.EndTag)reader.Next()).Name);
        }
    }
}
