/*
 * Packs a list of files into one password-protected zip archive and extracts such an archive into
 * a folder, reporting errors in message boxes rather than throwing. Zipping passes from
 * ZipExperiment, which owns the output file and deletes it on handled I/O failures, to ZipFiles,
 * which wraps it in a zip stream and adds one entry per file with an offer to retry on I/O errors.
 * Unzipping writes each entry under the target folder and skips any entry whose resolved path
 * falls outside it.
 */
using System;
using System.IO;
using System.Collections.Generic;
using ICSharpCode.SharpZipLib.Zip;
using CfrPart11.Properties;
using System.Windows.Forms;
using Obmevel.Report;

namespace CfrPart11
{
    public static class ExperimentArchive
    {
        /// <summary>
        /// A 20 MiB buffer is allocated anew for each file, both when reading a file into the
        /// archive and when writing an entry out.
        /// </summary>
        private const int zipBufferSize = 1024 * 1024 * 20;

        //method for creating a zip file from a list of files
        public static bool ZipExperiment(List<String> experimentFiles, string zipFileName)
        {
            try
            {
                using (FileStream stream = new FileStream(zipFileName, FileMode.Create, FileAccess.Write))
                {
                    try
                    {
                        // Zip Files
                        ZipFiles(experimentFiles, stream);
                    }
                    catch (System.IO.IOException zipEx)
                    {
                        // An IOException from zipping ends here, including one rethrown after the
                        // user cancels a retry; the partial archive is deleted and false is
                        // returned.
                        MessageBox.Show(zipEx.Message, Resources.ProgramName, MessageBoxButtons.OK, MessageBoxIcon.Error,
                            MessageBoxDefaultButton.Button1, MessageBoxOptions.DefaultDesktopOnly);

                        SafeCloseAndDelete(stream, zipFileName);
                        return false;
                    }
                    catch (System.NullReferenceException nullEx)
                    {
                        MessageBox.Show(nullEx.Message, Resources.ProgramName, MessageBoxButtons.OK, MessageBoxIcon.Error,
                            MessageBoxDefaultButton.Button1, MessageBoxOptions.DefaultDesktopOnly);

                        SafeCloseAndDelete(stream, zipFileName);
                        return false;
                    }
                }
            }
            catch (System.UnauthorizedAccessException unAuthEx)
            {
                // Covers access denied on creating the archive or on opening a source file; unlike
                // the inner handlers, it does not delete the archive.
                MessageBox.Show(unAuthEx.Message, Resources.ProgramName, MessageBoxButtons.OK, MessageBoxIcon.Error,
                    MessageBoxDefaultButton.Button1, MessageBoxOptions.DefaultDesktopOnly);
                return false;
            }
            return true;
        }

        private static void ZipFiles(IEnumerable<string> experimentFiles, Stream saveStream)
        {
            using (ZipOutputStream zipStream = new ZipOutputStream(saveStream))
            {
                // Compression Level: 0-9
                // 0: no(Compression)
                // 9: maximum compression
                zipStream.SetLevel(6);
                // With a password set, the library encrypts the entries written afterwards, and
                // UnzipExperiment must set the same value to read them.
                zipStream.Password = "ARCHIVE_PASSWORD_PLACEHOLDER";

                foreach (var fileName in experimentFiles)
                {
                    ZipFileIntoStream(new FileInfo(fileName), zipStream);
                }

                // Finish writes the zip central directory; without it the archive holds entries
                // that readers cannot list.
                zipStream.Finish();
            }
        }

        /// <summary>
        /// An IOException on close is swallowed so the delete is still attempted; the delete itself
        /// can still throw.
        /// </summary>
        private static void SafeCloseAndDelete(Stream stream, string zipFileName)
        {
            try
            {
                stream.Close();
            }
            catch (System.IO.IOException)
            {

            }

            System.IO.File.Delete(zipFileName);
        }

        private static void ZipFileIntoStream(FileInfo file, ZipOutputStream zipStream)
        {
            // zip experiment as long as not an exception occurs
            // prompt user to close file if an IOException occurs
            bool done = false;
            // Records where this entry would begin, so a retry is offered only while none of it
            // has been written.
            long entryStart = zipStream.Position;
            while (done == false)
            {
                try
                {
                    AttemptZipFileIntoStream(file, zipStream);
                    done = true;
                }
                catch (FileNotFoundException)
                {
                    // A source file that no longer exists is skipped silently, and the archive
                    // goes on without it.
                    done = true;
                }
                catch (IOException ioEx)
                {
                    // Retry is offered only while the zip stream has not moved, for example when
                    // the file was locked at open. Once entry bytes are written they cannot be
                    // undone, so the error is rethrown, just as when the user picks Cancel.
                    if (zipStream.Position != entryStart ||
                        MessageBox.Show(ioEx.Message, Resources.ProgramName, MessageBoxButtons.RetryCancel, MessageBoxIcon.Error,
                        MessageBoxDefaultButton.Button1, MessageBoxOptions.DefaultDesktopOnly) != DialogResult.Retry)
                    {
                        throw;
                    }
                }
            }
        }

