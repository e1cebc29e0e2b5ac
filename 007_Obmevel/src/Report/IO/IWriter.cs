/*
 * Declares saving the assigned Report to a file name, a stream or a text writer.
 */
namespace Obmevel.Report.IO
{
 #region Using directives

 using System.IO;
 #endregion

 public interface IWriter
 {
  IReport Report { get; set; }
        
  void Write(string fileName);
  void Write(Stream stream);
  void Write(TextWriter writer);
 }
}
