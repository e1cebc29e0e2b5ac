using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Xml.Serialization;

using CfrSettings;
using CfrPart11.Properties;

namespace CfrPart11
{
	/// <summary>
	/// One image under version control. Its audit file "&lt;image&gt;.xml" in the storage folder is
	/// this class, serialized; the files of every version (version 0 is the image as added, version
	/// n the n-th check-in) are kept with their checksums in the folder "&lt;image&gt;.dir" beside it.
	/// </summary>
	[Serializable]
	public class Experiment
	{
		public string imageFileName;
		public string checkoutUser;
		public string displayUser;
		public string checkoutPath;
		public List<AuditAction> actions = new List<AuditAction>();
		public List<StoredFile> files = new List<StoredFile>();

		/// <summary>
		/// A file of one version as it was stored.
		/// </summary>
		[Serializable]
		public class StoredFile
		{
			public int version;
			public string name;
			public string checksum;
		}

		private static readonly XmlSerializer serializer = new XmlSerializer(typeof(Experiment));

		private string AuditFile
		{
			get { return Path.Combine(FolderSettings.Folder, imageFileName + ".xml"); }
		}

		private string VersionFolder
		{
			get { return Path.Combine(FolderSettings.Folder, imageFileName + ".dir"); }
		}

		private string StoredPath(StoredFile stored)
		{
			return Path.Combine(VersionFolder, stored.version.ToString(CultureInfo.InvariantCulture) + "_" + stored.name);
		}

		/// <summary>
		/// Reads an audit file; a file that is not one throws InvalidOperationException.
		/// </summary>
		internal static Experiment ReadAuditFile(FileInfo auditFile)
		{
			using (FileStream stream = auditFile.OpenRead())
			{
				return (Experiment) serializer.Deserialize(stream);
			}
		}

		/// <summary>
		/// Each stored file must still have the checksum it was stored with.
		/// </summary>
		internal void CheckAuditFile()
		{
			foreach (StoredFile stored in files)
			{
				if (Checksum.Calculate(StoredPath(stored)) != stored.checksum)
				{
					throw new ExperimentException(string.Format(CultureInfo.CurrentCulture, Resources.AuditFileError, Path.GetFileName(AuditFile)));
				}
			}
		}

		private void Save()
		{
			using (FileStream stream = new FileStream(AuditFile, FileMode.Create, FileAccess.Write))
			{
				serializer.Serialize(stream, this);
			}
		}

		/// <summary>
		/// The files of the experiment in a folder: the image, a .DS image's channel files, and the
		/// analysis "&lt;image name&gt;.xml" once there is one.
		/// </summary>
		private List<string> ExperimentFiles(string folder)
		{
			string image = Path.Combine(folder, imageFileName);
			List<string> names = new List<string>();
			names.Add(image);
			if (string.Equals(Path.GetExtension(image), ".DS", StringComparison.OrdinalIgnoreCase))
			{
				foreach (string channel in DSFileParser.ParseDSFile(image))
				{
					names.Add(Path.Combine(folder, channel));
				}
			}
			string analysis = Path.ChangeExtension(image, ".xml");
			if (File.Exists(analysis))
			{
				names.Add(analysis);
			}
			return names;
		}

		private void StoreVersion(string folder, int version)
		{
			Directory.CreateDirectory(VersionFolder);
			int first = files.Count;
			try
			{
				foreach (string file in ExperimentFiles(folder))
				{
					StoredFile stored = new StoredFile();
					stored.version = version;
					stored.name = Path.GetFileName(file);
					File.Copy(file, StoredPath(stored));
					files.Add(stored);
					stored.checksum = Checksum.Calculate(StoredPath(stored));
				}
			}
			catch
			{
				// A version that fails to store leaves none of its files behind.
				RemoveFiles(first);
				throw;
			}
		}

		private void RemoveFiles(int first)
		{
			files.GetRange(first, files.Count - first).ForEach(stored => File.Delete(StoredPath(stored)));
			files.RemoveRange(first, files.Count - first);
		}

		internal void AddImage(string user, string displayName, string imageFile)
		{
			imageFileName = Path.GetFileName(imageFile);
			StoreVersion(Path.GetDirectoryName(imageFile), 0);
			actions.Add(new AuditAction(ActionType.Creation, user, displayName, null));
			Save();
		}

		internal bool CheckedOut()
		{
			return checkoutUser != null;
		}

		internal bool CanUserCheckIn(string user)
		{
			return string.Equals(checkoutUser, user, StringComparison.OrdinalIgnoreCase);
		}

		internal int GetNumberCheckIns()
		{
			return actions.FindAll(a => a.action == ActionType.CheckIn).Count;
		}

		/// <summary>
		/// The approval value while the last approval stands, else null.
		/// </summary>
		internal string Approved()
		{
			string approved = null;
			foreach (AuditAction action in actions)
			{
				if (action.action == ActionType.Approve)
				{
					approved = Resources.ApprovalValue;
				}
				else if (action.action == ActionType.UndoApprove)
				{
					approved = null;
				}
			}
			return approved;
		}