        private static void AttemptZipFileIntoStream(FileInfo file, ZipOutputStream zipStream)
        {
            byte[] buffer = new byte[zipBufferSize];
            // FileShare.Read lets other readers stay open but raises IOException if another
            // process has the file open for writing.
            using (FileStream fileStream = file.Open(FileMode.Open, FileAccess.Read, FileShare.Read))
            {
                // this will clean the filename, removing invalid characters like
                // '\\' from the filename (for directory info)
                string zippedFileName = ZipEntry.CleanName(file.Name);
                // A file inside a folder whose name ends in ".dir" keeps that folder name as a
                // prefix. For example, ...\run.dir\a.dat is stored as run.dir plus a.dat; other
                // files are stored by name alone.
                if (file.Directory != null && file.DirectoryName != null && file.Directory.Extension == ".dir")
                {
                    zippedFileName = Path.Combine(file.DirectoryName.Substring(file.DirectoryName.LastIndexOf(Path.DirectorySeparatorChar) + 1), zippedFileName);
                }

                // create a new zip entry for the current file
                ZipEntry newEntry = new ZipEntry(zippedFileName);

                // set the date/time of the file to be zipped
                newEntry.DateTime = file.LastWriteTimeUtc;

                zipStream.PutNextEntry(newEntry);

                int sourceBytes;
                do
                {
                    // now read the source data into the buffer
                    sourceBytes = fileStream.Read(buffer, 0, buffer.Length);

                    // write file into zip archive
                    if (sourceBytes > 0)
                    {
                        zipStream.Write(buffer, 0, sourceBytes);
                    }
                } while (sourceBytes != 0);
            }
        }

        //method to unzip an experiment to a specified location
        public static void UnzipExperiment(string unzipPath, string zipFileName)
        {
            try
            {
                ZipFile zf = new ZipFile(zipFileName);
                zf.Password = "ARCHIVE_PASSWORD_PLACEHOLDER";
                // The full target path gets a trailing separator, so the prefix test cannot accept
                // a sibling such as C:\outX when the root is C:\out.
                string extractionRoot = GetExtractionRoot(unzipPath);
                foreach (ZipEntry zipEntry in zf)
                {
                    Stream rawStream = zf.GetInputStream(zipEntry);

                    FileInfo targetFile = new FileInfo(Path.Combine(unzipPath, zipEntry.Name));
                    // Entry names with ".." segments or rooted paths can resolve outside the
                    // folder; such entries are closed and skipped without extraction.
                    if (!targetFile.FullName.StartsWith(extractionRoot, StringComparison.OrdinalIgnoreCase))
                    {
                        rawStream.Close();
                        continue;
                    }
                    if (targetFile.Directory != null)
                    {
                        targetFile.Directory.Create();
                        WriteToFile(rawStream, targetFile);
                    }
                    rawStream.Close();
                }
                zf.Close();
            }
            catch (System.UnauthorizedAccessException unAuthEx)
            {
                MessageBox.Show(unAuthEx.Message, Resources.ProgramName, MessageBoxButtons.OK, MessageBoxIcon.Error,
                    MessageBoxDefaultButton.Button1, MessageBoxOptions.DefaultDesktopOnly);
            }
        }

        private static string GetExtractionRoot(string unzipPath)
        {
            // A null or empty path means the current directory.
            string root = Path.GetFullPath(string.IsNullOrEmpty(unzipPath) ? "." : unzipPath);
            if (!root.EndsWith(Path.DirectorySeparatorChar.ToString(), StringComparison.Ordinal))
            {
                root += Path.DirectorySeparatorChar;
            }
            return root;
        }

        private static void WriteToFile(Stream entryStream, FileInfo targetFile)
        {
            using (FileStream outputStream = targetFile.Open(FileMode.Create, FileAccess.Write, FileShare.None))
            {
                byte[] buffer = new byte[zipBufferSize];
                int sourceBytes;

                do
                {
                    // The final Read returns 0, writes nothing and ends the loop, so an empty
                    // entry produces an empty file.
                    sourceBytes = entryStream.Read(buffer, 0, buffer.Length);
                    outputStream.Write(buffer, 0, sourceBytes);
                } while (sourceBytes > 0);
                outputStream.Flush();
            }
        }
    }
}
