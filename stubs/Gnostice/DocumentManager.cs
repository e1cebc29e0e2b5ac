// STAND-IN: the commercial document library (Gnostice.Documents) that turns PDF and Word pages into
// images can't be had. This replacement holds only the members Page_BackFile.vb calls and does the
// work with Debian's poppler-utils: pdfinfo counts the pages, pdftoppm renders a page as JPEG at
// 96 dpi (one image pixel a screen pixel). A .docx is first turned into PDF by LibreOffice
// (soffice --headless), where that is installed. The licence key given to the constructor is ignored.
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.Text.RegularExpressions;

namespace Gnostice.Documents
{
    public enum PageRange { All, CustomPages }

    public class ConverterParams
    {
        public PageRange PageRange = PageRange.All;
        /// <summary>Pages to convert, 1-based, as "3" or "2-5" or "1,4"</summary>
        public string CustomPageRange = "";
    }

    public class InvalidPasswordException : Exception
    {
        public InvalidPasswordException(string message) : base(message) { }
    }

    /// <summary>A loaded document; Count is its number of pages.</summary>
    public class Document
    {
        internal readonly string PdfFile;
        public int Count { get; }
        internal Document(string pdfFile, int count) { PdfFile = pdfFile; Count = count; }
    }

    public class DocumentManager
    {
        public readonly List<Document> Documents = new List<Document>();

        public DocumentManager(string licenceKey) { }

        public void LoadDocument(string file)
        {
            string pdf = file;
            if (Path.GetExtension(file).ToLowerInvariant() == ".docx")
            {
                string folder = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString());
                Directory.CreateDirectory(folder);
                Run("soffice", "--headless --convert-to pdf --outdir \"" + folder + "\" \"" + file + "\"");
                pdf = Path.Combine(folder, Path.GetFileNameWithoutExtension(file) + ".pdf");
                if (!File.Exists(pdf)) throw new IOException("Could not convert " + file + " to PDF");
            }
            string info = Run("pdfinfo", "\"" + pdf + "\"");
            Match pages = Regex.Match(info, @"^Pages:\s+(\d+)", RegexOptions.Multiline);
            if (!pages.Success) throw new IOException("Not a readable PDF: " + file);
            Documents.Add(new Document(pdf, int.Parse(pages.Groups[1].Value)));
        }

        /// <summary>
        /// Renders the pages asked for; the n-th page rendered goes to the output name with n before
        /// its extension ("out.jpg" gives "out1.jpg", "out2.jpg" ...).
        /// </summary>
        public void ConvertDocument(Document document, string outputFile, ConverterParams parameters)
        {
            string folder = Path.GetDirectoryName(outputFile);
            string name = Path.Combine(folder, Path.GetFileNameWithoutExtension(outputFile));
            int index = 0;
            foreach (int page in Pages(parameters, document.Count))
            {
                index++;
                string temporary = Path.Combine(folder, Guid.NewGuid().ToString());
                Run("pdftoppm", "-jpeg -r 96 -singlefile -f " + page + " -l " + page + " \"" + document.PdfFile + "\" \"" + temporary + "\"");
                File.Move(temporary + ".jpg", name + index + Path.GetExtension(outputFile));
            }
        }

        static IEnumerable<int> Pages(ConverterParams parameters, int count)
        {
            if (parameters.PageRange == PageRange.All)
            {
                for (int page = 1; page <= count; page++) yield return page;
                yield break;
            }
            foreach (string part in parameters.CustomPageRange.Split(','))
            {
                string[] ends = part.Split('-');
                int first = int.Parse(ends[0].Trim()), last = ends.Length > 1 ? int.Parse(ends[1].Trim()) : first;
                for (int page = first; page <= Math.Min(last, count); page++) yield return page;
            }
        }

        static string Run(string program, string arguments)
        {
            var info = new ProcessStartInfo(program, arguments) { UseShellExecute = false, RedirectStandardOutput = true, RedirectStandardError = true, CreateNoWindow = true };
            Process process;
            try { process = Process.Start(info); }
            catch (Exception ex) { throw new IOException(program + " is needed to convert documents: " + ex.Message); }
            using (process)
            {
                string output = process.StandardOutput.ReadToEnd();
                string errors = process.StandardError.ReadToEnd();
                process.WaitForExit();
                if (process.ExitCode != 0)
                {
                    if (errors.Contains("password")) throw new InvalidPasswordException(errors.Trim());
                    throw new IOException(program + ": " + errors.Trim());
                }
                return output;
            }
        }
    }
}
