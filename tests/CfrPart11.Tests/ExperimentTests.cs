/*
 * Drives Experiment objects against the per-test storage folder that StoreTest sets up. Images are
 * added, checked out to a work folder, checked in, approved, archived and restored, and most
 * results are confirmed by rereading the audit XML from the store rather than trusting the object
 * in memory. Stored files sit in an "<image>.dir" folder, each name prefixed by its version
 * number, beside an "<image>.xml" audit file, and several tests inspect these directly. The
 * failure cases check that tampering, a duplicate add, failed check-ins and an archive entry whose
 * name steps out of its folder are refused or leave the store consistent.
 */
using System;
using System.IO;
using System.Linq;
using CfrPart11.Properties;
using ICSharpCode.SharpZipLib.Zip;
using Xunit;

namespace CfrPart11.Tests
{
    public class ExperimentTests : StoreTest
    {
        /// <summary>
        /// Loads a fresh Experiment from "&lt;imageFileName&gt;.xml" in the store, so assertions
        /// see what was persisted and not state left on the object in memory.
        /// </summary>
        private Experiment Reread(Experiment experiment)
        {
            return Experiment.ReadAuditFile(new FileInfo(Path.Combine(Store, experiment.imageFileName + ".xml")));
        }

        [Fact]
        public void AnImageIsCheckedOutAnalysedCheckedInAndEachVersionCanBeFetched()
        {
            var experiment = AddImage();
            string folder = Directory.CreateDirectory(Path.Combine(Work, "analysis")).FullName;

            Assert.True(experiment.CheckOut("daemon", "Dana Admin", folder));
            // Check-out copies version 0 of the image into the folder; its content is the text
            // StoreTest.AddImage wrote.
            Assert.Equal("image gel1.tif", File.ReadAllText(Path.Combine(folder, "gel1.tif")));
            // The analysis file takes the image's name with .xml in place of .tif, and the
            // check-in stores it with the image as version 1.
            File.WriteAllText(Path.Combine(folder, "gel1.xml"), "<Experiment/>");
            experiment.CheckIn("daemon", "Dana Admin", "lanes found");

            var stored = Reread(experiment);
            stored.CheckAuditFile();
            Assert.False(stored.CheckedOut());
            // The add is version 0 and is not counted, so one check-in gives a count of 1.
            Assert.Equal(1, stored.GetNumberCheckIns());
            Assert.Equal(new[] { ActionType.AddImage, ActionType.Checkout, ActionType.CheckIn }, stored.actions.Select(a => a.action).ToArray());
            Assert.Equal("lanes found", stored.actions[2].comment);
            // The version recorded on the check-in action is the same software string that
            // GetCheckInUser reports below, not the data version number.
            Assert.Equal("8.1", stored.actions[2].version);

            string version0 = Directory.CreateDirectory(Path.Combine(Work, "v0")).FullName;
            string version1 = Directory.CreateDirectory(Path.Combine(Work, "v1")).FullName;
            // Version 0 holds only the added image and version 1 holds the image plus its analysis
            // file, each written into the folder given.
            stored.GetExperimentVersion(0, version0);
            stored.GetExperimentVersion(1, version1);
            Assert.Equal(new[] { "gel1.tif" }, Directory.GetFiles(version0).Select(Path.GetFileName));
            Assert.Equal(new[] { "gel1.tif", "gel1.xml" }, Directory.GetFiles(version1).Select(Path.GetFileName).OrderBy(n => n));

            stored.GetCheckInUser(1, out string user, out DateTime date, out string zone, out string software);
            Assert.Equal("Dana Admin (daemon)", user);
            Assert.Equal("8.1", software);
        }