		internal bool CheckOut(string user, string displayName, string folder)
		{
			if (CheckedOut())
			{
				return false;
			}
			GetExperiment(string.Empty, folder, true);
			checkoutUser = user;
			displayUser = displayName;
			checkoutPath = folder;
			actions.Add(new AuditAction(ActionType.Checkout, user, displayName, null));
			Save();
			return true;
		}

		internal void UndoCheckOut(string user, string displayName)
		{
			checkoutUser = null;
			displayUser = null;
			checkoutPath = null;
			actions.Add(new AuditAction(ActionType.UndoCheckout, user, displayName, null));
			Save();
		}

		/// <summary>
		/// Stores the files in the check-out folder as the next version.
		/// </summary>
		internal void CheckIn(string user, string displayName, string comment)
		{
			int first = files.Count;
			StoreVersion(checkoutPath, GetNumberCheckIns() + 1);
			string[] checkout = { checkoutUser, displayUser, checkoutPath };
			checkoutUser = null;
			displayUser = null;
			checkoutPath = null;
			actions.Add(new AuditAction(ActionType.CheckIn, user, displayName, comment));
			try
			{
				Save();
			}
			catch
			{
				// An audit file that can't take the check-in keeps the check-out, and none of the version.
				actions.RemoveAt(actions.Count - 1);
				checkoutUser = checkout[0];
				displayUser = checkout[1];
				checkoutPath = checkout[2];
				RemoveFiles(first);
				throw;
			}
		}

		internal void Approve(string user, string displayName, string comment)
		{
			actions.Add(new AuditAction(ActionType.Approve, user, displayName, comment));
			Save();
		}

		internal void UndoApproval(string user, string displayName, string comment)
		{
			actions.Add(new AuditAction(ActionType.UndoApprove, user, displayName, comment));
			Save();
		}

		/// <summary>
		/// Copies the files of a version, or of the latest one, into a folder.
		/// </summary>
		internal void GetExperiment(string version, string folder, bool latest)
		{
			int number = latest ? GetNumberCheckIns() : int.Parse(version, CultureInfo.InvariantCulture);
			foreach (StoredFile stored in files)
			{
				if (stored.version == number)
				{
					File.Copy(StoredPath(stored), Path.Combine(folder, stored.name), true);
				}
			}
		}

		internal void GetExperimentVersion(int version, string folder)
		{
			GetExperiment(version.ToString(CultureInfo.InvariantCulture), folder, false);
		}

		internal void GetCheckInUser(int version, out string user, out DateTime date, out string zone, out string softwareVersion)
		{
			AuditAction action = actions.FindAll(a => a.action == ActionType.Creation || a.action == ActionType.CheckIn)[version];
			user = string.Format(CultureInfo.InvariantCulture, "{0} ({1})", action.displayName, action.user);
			date = action.date;
			zone = action.zoneName;
			softwareVersion = action.version;
		}

		internal void ApproverInformation(out string user, out DateTime date, out string zone)
		{
			AuditAction action = actions.FindLast(a => a.action == ActionType.Approve);
			user = string.Format(CultureInfo.InvariantCulture, "{0} ({1})", action.displayName, action.user);
			date = action.date;
			zone = action.zoneName;
		}

		internal void ShowLatestDataReport()
		{
			ShowVersionedDataReport(GetNumberCheckIns());
		}

		/// <summary>
		/// Makes the report of a version from its analysis file and opens it.
		/// </summary>
		internal void ShowVersionedDataReport(int version)
		{
			StoredFile analysis = new StoredFile();
			analysis.version = version;
			analysis.name = Path.ChangeExtension(imageFileName, ".xml");
			string reportFile = Path.Combine(Path.GetTempPath(),
				Path.GetFileNameWithoutExtension(imageFileName) + "_" + version.ToString(CultureInfo.InvariantCulture) + ".pdf");
			new CombinedReport(StoredPath(analysis), this, version).CreateReport(reportFile);
			ExeLauncher.LaunchAbsolutePath(reportFile, string.Empty);
		}

		/// <summary>
		/// Zips the audit file and every stored file, then takes them out of the storage folder.
		/// </summary>
		internal bool ArchiveExperiment(string zipFile)
		{
			List<string> experimentFiles = new List<string>();
			experimentFiles.Add(AuditFile);
			foreach (StoredFile stored in files)
			{
				experimentFiles.Add(StoredPath(stored));
			}
			if (!ExperimentArchive.ZipExperiment(experimentFiles, zipFile))
			{
				return false;
			}
			File.Delete(AuditFile);
			Directory.Delete(VersionFolder, true);
			return true;
		}

		internal void RestoreExperiment(string zipFile)
		{
			ExperimentArchive.UnzipExperiment(FolderSettings.Folder, zipFile);
		}
	}
}
