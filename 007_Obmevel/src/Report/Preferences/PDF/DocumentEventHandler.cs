/*
 * Declares an internal callback that receives an Obmevel.PDF Document and returns a string.
 */
namespace Obmevel.Report.Preferences.PDF
{
 #region Using directives

 using Obmevel.PDF;
 #endregion

 internal delegate string DocumentEventHandler(Document document);
}
