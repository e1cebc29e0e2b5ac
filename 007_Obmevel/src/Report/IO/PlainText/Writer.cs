/*
 * Writes a report to a stream as plain text: first a header of labelled info fields, one per line,
 * then the report body through visitor callbacks. Write opens the shared writer, prints the
 * header, and then hands itself to the report's Process, which calls the Process overloads below.
 * Those overloads write through the same writer, so they only work while Write is running. Dates
 * are formatted with Converter.DateTimeFormatInfo.
 */
using System.IO;
using Obmevel.Utils;
using Obmevel.Report.Section;
using Obmevel.Report.Text;
using Obmevel.Report.Text.Atoms;

namespace Obmevel.Report.IO.PlainText
{
    internal class Writer : Visitor
    {
        private Report _report;
        /// <summary>
        /// Set only by Write, and the Process overloads rely on it.
        /// </summary>
        private StreamWriter _writer;

        public Writer(Report report)
        {
            _report = report;
        }

        public void Write(Stream stream)
        {
            _writer = new StreamWriter(stream);

            // save report info
            IInfo info = _report.Info;

            _writer.Write("Title : ");
            _writer.WriteLine(info.Title);

            _writer.Write("Subject : ");
            _writer.WriteLine(info.Subject);

            _writer.Write("Author : ");
            _writer.WriteLine(info.Author);

            _writer.Write("Manager : ");
            _writer.WriteLine(info.Manager);

            _writer.Write("Company : ");
            _writer.WriteLine(info.Company);

            _writer.Write("Creator : ");
            _writer.WriteLine(info.Creator);

            _writer.Write("Copyright : ");
            _writer.WriteLine(info.Copyright);

            _writer.Write("Category : ");
            _writer.WriteLine(info.Category);

            _writer.Write("Keywords : ");
            _writer.WriteLine(info.Keywords);

            _writer.Write("Comments : ");
            _writer.WriteLine(info.Comments);

            _writer.Write("Created : ");
            _writer.WriteLine(System.Convert.ToString(info.Created, Converter.DateTimeFormatInfo));

            _writer.Write("Modified : ");
            _writer.WriteLine(System.Convert.ToString(info.Modified, Converter.DateTimeFormatInfo));

            _report.Process(this);

            // Closing flushes the buffered text and also closes the caller's stream.
            _writer.Close();
        }

        public override void Process(Section.Section section)
        {
            // A section writes only a separator line and none of its own content.
            _writer.WriteLine("==================================================");
        }

        public override void Process(Obmevel.Report.Text.Text text)
        {
            CharBuffer chars = new CharBuffer();

            // Only char atoms are copied, and every other atom type is skipped.
            foreach (Atom atom in text.Atoms)
            {
                if (atom.Type == AtomType.Char)
                {
                    char c = ((Obmevel.Report.Text.Atoms.Char)atom).Value;
                    // Each '\n' becomes "\r\n", so the atoms 'a', '\n', 'b' give "a\r\nb".
                    if (c == '\n') chars.Add('\r');
                    chars.Add(c);
                }
            }

            // WriteLine also ends each text with the writer's own newline.
            _writer.WriteLine(chars.ToString());
        }

    }
}
