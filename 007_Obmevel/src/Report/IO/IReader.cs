/*
 * Declares loading a report from a file name, a stream or a text reader.
 */
namespace Obmevel.Report.IO
{
 #region Using directives

 using System.IO;
 #endregion

 public interface IReader
 {
  IReport Report { get; set; }
        
  void Read(string fileName);
  void Read(Stream stream);
  void Read(TextReader reader);
 }
}
