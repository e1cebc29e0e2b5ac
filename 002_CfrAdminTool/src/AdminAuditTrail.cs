/*
 * Records group membership changes by the current Windows user as success-audit entries in the
 * Windows event log, under a source that CreateSource registers if absent.
 */
using System.Diagnostics;
using System.Globalization;
using System.Security;
using System.Windows.Forms;

namespace CfrAdminTool {
  static class AdminAuditTrail {

    const string source = "AdminTool";

    static internal void CreateSource () {
      // Checking or creating a source can need administrator rights, so a SecurityException is
      // swallowed and startup continues.
      try {
        if (!EventLog.SourceExists (source)) {
          EventLog.CreateEventSource (source, "DALNOVOSecurity");
        }
      } catch (SecurityException) {
        // we may not have permission to create a source
      }
    }
    
    static internal void AddUserToGroup (string userName, string groupName) {
      // Produces text such as "X has added Y to the Z group", where X is the logged-on user.
      WriteLogEntry (string.Format(CultureInfo.CurrentCulture, "{0} has added {1} to the {2} group",
                                   SystemInformation.UserName, userName, groupName),
                     EventLogEntryType.SuccessAudit);
    }
    
    static internal void RemoveUserFromGroup (string userName, string groupName) {
      WriteLogEntry (string.Format(CultureInfo.CurrentCulture, "{0} has removed {1} from the {2} group",
                                   SystemInformation.UserName, userName, groupName),
                     EventLogEntryType.SuccessAudit);
    }
    
    /// <summary>
    /// Each call opens, writes and closes its own EventLog.
    /// </summary>
    static void WriteLogEntry (string entry, EventLogEntryType type) {
      EventLog log = new EventLog ();
      log.Source = source;
      log.WriteEntry (entry, type);
      log.Close ();
    }
  }
}
