/*
 * Turns a report object model into a Visual Basic script that rebuilds it: Write keeps the target
 * TextWriter, SaveReport emits info, preferences, attachments, shared resources, bookmarks and
 * then the section tree, and Flush runs last. Symbol and ContentSymbol name the script variables;
 * a ContentSymbol holds per-kind child counters whose ids grow as children are visited.
 */
#region Using directives

using System.Collections.Generic;
using System.Drawing.Imaging;
using System.IO;
using Obmevel.Graphics;
using Obmevel.Report;
using Obmevel.Report.Attachments;
using Obmevel.Report.Bookmarks;
using Obmevel.Report.Collectors;
using Obmevel.Report.Index;
using Obmevel.Report.Preferences.PDF;
using Obmevel.Report.Preferences.Printing;
using Obmevel.Report.QuickText;
using Obmevel.Report.Section;
using Obmevel.Report.Segment;
using Obmevel.Report.Shapes;
using Obmevel.Report.TOC;
using Obmevel.Report.Text;
using Obmevel.Utils;

#endregion

namespace Obmevel.Report.IO.VB
{
	internal partial class Writer : Visitor
	{
		private Report _report;

		private TextWriter _writer;
		private Section.Section _section;
		private GeneralCollector _gc;
		private int[] _indexes;
		private Stack<Symbol> _symbols;

		public Writer(Report report)
		{
			_report = report;
		}

		public void Write(TextWriter writer)
		{
			_writer = writer;
			SaveReport();
			_writer.Flush();
		}

		private void SaveReport()
		{
			_writer.WriteLine("Dim report As Obmevel.Report.Report = New Obmevel.Report.Report()");
			SaveInfo();
			SavePreferences();
			SaveAttachments();

			SaveResources();
			SaveBookmarks();
			SaveSections();
		}

		#region Inner classes

		private class Symbol
		{
			protected string _name;
			protected int _id;

			public Symbol(string name, int id)
			{
				_name = name;
				_id = id;
			}

			public string Name
			{
				get { return _name; }
			}

			public int Id
			{
				get { return _id; }
				set { _id = value; }
			}

			/// <summary>
			/// An id of -1 marks an unnumbered child, so no suffix is added; otherwise the id is
			/// appended, e.g. section with 2 gives section2.
			/// </summary>
			public string FullName()
			{
				if (_id == -1)
					return _name;
				return _name + _id;
			}
		}

		private class ContentSymbol : Symbol
		{
			private Symbol[] _content;

			public ContentSymbol(string name, int id, Symbol[] content)
				: base(name, id)
			{
				_content = content;
			}

			public Symbol[] Content
			{
				get { return _content; }
			}
		}

		#endregion
	}
}
