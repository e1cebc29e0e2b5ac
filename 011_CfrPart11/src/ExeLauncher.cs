using System;
using System.Diagnostics;
using System.IO;
using System.Reflection;
using System.Windows.Forms;

using CfrPart11.Properties;

namespace CfrPart11
{
	/// <summary>
	/// Launches the external process
	/// </summary>
	public static class ExeLauncher
	{
		/// <summary>
		/// Launch a program
		/// </summary>
		/// <param name="exe">Executable</param>
		/// <param name="arguments">Optional arguments</param>
		public static Process LaunchAbsolutePath (string exe, string arguments)
		{
			if (File.Exists (exe))
			{
				Process process = new Process ();
				process.StartInfo = new ProcessStartInfo(exe, arguments);
				// Mono cannot shell-open a document, so off Windows a file that is not a program goes
				// to the desktop's opener.
				if (Environment.OSVersion.Platform == PlatformID.Unix && !exe.EndsWith(".exe", StringComparison.OrdinalIgnoreCase))
					process.StartInfo = new ProcessStartInfo("xdg-open", "\"" + exe + "\"") { UseShellExecute = false };
				process.Start();
				return process;
			}

			// If the executable is missing, try a shortcut of the same name beside it, so
			// C:\a\tool.exe becomes C:\a\tool.lnk.
			if (File.Exists (ToLink (exe)))
			{
				// The recursion stops at once because the .lnk exists and takes the first branch.
				return LaunchAbsolutePath (ToLink (exe), arguments);
			}

			throw new FileNotFoundException (exe, exe);
		}

		/// <summary>
		/// Path to Exe relative to assembly path 
		/// </summary>
		/// <param name="exe">Executable</param>
		/// <param name="arguments">Optional arguments</param>
		public static Process LaunchRelativePath (string exe, string arguments)
		{
			// Expand relative path
			string directoryName = Path.GetDirectoryName (Assembly.GetEntryAssembly ().Location);
			string absolutePath = Path.Combine (directoryName, exe);
			return LaunchAbsolutePath (absolutePath, arguments);
		}

		/// <summary>
		/// Convert exe to lnk
		/// </summary>
		/// <param name="exe">Exe file name</param>
		private static string ToLink (string exe)
		{
			FileInfo fi = new FileInfo (exe);
			if (fi.Directory != null)
			{
				return Path.Combine (fi.Directory.FullName, Path.GetFileNameWithoutExtension(exe)) + ".lnk";
			}
			return string.Empty;
		}

		/// <summary>
		/// If not running, launch Prgoram
		/// exe
		/// </summary>
		/// <param name="exe">Exe file name</param>
		/// <param name="arguments">Optional arguments</param>
		public static void LaunchIfNotRunning (string exe, string arguments)
		{
			bool done = false;

			// Loops until the program is launched or the user cancels; Retry checks the process
			// list again.
			while (!done)
			{
				// Discover if program is already running
				Process[] ps = Process.GetProcessesByName (Path.GetFileNameWithoutExtension(exe));

				if (ps.Length > 0)
				{
					DialogResult result = MessageBox.Show (
						// i18n: programrunning
						Resources.ProgramRunning,
						// i18n: programname
						Resources.ProgramName,
						MessageBoxButtons.RetryCancel,
						MessageBoxIcon.Asterisk,
						MessageBoxDefaultButton.Button2);
					if (result == DialogResult.Cancel)
					{
						done = true;
					}
				}
				else
				{
					LaunchRelativePath (exe, arguments);
					done = true;
				}
			} // End: while (!done);
		}
	}
}
