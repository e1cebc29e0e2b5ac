/*
 * Starts an external program or document by path, and falls back to a shortcut with the same base
 * name when the file is missing. Relative paths are resolved against the entry assembly's folder.
 * LaunchIfNotRunning puts a Retry/Cancel prompt in front of the launch for as long as a process
 * with the program's name is running.
 */
using System;
using System.Diagnostics;
using System.IO;
using System.Reflection;
using System.Windows.Forms;

namespace Reporting
{
	public static class ExeLauncher
	{
		public static Process LaunchAbsolutePath(string exe, string arguments)
		{
			if (File.Exists(exe))
			{
				Process process = new Process();
				process.StartInfo = new ProcessStartInfo(exe, arguments);
				// Mono cannot shell-open a document, so off Windows a file that is not a program goes
				// to the desktop's opener.
				if (Environment.OSVersion.Platform == PlatformID.Unix && !exe.EndsWith(".exe", StringComparison.OrdinalIgnoreCase))
					process.StartInfo = new ProcessStartInfo("xdg-open", "\"" + exe + "\"") { UseShellExecute = false };
				process.Start();
				return process;
			}
			// The fallback shortcut sits in the same folder as the missing file, e.g.
			// C:\apps\Viewer.exe becomes C:\apps\Viewer.lnk, and the recursive call starts it.
			// ToLink returns an empty string when the path has no directory, so File.Exists
			// reports false and the exception below follows.
			if (File.Exists(ExeLauncher.ToLink(exe)))
			{
				return ExeLauncher.LaunchAbsolutePath(ExeLauncher.ToLink(exe), arguments);
			}
			throw new FileNotFoundException(exe, exe);
		}

		public static Process LaunchRelativePath(string exe, string arguments)
		{
			string directoryName = Path.GetDirectoryName(Assembly.GetEntryAssembly().Location);
			// Path.Combine returns exe unchanged when exe is already rooted, so absolute paths
			// pass straight through.
			string absolutePath = Path.Combine(directoryName, exe);
			return ExeLauncher.LaunchAbsolutePath(absolutePath, arguments);
		}

		private static string ToLink(string exe)
		{
			FileInfo fileInfo = new FileInfo(exe);
			if (fileInfo.Directory != null)
			{
				return Path.Combine(fileInfo.Directory.FullName, Path.GetFileNameWithoutExtension(exe)) + ".lnk";
			}
			return string.Empty;
		}

		public static void LaunchIfNotRunning(string exe, string arguments)
		{
			bool done = false;
			while (!done)
			{
				// Processes are matched by file name without its extension, so Viewer.exe is
				// looked up as Viewer.
				Process[] processesByName = Process.GetProcessesByName(Path.GetFileNameWithoutExtension(exe));
				if (processesByName.Length > 0)
				{
					// For RetryCancel, Button2 is Cancel, so pressing Enter gives up without
					// launching, and Retry checks the process list again.
					DialogResult dialogResult = MessageBox.Show(Properties.Resources.ProgramRunning, Properties.Resources.ProgramName, MessageBoxButtons.RetryCancel, MessageBoxIcon.Asterisk, MessageBoxDefaultButton.Button2);
					if (dialogResult == DialogResult.Cancel)
					{
						done = true;
					}
				}
				else
				{
					ExeLauncher.LaunchRelativePath(exe, arguments);
					done = true;
				}
			}
		}
	}
}
