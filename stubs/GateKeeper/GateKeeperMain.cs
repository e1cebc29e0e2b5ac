// STAND-IN: the FlexNet licence client and server (GateKeeperMain and its enums and events) can't be
// had. This replacement holds only the members 004_FlexNetSecurity calls, and its check-out always
// refuses, so the licence check stays in force.
using System;

namespace Rentevan.Common.GateKeeper.Enums
{
    public enum ENLicenseType { NodeLocked, Floating }

    public enum ENLicenseServerStatus { Connected, Disconnected, LicenseExpireWarning, LicenseExpired }
}

namespace Rentevan.Common.GateKeeper.Events
{
    using Rentevan.Common.GateKeeper.Enums;

    public class LicenseServerEventArgs : EventArgs
    {
        public LicenseServerEventArgs(ENLicenseServerStatus status) { LicenseServerStatus = status; }

        public ENLicenseServerStatus LicenseServerStatus { get; }
    }

    public delegate void GateKeeperEventHandler(object sender, LicenseServerEventArgs e);
}

namespace Rentevan.Common.GateKeeper
{
    using Rentevan.Common.GateKeeper.Enums;
    using Rentevan.Common.GateKeeper.Events;

    public class GateKeeperMain : IDisposable
    {
        readonly ENLicenseType licenseType;
        readonly string licenseSource;

        public GateKeeperMain(ENLicenseType licenseType, string licenseSource)
        {
            this.licenseType = licenseType;
            this.licenseSource = licenseSource;
        }

        public bool FLEX_ClearCache { get; set; }

        public void Initialize() { }

        /// <summary>No licence server can be reached, so every check-out is refused.</summary>
        public void CheckOutLicense(string feature, string version)
        {
            throw new InvalidOperationException(string.Format(
                "No licence server answers for {0} (source {1}): feature {2} v{3} was not checked out.",
                licenseType, licenseSource, feature, version));
        }

        public void CheckInLicense(string feature)
        {
            throw new InvalidOperationException("Feature " + feature + " is not checked out.");
        }

        public void ConnectLicenseServerListener(GateKeeperEventHandler handler) { }

        public void Dispose() { }
    }
}
