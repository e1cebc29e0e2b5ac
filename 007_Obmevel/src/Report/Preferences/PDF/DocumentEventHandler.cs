namespace Obmevel.Report.Preferences.PDF
{
 #region Using directives

 using Obmevel.PDF;
 #endregion

 /// <summary>
 /// Called with a PDF document; returns a string.
 /// </summary>
 public delegate string DocumentEventHandler(Document document);
}
