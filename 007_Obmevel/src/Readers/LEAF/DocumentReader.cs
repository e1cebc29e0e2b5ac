/*
 * Entry points that open a LEAF file, or take a stream, and return a document that Load has fully
 * read.
 */
using System;
using System.IO;

namespace Obmevel.Readers.LEAF
{
    public static class DocumentReader
    {
        public static IDocument Read(string fileName)
        {
            if (string.IsNullOrEmpty(fileName))
            {
                throw new ArgumentException("fileName");
            }

            // The file is opened read-only. Every block is copied into a memory stream while
            // loading, so closing the file afterwards leaves the document usable.
            FileStream stream = new FileStream(fileName, FileMode.Open, FileAccess.Read);

            IDocument result = Read(stream);

            stream.Close();

            return result;
        }

        public static IDocument Read(Stream stream)
        {
            if (stream == null)
            {
                throw new ArgumentNullException("stream");
            }

            // Reading starts from the stream's fixed header position; Load sets that position
            // itself, whatever it was.
            Document result = new Document();

            result.Load(stream);

            return result;
        }
    }
}
