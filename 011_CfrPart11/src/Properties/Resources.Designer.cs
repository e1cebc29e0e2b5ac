namespace CfrPart11.Properties {
    using System;
    using System.Globalization;
    using System.Resources;

    /// <summary>
    /// A strongly-typed resource class, for looking up localized strings, etc.
    /// </summary>
    internal class Resources {

        private static ResourceManager resourceMan;

        private static CultureInfo resourceCulture;

        internal Resources() {
        }

        /// <summary>
        /// Returns the cached ResourceManager instance used by this class.
        /// </summary>
        internal static ResourceManager ResourceManager {
            get {
                if (object.ReferenceEquals(resourceMan, null)) {
                    resourceMan = new ResourceManager("CfrPart11.Properties.Resources", typeof(Resources).Assembly);
                }
                return resourceMan;
            }
        }

        /// <summary>
        /// Overrides the current thread's CurrentUICulture property for all
        /// resource lookups using this strongly typed resource class.
        /// </summary>
        internal static CultureInfo Culture {
            get { return resourceCulture; }
            set { resourceCulture = value; }
        }

        /// <summary>
        /// Looks up a localized string similar to Approved.
        /// </summary>
        internal static string ApprovalValue {
            get { return ResourceManager.GetString("ApprovalValue", resourceCulture); }
        }

        /// <summary>
        /// Looks up a localized string similar to The audit file {0} is damaged or has been changed outside the program..
        /// </summary>
        internal static string AuditFileError {
            get { return ResourceManager.GetString("AuditFileError", resourceCulture); }
        }

        /// <summary>
        /// Looks up a localized string similar to Lane {0}, Band {1}.
        /// </summary>
        internal static string BandFormat {
            get { return ResourceManager.GetString("BandFormat", resourceCulture); }
        }

        /// <summary>
        /// Looks up a localized string similar to Band Table.
        /// </summary>
        internal static string BandTableTitle {
            get { return ResourceManager.GetString("BandTableTitle", resourceCulture); }
        }

        /// <summary>
        /// Looks up a localized string similar to The list cannot be printed: {0}.
        /// </summary>
        internal static string CannotPrint {
            get { return ResourceManager.GetString("CannotPrint", resourceCulture); }
        }

        /// <summary>
        /// Looks up a localized string similar to ({0}, {1}).
        /// </summary>
        internal static string CoordFormat {
            get { return ResourceManager.GetString("CoordFormat", resourceCulture); }
        }

        /// <summary>
        /// Looks up a localized string similar to Deconvolution Table.
        /// </summary>
        internal static string DeconvTableTitle {
            get { return ResourceManager.GetString("DeconvTableTitle", resourceCulture); }
        }

        /// <summary>
        /// Looks up a localized string similar to Experiments - {0} ({1}).
        /// </summary>
        internal static string ExperimentFormTitle {
            get { return ResourceManager.GetString("ExperimentFormTitle", resourceCulture); }
        }

        /// <summary>
        /// Looks up a localized string similar to 1.
        /// </summary>
        internal static string FirstPage {
            get { return ResourceManager.GetString("FirstPage", resourceCulture); }
        }

        /// <summary>
        /// Looks up a localized string similar to Fit Page.
        /// </summary>
        internal static string FitPage {
            get { return ResourceManager.GetString("FitPage", resourceCulture); }
        }

        /// <summary>
        /// Looks up a localized string similar to Gel Audit Report: {0}.
        /// </summary>
        internal static string GelAuditReportTitle {
            get { return ResourceManager.GetString("GelAuditReportTitle", resourceCulture); }
        }

        /// <summary>
        /// Looks up a localized string similar to Gel Audit Report: {0}.
        /// </summary>
        internal static string GelAuditReportTitleForDS {
            get { return ResourceManager.GetString("GelAuditReportTitleForDS", resourceCulture); }
        }

        /// <summary>
        /// Looks up a localized string similar to History of {0}.
        /// </summary>
        internal static string HistoryFormTitle {
            get { return ResourceManager.GetString("HistoryFormTitle", resourceCulture); }
        }

        /// <summary>
        /// Looks up a localized string similar to Lane Audit Report: {0} - Lane {1}.
        /// </summary>
        internal static string LaneAuditReportTitle {
            get { return ResourceManager.GetString("LaneAuditReportTitle", resourceCulture); }
        }

        /// <summary>
        /// Looks up a localized string similar to Lane Audit Report: {0} - Lane {1}.
        /// </summary>
        internal static string LaneAuditReportTitleForDS {
            get { return ResourceManager.GetString("LaneAuditReportTitleForDS", resourceCulture); }
        }

        /// <summary>
        /// Looks up a localized string similar to The user name or password is incorrect..
        /// </summary>
        internal static string LoginFailed {
            get { return ResourceManager.GetString("LoginFailed", resourceCulture); }
        }

        /// <summary>
        /// Looks up a localized string similar to {0} to {1}.
        /// </summary>
        internal static string ManualBackgroundPoint {
            get { return ResourceManager.GetString("ManualBackgroundPoint", resourceCulture); }
        }

        /// <summary>
        /// Looks up a localized string similar to You do not have the privileges to use this program..
        /// </summary>
        internal static string NoPrivileges {
            get { return ResourceManager.GetString("NoPrivileges", resourceCulture); }
        }

        /// <summary>
        /// Looks up a localized string similar to No storage folder has been set..
        /// </summary>
        internal static string NoStorageDirectorySet {
            get { return ResourceManager.GetString("NoStorageDirectorySet", resourceCulture); }
        }

        /// <summary>
        /// Looks up a localized string similar to The report was created but could not be opened. Please check that a PDF viewer is installed..
        /// </summary>
        internal static string PDFCannotOpen {
            get { return ResourceManager.GetString("PDFCannotOpen", resourceCulture); }
        }

        /// <summary>
        /// Looks up a localized string similar to CFR Part 11 Experiment Store.
        /// </summary>
        internal static string ProgramName {
            get { return ResourceManager.GetString("ProgramName", resourceCulture); }
        }

        /// <summary>
        /// Looks up a localized string similar to The program is already running..
        /// </summary>
        internal static string ProgramRunning {
            get { return ResourceManager.GetString("ProgramRunning", resourceCulture); }
        }

        /// <summary>
        /// Looks up a localized string similar to Left {0}, Right {1}, Top {2}, Bottom {3}.
        /// </summary>
        internal static string RectangleFormat {
            get { return ResourceManager.GetString("RectangleFormat", resourceCulture); }
        }

        /// <summary>
        /// Looks up a localized string similar to Reference Lane Audit Report: {0} - {1}.
        /// </summary>
        internal static string RefLaneAuditReportTitle {
            get { return ResourceManager.GetString("RefLaneAuditReportTitle", resourceCulture); }
        }

        /// <summary>
        /// Looks up a localized string similar to Created: {0} {1} ({2}).
        /// </summary>
        internal static string ReportDate {
            get { return ResourceManager.GetString("ReportDate", resourceCulture); }
        }

        /// <summary>
        /// Looks up a localized string similar to Page {0} of {1}.
        /// </summary>
        internal static string ReportNumbering {
            get { return ResourceManager.GetString("ReportNumbering", resourceCulture); }
        }

        /// <summary>
        /// Looks up a localized string similar to {0} version {1}.
        /// </summary>
        internal static string ReportVersionFormat {
            get { return ResourceManager.GetString("ReportVersionFormat", resourceCulture); }
        }

        /// <summary>
        /// Looks up a localized string similar to Version {0}.
        /// </summary>
        internal static string VersionLabelFormat {
            get { return ResourceManager.GetString("VersionLabelFormat", resourceCulture); }
        }

        /// <summary>
        /// Looks up a localized string similar to The user name is not the name of the signed-in user..
        /// </summary>
        internal static string WrongUser {
            get { return ResourceManager.GetString("WrongUser", resourceCulture); }
        }
    }
}
