/*
 * Holds document metadata read by Document's core and custom property builders. A string field
 * left null or empty is omitted from the output, Created is always written, and Modified is
 * written only when it is later than Created.
 */
using System;
using System.Collections.Generic;

namespace Obmevel.XPS
{
	internal class Info
	{
		private string _category;
		private string _creator;
		private string _title;
		private string _subject;
		private string _description;
		private string _keywords;
		private string _language;
		private string _content;
		private string _status;
		private string _version;
		private string _identifier;
		private DateTime _created;
		private DateTime _modified;
		private Dictionary<string, string> _properties;

		/// <summary>
		/// Both dates default to construction time, taken from two separate reads of the clock.
		/// </summary>
		public Info()
		{
			_created = DateTime.Now;
			_modified = DateTime.Now;
			_properties = new Dictionary<string, string>(10);
		}

		public string Category
		{
			get { return _category; }
			set { _category = value; }
		}

		public string Creator
		{
			get { return _creator; }
			set { _creator = value; }
		}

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

		public string Description
		{
			get { return _description; }
			set { _description = value; }
		}

		public string Keywords
		{
			get { return _keywords; }
			set { _keywords = value; }
		}

		public string Language
		{
			get { return _language; }
			set { _language = value; }
		}

		public string Content
		{
			get { return _content; }
			set { _content = value; }
		}

		public string Status
		{
			get { return _status; }
			set { _status = value; }
		}

		public string Version
		{
			get { return _version; }
			set { _version = value; }
		}

		public string Identifier
		{
			get { return _identifier; }
			set { _identifier = value; }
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

		/// <summary>
		/// Returns the live dictionary, so callers can change entries without going through
		/// AddProperty.
		/// </summary>
		public Dictionary<string, string> Properties
		{
			get { return _properties; }
		}

		/// <summary>
		/// Dictionary.Add throws ArgumentException for a name that is already present and
		/// ArgumentNullException for a null name.
		/// </summary>
		public void AddProperty(string name, string value)
		{
			_properties.Add(name, value);
		}
	}
}