        [Fact]
        public void OnlyTheUserWhoCheckedOutMayCheckInAndNoOneElseMayCheckOut()
        {
            var experiment = AddImage();
            Assert.True(experiment.CheckOut("sys", "Sam Reader", Work));

            Assert.True(experiment.CanUserCheckIn("sys"));
            Assert.False(experiment.CanUserCheckIn("daemon"));
            // A second user cannot check out while the first holds the experiment, and the stored
            // audit file still names the first user.
            Assert.False(experiment.CheckOut("daemon", "Dana Admin", Work));
            Assert.Equal("sys", Reread(experiment).checkoutUser);

            // Undoing the check-out leaves nothing to check in and adds no version.
            experiment.UndoCheckOut("sys", "Sam Reader");
            Assert.False(Reread(experiment).CanUserCheckIn("sys"));
            Assert.Equal(0, experiment.GetNumberCheckIns());
        }

        [Fact]
        public void ApprovalStandsUntilItIsUndone()
        {
            var experiment = AddImage();
            Assert.Null(experiment.Approved());

            experiment.Approve("daemon", "Dana Admin", "checked");
            // Approved returns the resource's approval value once approved and null otherwise; an
            // undo with a reason clears it again.
            Assert.Equal(Resources.ApprovalValue, Reread(experiment).Approved());
            experiment.ApproverInformation(out string user, out DateTime date, out string zone);
            Assert.Equal("Dana Admin (daemon)", user);

            experiment.UndoApproval("daemon", "Dana Admin", "wrong lanes");
            Assert.Null(Reread(experiment).Approved());
        }

        [Fact]
        public void AStoredFileChangedOutsideTheProgramFailsTheAuditCheck()
        {
            var experiment = AddImage();
            experiment.CheckAuditFile();

            // Appending to the stored version-0 file changes it behind the audit file's back, so
            // the check on a freshly read copy must throw ExperimentException.
            File.AppendAllText(Path.Combine(Store, "gel1.tif.dir", "0_gel1.tif"), "edited");

            Assert.Throws<ExperimentException>(() => Reread(experiment).CheckAuditFile());
        }

        [Fact]
        public void AddingAnImageThatIsAlreadyStoredFails()
        {
            AddImage();
            // ThrowsAny accepts IOException or any type derived from it for the second add of the
            // same name.
            Assert.ThrowsAny<IOException>(() => AddImage());
        }

        [Fact]
        public void ADsImageIsStoredWithItsChannelFiles()
        {
            // The .DS file lists its channel files under count keys. Only the two separated
            // channel files are created, and the store ends up with the .DS file and those two,
            // each with the 0_ prefix, and no copy of the unseparated channel.
            File.WriteAllLines(Path.Combine(Work, "scan.DS"), new[]
            {
                "DS_UNSEP_CHANNEL_COUNT=1", "UNSEP_CHANNEL1=scan_unsep.gel", "DS_SEP_CHANNEL_COUNT=2", "SEP_CHANNEL1=scan_ch1.gel", "SEP_CHANNEL2=scan_ch2.gel",
            });
            File.WriteAllText(Path.Combine(Work, "scan_ch1.gel"), "1");
            File.WriteAllText(Path.Combine(Work, "scan_ch2.gel"), "2");
            new Experiment().AddImage("daemon", "Dana Admin", Path.Combine(Work, "scan.DS"));

            Assert.Equal(new[] { "0_scan.DS", "0_scan_ch1.gel", "0_scan_ch2.gel" },
                Directory.GetFiles(Path.Combine(Store, "scan.DS.dir")).Select(Path.GetFileName).OrderBy(n => n));
        }

