/*
 * Checks one feature out through GateKeeperMain and checks it back in on dispose. The constructor
 * copies the license string, version and feature name from native character pointers. Startup
 * builds and initializes a floating or node-locked gatekeeper, checks the feature out and attaches
 * an EventListener for server events. Dispose checks the feature back in only if checkout
 * succeeded, then disposes the gatekeeper, so Startup must run first for Dispose to have anything
 * to release.
 */
using System;
using Rentevan.Common.GateKeeper;
using Rentevan.Common.GateKeeper.Enums;
using System.Windows.Forms;

namespace FlexNetSecurity
{
    public class CFlexNetSecurity : IDisposable
    {
        private GateKeeperMain pGateKeeper;

        private string elicense;
        private string FEATURE_VERSION;
        private string FEATURE_NAME;
        private int programNumber;


        private bool checkedOut;
        private EventListener listener;

        /// <summary>
        /// Each pointer is read as a null-terminated string and copied, so every pointer must
        /// reference a terminated buffer, but the caller's buffers need not outlive this object.
        /// </summary>
        public unsafe CFlexNetSecurity(int programNumber, char* license, char* version, char* feature)
        {
            this.programNumber = programNumber;
            elicense = new string(license);
            FEATURE_VERSION = new string(version);
            FEATURE_NAME = new string(feature);
        }

        /// <summary>
        /// Checks in only after a successful checkout, yet still disposes a gatekeeper left by a
        /// failed one; if Startup never created a gatekeeper, nothing happens.
        /// </summary>
        private void ReleaseLicense()
        {
            if (checkedOut)
                pGateKeeper.CheckInLicense(FEATURE_NAME);
            var gateKeeper = pGateKeeper;
            if (gateKeeper != null)
                gateKeeper.Dispose();
        }

        public bool Startup(bool bFloat, bool bFirst)
        {
            // An empty license skips gatekeeper creation entirely, so a later Dispose has nothing
            // to release.
            if (elicense.Length == 0)
            {
                checkedOut = false;
                return false;
            }
            if (bFloat)
            {
                CheckLicenseValidName();
                pGateKeeper = new GateKeeperMain(ENLicenseType.Floating, elicense);
            }else{
                pGateKeeper = new GateKeeperMain(ENLicenseType.NodeLocked, elicense);
            }
            pGateKeeper.Initialize();
            pGateKeeper.FLEX_ClearCache = true;
            var eventListener = new EventListener();
            listener = eventListener;
            // The handler field is given the listener's own method, which is then registered with
            // the server connection below.
            listener.gateHandler = eventListener.GateKeeperEvent;
            try
            {
                pGateKeeper.CheckOutLicense(FEATURE_NAME, FEATURE_VERSION);
                pGateKeeper.ConnectLicenseServerListener(listener.gateHandler);
                // Set only after both checkout and listener hookup succeed; an exception from
                // either leaves it false, so ReleaseLicense will not check in.
                checkedOut = true;
                return true;
            }
            catch (Exception obj)
            {
                // When bFirst is true a failure returns false without showing the message box.
                if (!bFirst)
                {
                    string str;
                    if (bFloat)
                        str = "Floating";
                    else
                        str = "Node locked";
                    var showStr = "eLicense checkout failed \n \n" + obj.Message + "\n\nDetails: " + FEATURE_NAME + " v" + FEATURE_VERSION + "(" + str + " license)";
                    MessageBox.Show(showStr, "eLicense message");
                }
                checkedOut = false;
            }
            return false;
        }

        private void CheckLicenseValidName()
        {
            if (!elicense.StartsWith("@"))
            {
                elicense = "@" + elicense;
                return;
            }
            var num = elicense.LastIndexOf("@");
            if (num <= 0)
                return;
            elicense = elicense.Substring(num);
        }

        /// <summary>
        /// Only the explicit Dispose path releases the license; with e false nothing is done.
        /// </summary>
        protected virtual void Dispose(bool e)
        {
            if (e)
                ReleaseLicense();
        }

        public void Dispose()
        {
            Dispose(true);
            GC.SuppressFinalize(this);
        }
    }
}
