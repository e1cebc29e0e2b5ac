/*
 * Runs the application as a single instance across sessions: a named global mutex that every
 * account may fully control is waited on for up to five seconds, and a copy that cannot get it
 * exits silently. The holder then shows a disclaimer unless the current user's registry value
 * turns it off. On acceptance it prepares the audit trail and loops through Windows logon. A valid
 * token from a non-restricted account opens the experiment form, and logon, failed logon, refused
 * privilege and logoff are each recorded in the audit trail.
 */
using System;
using System.IO;
using System.Security.AccessControl;
using System.Security.Principal;
using System.Security.Permissions;
using System.Threading;
using System.Windows.Forms;

using CfrPart11.Properties;

using Microsoft.Win32;
using WindowsSecurity;

namespace CfrPart11
{
	public sealed class Program
	{
		const string mutex_id = "Global\\{7593000C-F76A-42d2-B09F-A007F1541FA1}";
	
		Program ()
		{
		}

		[STAThread]
		static void Main()
		{
			using (Mutex app_mutex = new Mutex(false, mutex_id))
			{ 
				// Granting the world SID full control lets instances started by other accounts
				// open and wait on the same mutex.
				MutexAccessRule rule		= new MutexAccessRule(new SecurityIdentifier(WellKnownSidType.WorldSid, null), MutexRights.FullControl, AccessControlType.Allow ); 
				MutexSecurity	 mSec	= new MutexSecurity();  
				mSec.AddAccessRule(rule); 
				// Mono has no mutex ACLs (and shares no Global\ mutex between processes).
				try { app_mutex.SetAccessControl(mSec); } catch (PlatformNotSupportedException) { }

				bool mutexAvailable = false; 

				try
				{
					try
					{ 
						// The five second wait lets a copy that is exiting release the mutex
						// first; on timeout this copy ends without any message.
						mutexAvailable = app_mutex.WaitOne(5000, false); 
						if (!mutexAvailable) 
						{
							return;
						}
					} 
					catch (AbandonedMutexException)
					{
					}

					Application.EnableVisualStyles();
					Application.SetCompatibleTextRenderingDefault(false);

					try
					{
						RegistryKey hk_lm = Microsoft.Win32.Registry.CurrentUser;
						RegistryKey iqtlk = hk_lm.OpenSubKey("Software\\CydaTra\\ImageQuant TL\\IQTLSecurITy\\v8.10");
						bool dontShowDlg = false;
						if (iqtlk != null)
						{
							// A missing value gives null, which Convert.ToBoolean turns into
							// false, so the disclaimer is then shown.
							dontShowDlg = Convert.ToBoolean(iqtlk.GetValue("DontShowDlg"));
						}
						DialogResult disclaimer_result = DialogResult.OK;
						if (!dontShowDlg)
						{
							LicenseForm licenseDlg = new LicenseForm();
							disclaimer_result = licenseDlg.ShowDialog();
						}

						if (disclaimer_result == DialogResult.OK)
						{
							SecurityAuditTrail.CreateSource();
							Logon ();
						}
					}
					catch (FileNotFoundException)
					{
						MessageBox.Show (
							// i18n: nostoragedirectoryset
							Resources.NoStorageDirectorySet,
							// i18n: programname
							Resources.ProgramName,
							MessageBoxButtons.OK,
							MessageBoxIcon.Error,
							MessageBoxDefaultButton.Button1);
					}
				}
				finally
				{
					// Release depends on mutexAvailable, which is set only when WaitOne returned
					// true.
					if (mutexAvailable)
					{
						app_mutex.ReleaseMutex(); 
					}
				}
			}
		}

		static void Logon ()
		{
			bool retry;

			// Loops until the dialog is closed without OK or a token is obtained; each rejected
			// password is logged and the dialog is shown again.
			do
			{
				LogonForm dlg = new LogonForm (SystemInformation.UserName, false);
				DialogResult result = dlg.ShowDialog ();
				if (result == DialogResult.OK)
				{
					Cursor.Current = Cursors.WaitCursor;
					IntPtr token = LogOnApi.ValidateLogOn (dlg.UserName, dlg.Password, dlg.Domain);
					Cursor.Current = Cursors.Default;
					if (token != IntPtr.Zero)
					{
						CheckPrivileges(token);
						retry = false;
					}
					else
					{
						MessageBox.Show (
							// i18n: loginfailed
							Resources.LoginFailed,
							// i18n: programname
							Resources.ProgramName,
							MessageBoxButtons.OK,
							MessageBoxIcon.Error,
							MessageBoxDefaultButton.Button1);
						retry = true;
						SecurityAuditTrail.LogOnFail (dlg.UserName);
					}
				}
				else
				{
					retry = false;
				}
			}
			while (retry);
		}

		static void CheckPrivileges (IntPtr token)
		{
			// Any user type other than Restricted may run the application.
			if (LogOnApi.GetUserType (token) != UserType.Restricted)
			{
				StartApplication (token);
			}
			else
			{
				MessageBox.Show (
					// i18n: noprivileges
					Resources.NoPrivileges,
					// i18n: programname
					Resources.ProgramName,
					MessageBoxButtons.OK,
					MessageBoxIcon.Error,
					MessageBoxDefaultButton.Button1);
				WindowsIdentity user = new WindowsIdentity (token);
				SecurityAuditTrail.PrivilegeFail (user.Name);
			}
		}

		static void StartApplication (IntPtr token)
		{
			WindowsIdentity user = new WindowsIdentity (token);
			try
			{
				SecurityAuditTrail.LogOn (user.Name);
				Application.Run (new ExperimentForm (user.Name, LogOnApi.GetUserType(token)));
			}

			catch (UnauthorizedAccessException ex)
			{
				MessageBox.Show (ex.Message, 
					// i18n: programname
					Resources.ProgramName,
					MessageBoxButtons.OK,
					MessageBoxIcon.Error,
					MessageBoxDefaultButton.Button1);
			}
			// Reached both after the main form closes and after an UnauthorizedAccessException is
			// shown, so the logoff is recorded in either case.
			SecurityAuditTrail.LogOff (user.Name);
		}
	}
}