        [Fact]
        public void ACheckInThatFailsLeavesNothingBehindAndTheNextCheckInIsTheNextVersion()
        {
            File.WriteAllLines(Path.Combine(Work, "scan.DS"), new[] { "DS_SEP_CHANNEL_COUNT=2", "SEP_CHANNEL1=scan_ch1.gel", "SEP_CHANNEL2=scan_ch2.gel" });
            File.WriteAllText(Path.Combine(Work, "scan_ch1.gel"), "1");
            File.WriteAllText(Path.Combine(Work, "scan_ch2.gel"), "2");
            var experiment = new Experiment();
            experiment.AddImage("daemon", "Dana Admin", Path.Combine(Work, "scan.DS"));
            string folder = Directory.CreateDirectory(Path.Combine(Work, "analysis")).FullName;
            experiment.CheckOut("daemon", "Dana Admin", folder);
            // With a channel file missing from the checked-out folder, the next check-in throws an
            // IOException.
            File.Delete(Path.Combine(folder, "scan_ch2.gel"));

            Assert.ThrowsAny<IOException>(() => experiment.CheckIn("daemon", "Dana Admin", "lanes found"));
            File.WriteAllText(Path.Combine(folder, "scan_ch2.gel"), "2");
            // An audit file that can't be written (a folder in its place) fails the check-in too.
            string audit = Path.Combine(Store, "scan.DS.xml");
            File.Delete(audit);
            Directory.CreateDirectory(audit);
            Assert.Throws<UnauthorizedAccessException>(() => experiment.CheckIn("daemon", "Dana Admin", "lanes found"));
            Directory.Delete(audit);
            // After both failed attempts the user still holds the check-out, so the third check-in
            // goes through.
            Assert.True(experiment.CanUserCheckIn("daemon"));
            experiment.CheckIn("daemon", "Dana Admin", "lanes found");

            var stored = Reread(experiment);
            stored.CheckAuditFile();
            // Only one version exists despite the two failures, and its files carry the number 1,
            // so neither failure used up a version number.
            Assert.Equal(1, stored.GetNumberCheckIns());
            Assert.Equal(new[] { "1_scan.DS", "1_scan_ch1.gel", "1_scan_ch2.gel" },
                stored.files.Where(f => f.version == 1).Select(f => f.version + "_" + f.name).OrderBy(n => n));
        }

        [Fact]
        public void AnArchivedExperimentLeavesTheStoreAndComesBackWhole()
        {
            var experiment = AddImage();
            string zip = Path.Combine(Work, "gel1.zip");

            // Archiving moves the .dir folder and the audit file into the zip and leaves the store
            // empty; the entry names keep that folder layout.
            Assert.True(experiment.ArchiveExperiment(zip));
            Assert.Empty(Directory.GetFileSystemEntries(Store));
            using (var archive = new ZipFile(zip))
                Assert.Equal(new[] { "gel1.tif.dir/0_gel1.tif", "gel1.tif.xml" }, archive.Cast<ZipEntry>().Select(e => e.Name).OrderBy(n => n));

            // Restoring unpacks into the configured storage folder, so the audit file reappears at
            // its old path and passes the check.
            new Experiment().RestoreExperiment(zip);
            var restored = Experiment.ReadAuditFile(new FileInfo(Path.Combine(Store, "gel1.tif.xml")));
            restored.CheckAuditFile();
            Assert.Equal("gel1.tif", restored.imageFileName);
        }

        [Fact]
        public void RestoringWritesNothingOutsideTheStorageFolder()
        {
            string zip = Path.Combine(Work, "evil.zip");
            using (var stream = new ZipOutputStream(File.Create(zip)))
            {
                stream.Password = "ARCHIVE_PASSWORD_PLACEHOLDER";
                // This entry name steps up out of the folder it is unpacked into.
                stream.PutNextEntry(new ZipEntry("../escaped.txt"));
                stream.Write(new byte[] { 1 }, 0, 1);
                stream.PutNextEntry(new ZipEntry("kept.txt"));
                stream.Write(new byte[] { 2 }, 0, 1);
            }

            new Experiment().RestoreExperiment(zip);

            // The parent of Store is the per-test root, where that entry would land if its path
            // were followed; the ordinary entry must still be restored.
            Assert.False(File.Exists(Path.Combine(Path.GetDirectoryName(Store), "escaped.txt")));
            Assert.True(File.Exists(Path.Combine(Store, "kept.txt")));
        }
    }
}
