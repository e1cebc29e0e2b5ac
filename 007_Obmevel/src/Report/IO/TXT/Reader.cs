/*
 * Loads plain text into a report. Each input line becomes its own paragraph, with the default
 * style and the configured text pattern, in the report's last section or a newly created one. The
 * file and stream overloads only choose the encoding and delegate.
 */
using System.IO;

using Obmevel.Collections;
using Obmevel.Report.Section;
using Obmevel.Report.Text;
using Obmevel.Report.Text.Atoms;

namespace Obmevel.Report.IO.TXT {
	public class Reader : IReader {
		private IReport _report;

		public Reader() {
			_report = null;
		}
		
		public IReport Report {
			get {
				return _report;
			}
			set {
				_report = value;
			}
		}
		
		public void Read(string fileName) {
			StreamReader reader = null;
			
			if (_report.Preferences.TXT.Encoding != null) {
				reader = new StreamReader(fileName, _report.Preferences.TXT.Encoding);
			} else {
				reader = new StreamReader(fileName);
			}
			
			Read(reader);
			reader.Close();
		}
		
		public void Read(Stream stream) {
			StreamReader reader = null;
			
			if (_report.Preferences.TXT.Encoding != null) {
				reader = new StreamReader(stream, _report.Preferences.TXT.Encoding);
			} else {
				reader = new StreamReader(stream);
			}
			
			Read(reader);
			// Closing the StreamReader also closes the caller's stream.
			reader.Close();
		}
		
		public void Read(System.IO.TextReader reader) {
			ISection section = null;
			int ns = _report.Sections.Size;
			
			if (ns == 0) {
				section = _report.AddSection();
			} else {
				section = _report.Sections[ns - 1];
			}
			
			string line = reader.ReadLine();
			ITextPattern pattern = _report.Preferences.TXT.TextPattern;
			
			while (line != null) {
				IText text = section.AddText();
				
				// The default style is set before the pattern so the pattern can override it;
				// empty lines still yield an empty paragraph.
				text.Style = Text.Text.DefaultStyle;
				pattern.Apply(text);
				text.AddContent(line);
				text.AddEOP();
				
				line = reader.ReadLine();
			}
		}
	}
	
}
