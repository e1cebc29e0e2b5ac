using System;
using System.Collections.Generic;

namespace Obmevel.Report
{
	/// <summary>
	/// Information about report.
	/// </summary>
	internal class Info
		:
			IInfo
	{
		/**
		 * @private
		 */
		private string								_title;
		private string								_subject;
		private string								_author;
		private string								_manager;
		private string								_company;
		private string								_copyright;
		private string								_category;
		private string								_keywords;
		private string								_comments;
		private string								_creator;
		private DateTime							_created;
		private DateTime							_modified;
		private Dictionary<string, string>	_properties;

		/**
		 * @public
		 */

		/// <summary>
		/// Initialize a new instance of the Info class.
		/// </summary>
		public Info()
		{
			_created		= DateTime.Now;
			_modified		= DateTime.Now;
			_properties	= new Dictionary<string, string>();
		}

		/*!
		 * @see Obmevel.Report.IInfo#Title
		 */
		public string Title { get { return _title; } set { _title = value; } }

		/*!
		 * @see Obmevel.Report.IInfo#Subject
		 */
		public string Subject { get { return _subject; } set { _subject = value; } }

		/*!
		 * @see Obmevel.Report.IInfo#Author
		 */
		public string Author { get { return _author; } set { _author = value; } }

		/*!
		 * @see Obmevel.Report.IInfo#Manager
		 */
		public string Manager { get { return _manager; } set { _manager = value; } }

		/*!
		 * @see Obmevel.Report.IInfo#Company
		 */
		public string Company { get { return _company; } set { _company = value; } }

		/*!
		 * @see Obmevel.Report.IInfo#Copyright
		 */
		public string Copyright { get { return _copyright; } set { _copyright = value; } }

		/*!
		 * @see Obmevel.Report.IInfo#Category
		 */
		public string Category { get { return _category; } set { _category = value; } }

		/*!
		 * @see Obmevel.Report.IInfo#Keywords
		 */
		public string Keywords { get { return _keywords; } set { _keywords = value; } }

		/*!
		 * @see Obmevel.Report.IInfo#Comments
		 */
		public string Comments { get { return _comments; } set { _comments = value; } }

		/*!
		 * @see Obmevel.Report.IInfo#Creator
		 */
		public string Creator { get { return _creator; } set { _creator = value; } }

		/*!
		 * @see Obmevel.Report.IInfo#Created
		 */
		public DateTime Created { get { return _created; } set { _created = value; } }

		/*!
		 * @see Obmevel.Report.IInfo#Modified
		 */
		public DateTime Modified { get { return _modified; } set { _modified = value; } }

		/*!
		 * @see Obmevel.Report.IInfo#Properties
		 */
		public Dictionary<string, string> Properties { get { return _properties; } }

		/*!
		 * @see Obmevel.Report.IInfo#AddProperty
		 */
		public void AddProperty(string name, string value)
		{
			if (name == null)
				throw new ArgumentNullException("name");
			if (value == null)
				throw new ArgumentNullException("value");

			if (!_properties.ContainsKey(name))
				_properties.Add(name, value);
			else
				_properties[name] = value;
		}
	}
}
