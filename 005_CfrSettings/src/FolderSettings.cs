/*
 * Stores one folder path in a machine-wide isolated store for this assembly, as the first line of
 * a small text file.
 */
using System.IO;
using System.IO.IsolatedStorage;

namespace CfrSettings
{
    public static class FolderSettings
    {
        public static string Folder
        {
            get
            {
                string path;
                IsolatedStorageFile isoStore = IsolatedStorageFile.GetMachineStoreForAssembly();

                // FileMode.Open throws if the setter has never run, and an empty file makes
                // ReadLine return null.
                using (IsolatedStorageFileStream iso = new IsolatedStorageFileStream("data.txt", FileMode.Open, isoStore))
                {
                    using (StreamReader reader = new StreamReader(iso))
                    {
                        // Only the first line is read, so a value with a line break comes back cut
                        // short.
                        path = reader.ReadLine();
                    }
                }

                return path;
            }
            set
            {
                IsolatedStorageFile isoStore = IsolatedStorageFile.GetMachineStoreForAssembly();

                // FileMode.Create truncates any earlier file, so each write replaces the stored
                // path.
                using (IsolatedStorageFileStream iso = new IsolatedStorageFileStream("data.txt", FileMode.Create, isoStore))
                {
                    using (StreamWriter writer = new StreamWriter(iso))
                    {
                        writer.WriteLine(value);
                        writer.Flush();
                    }
                }
            }
        }
    }
}
