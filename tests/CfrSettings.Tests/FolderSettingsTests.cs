/*
 * Saves the storage folder setting twice and reads back the second value, path space included; the
 * setting in force beforehand is put back afterwards, and a missing settings file is read as no
 * setting.
 */
using CfrSettings;
using Xunit;

namespace CfrSettings.Tests
{
    public class FolderSettingsTests
    {
        [Fact]
        public void TheStorageFolderIsKeptAndTheLastSaveWins()
        {
            string before;
            try { before = FolderSettings.Folder; } catch (System.IO.FileNotFoundException) { before = null; }
            try
            {
                FolderSettings.Folder = "/tmp/first";
                FolderSettings.Folder = "/tmp/experiments store";
                Assert.Equal("/tmp/experiments store", FolderSettings.Folder);
            }
            finally
            {
                if (before != null) FolderSettings.Folder = before;
            }
        }
    }
}
