/*
 * Holds document metadata. The version is set from the file header by Document.Load. Read fills
 * ten text fields, creation and modification times, and a table of name and value properties from
 * an info chunk.
 */
using System;
using System.Collections.Generic;

namespace Obmevel.Readers.LEAF
{
    internal class Info : IInfo
    {
        #region Private Fields

        private float _version;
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

        #endregion

        #region Constructors

        /// <summary>
        /// Both times default to the moment of construction and keep that value when the file has
        /// no info chunk.
        /// </summary>
        public Info()
        {
            _created = DateTime.Now;
            _modified = DateTime.Now;
            _properties = new Dictionary<string, string>();
        }

        #endregion

        #region Public Properties

        /// <summary>
        /// The only writable property, because the version comes from the file header rather than
        /// from the info chunk.
        /// </summary>
        public float Version
        {
            get { return _version; }
            set { _version = value; }
        }

        public string Title
        {
            get { return _title; }
        }

        public string Subject
        {
            get { return _subject; }
        }

        public string Author
        {
            get { return _author; }
        }

        public string Manager
        {
            get { return _manager; }
        }

        public string Company
        {
            get { return _company; }
        }

        public string Copyright
        {
            get { return _copyright; }
        }

        public string Category
        {
            get { return _category; }
        }

        public string Keywords
        {
            get { return _keywords; }
        }

        public string Comments
        {
            get { return _comments; }
        }

        public string Creator
        {
            get { return _creator; }
        }

        public DateTime Created
        {
            get { return _created; }
        }

        public DateTime Modified
        {
            get { return _modified; }
        }

        public Dictionary<string, string> Properties
        {
            get
            {
                return _properties;
            }
        }

        #endregion

        #region Public Methods

        /// <summary>
        /// Fields are read in a fixed order that must match the file: ten strings, two timestamps,
        /// then a count of name and value string pairs. Any string is null when its length prefix
        /// is -1.
        /// </summary>
        public void Read(Reader reader)
        {
            _title = reader.ReadString();

            _subject = reader.ReadString();

            _author = reader.ReadString();

            _manager = reader.ReadString();

            _company = reader.ReadString();

            _copyright = reader.ReadString();

            _category = reader.ReadString();

            _keywords = reader.ReadString();

            _comments = reader.ReadString();

            _creator = reader.ReadString();

            // Each timestamp is a 64-bit tick count decoded by Reader.ReadDateTime.
            _created = reader.ReadDateTime();

            _modified = reader.ReadDateTime();

            int numItems = reader.ReadInt();

            // Stops early at the end of the stream, so fewer pairs than the count may be stored.
            for (int i = 0; i < numItems; i++)
            {
                if (reader.Stream.Position >= reader.Stream.Length)
                {
                    break;
                }

                string name = reader.ReadString();

                string value = reader.ReadString();

                // A repeated name keeps the last value read. A null name is rejected by Dictionary
                // with an ArgumentNullException.
                if (!_properties.ContainsKey(name))
                {
                    _properties.Add(name, value);
                }
                else
                {
                    _properties[name] = value;
                }
            }
        }

        #endregion
    }
}
