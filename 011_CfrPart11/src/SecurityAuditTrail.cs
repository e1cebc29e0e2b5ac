/*
 * Writes user logon, password and privilege events to the Windows event log as success or failure
 * audit entries under one fixed source name. CreateSource registers that source in a custom log
 * when it is missing. A SecurityException from the check or the registration, raised without
 * sufficient rights, is swallowed.
 */
using System.Security;
using System.Diagnostics;

namespace CfrPart11
{
    internal static class SecurityAuditTrail
    {
        private const string source = "VersionControl";

        internal static void CreateSource()
        {
            try
            {
                if (!EventLog.SourceExists(source))
                {
                    //I don't know a way of getting teh log name depening on whether it is deployed or not (it is different)
                    //else I could unhard code the "IQTLSecurity"
                    EventLog.CreateEventSource(source, "IQTLSecurity");
                }
            }
            catch (SecurityException)
            {
            }
        }

        internal static void LogOn(string userName)
        {
            // Each message is the user name followed by fixed text, for example "operator has
            // logged on sucessfully".
            WriteLogEntry(userName + " has logged on sucessfully", EventLogEntryType.SuccessAudit);
        }

        internal static void LogOnFail(string userName)
        {
            WriteLogEntry(userName + " has failed to logon", EventLogEntryType.FailureAudit);
        }

        internal static void PasswordOk(string userName)
        {
            WriteLogEntry(userName + " has entered password correctly", EventLogEntryType.SuccessAudit);
        }

        internal static void PasswordFail(string userName)
        {
            WriteLogEntry(userName + " has failed to enter password correctly", EventLogEntryType.FailureAudit);
        }

        internal static void PrivilegeFail(string userName)
        {
            WriteLogEntry(userName + " has no privileges for action", EventLogEntryType.FailureAudit);
        }

        internal static void LogOff(string userName)
        {
            WriteLogEntry(userName + " has logged off", EventLogEntryType.SuccessAudit);
        }

        private static void WriteLogEntry(string entry, EventLogEntryType type)
        {
            // A new EventLog is created and closed for each entry, so the calls share no log
            // object between them.
            EventLog log = new EventLog();
            log.Source = source;
            log.WriteEntry(entry, type);
            log.Close();
        }

    }
}
