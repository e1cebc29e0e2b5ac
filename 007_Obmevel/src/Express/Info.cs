/*
 * Holds the document-level metadata of a report: descriptive strings, creation and modification
 * times, and a map of named custom properties. Page.Publish reads these values into the PDF or XPS
 * document it generates. It chooses the author or creator field from the format preferences.
 */
using System;
using System.Collections.Generic;

namespace Obmevel.Express
{
	internal class Info : IInfo
	{
		private string _title;
		private string _subject;
		private string _author;
		private string _manager;
		private string _company;
		private string _copyright;
		private string _category;
		private string _keywords;
		private string _comments;
		private string _creator;

		private DateTime _created;
		private DateTime _modified;

		private Dictionary<string, string> _properties;

		//-------------------------------------------------

		public Info()
		{
			// Both timestamps default to the local time when the object is built, so output
			// carries that moment unless they are reassigned.
			_created        = DateTime.Now;
			_modified       = DateTime.Now;
			
			_properties     = new Dictionary<string, string>();
		}

		//-------------------------------------------------

		public string Title
		{
			get { return _title; }

			set { _title = value; }
		}

		public string Subject
		{
			get { return _subject; }

			set { _subject = value; }
		}

		public string Author
		{
			get { return _author; }

			set { _author = value; }
		}

		public string Manager
		{
			get { return _manager; }

			set { _manager = value; }
		}

		public string Company
		{
			get { return _company; }

			set { _company = value; }
		}

		public string Copyright
		{
			get { return _copyright; }

			set { _copyright = value; }
		}

		public string Category
		{
			get { return _category; }

			set { _category = value; }
		}

		public string Keywords
		{
			get { return _keywords; }

			set { _keywords = value; }
		}

		public string Comments
		{
			get { return _comments; }

			set { _comments = value; }
		}

		public string Creator
		{
			get { return _creator; }

			set { _creator = value; }
		}

		public DateTime Created
		{
			get { return _created; }

			set { _created = value; }
		}

		public DateTime Modified
		{
			get { return _modified; }

			set { _modified = value; }
		}

		public Dictionary<string, string> Properties
		{
			// Returns the live dictionary rather than a copy; Page.Publish casts the report info
			// to this class to enumerate it.
			get { return _properties; }
		}

		//-------------------------------------------------

		public void AddProperty(string name, string value)
		{
			if (name == null) {
				throw new ArgumentNullException("name");
			}
			if (value == null) {
				throw new ArgumentNullException("value");
			}

			// An existing name has its value replaced, so adding the same name twice keeps only
			// the last value.
			if (!_properties.ContainsKey(name)) {
				_properties.Add(name, value);
			} else {
				_properties[name] = value;
			}
		}

	}
}
