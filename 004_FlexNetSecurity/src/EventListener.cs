/*
 * Receives license server events from the gatekeeper and reacts only to a license expiry warning,
 * by sending message 2106 to the current process's main window through Module1.SendMessageA. The
 * gateHandler field also serves as the backing delegate that MyEvent and raise_MyEvent combine and
 * invoke.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;
using Rentevan.Common.GateKeeper.Enums;
using Rentevan.Common.GateKeeper.Events;


namespace FlexNetSecurity
{
    internal class EventListener : IDisposable
    {
        public GateKeeperEventHandler gateHandler;

        public EventListener() { }

        private void ReleaseResources() { }

        public void GateKeeperEvent(object sender, LicenseServerEventArgs e)
        {
            if (e.LicenseServerStatus == ENLicenseServerStatus.LicenseExpireWarning)
            {
                var currentProcess = Process.GetCurrentProcess();
                // MainWindowHandle is zero when the process has no main window; the send's return
                // value is not used.
                var handle = currentProcess.MainWindowHandle;
                var num = Module1.SendMessageA(handle.ToInt32(), 2106, 0, 0);
            }
        }

        /// <summary>
        /// Handlers added here are combined into the same field CFlexNetSecurity assigns directly,
        /// so they run alongside that handler.
        /// </summary>
        public event GateKeeperEventHandler MyEvent
        {
            add
            {
                gateHandler = (GateKeeperEventHandler)Delegate.Combine(gateHandler, value);
            }
            remove
            {
                gateHandler = (GateKeeperEventHandler)Delegate.Remove(gateHandler, value);
            }
        }

        public void raise_MyEvent(object sender, LicenseServerEventArgs e)
        {
            // Invokes every combined handler in turn; nothing happens while the field is null.
            if (gateHandler != null) gateHandler(sender, e);
        }


        protected virtual void Dispose(bool e)
        {
        }

        public void Dispose()
        {
            Dispose(true);
            GC.SuppressFinalize(this);
        }
    }
}
