/*
 * Checks that AdminAuditTrail.AddUserToGroup writes one SuccessAudit entry from the source
 * AdminTool to the DALNOVOSecurity event log, naming the added user and the group.
 */
using System;
using System.Diagnostics;
using System.Linq;
using Xunit;

namespace CfrAdminTool.Tests
{
    public class AdminAuditTrailTests
    {
        [Fact]
        public void AddingAUserWritesASuccessAuditToTheAdminLog()
        {
            // Mono keeps entries only with MONO_EVENTLOG_TYPE=local:<folder>, as .ci/run sets it.
            Assert.StartsWith("local:", Environment.GetEnvironmentVariable("MONO_EVENTLOG_TYPE") ?? "local:");
            // A new GUID in the name keeps Single from matching entries left by earlier runs, and
            // Single fails if it finds no match or several.
            string user = "user" + Guid.NewGuid().ToString("N");
            AdminAuditTrail.CreateSource();
            AdminAuditTrail.AddUserToGroup(user, "Approvers");

            using (var log = new EventLog("DALNOVOSecurity"))
            {
                var entry = log.Entries.Cast<EventLogEntry>().Single(e => e.Message.Contains(user));
                Assert.Equal("AdminTool", entry.Source);
                Assert.Equal(EventLogEntryType.SuccessAudit, entry.EntryType);
                Assert.EndsWith("has added " + user + " to the Approvers group", entry.Message);
            }
        }
    }
}
