/*
 * Holds document metadata: descriptive strings, creation and modification times, and a table of
 * named properties. Write emits all of it as a single record that begins with a byte value, then
 * the fields in a fixed order.
 */
using System;
using System.Collections.Generic;

namespace Obmevel.LEAF
{
    internal class Info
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

        /// <summary>
        /// Named extra properties. Each name appears once, because AddProperty replaces an existing
        /// value.
        /// </summary>
        private Dictionary<string, string> _properties;

        public Info()
        {
            // Both timestamps start as the current local time at construction and can be set
            // afterwards.
            _created = DateTime.Now;
            _modified = DateTime.Now;

            _properties = new Dictionary<string, string>();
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

        public Dictionary<string, string> Properties { get { return _properties; } }

        /// <summary>
        /// Adds the name, or overwrites its value when the name is already present. A null name
        /// makes the dictionary throw.
        /// </summary>
        public void AddProperty(string name, string value)
        {
            if (!_properties.ContainsKey(name))
            {
                _properties.Add(name, value);
            }
            else
            {
                _properties[name] = value;
            }
        }

        public void Write(Writer writer)
        {
            // The order of the following writes is the layout of the record.
            writer.Write((byte)48);
            writer.Write(_title);
            writer.Write(_subject);
            writer.Write(_author);
            writer.Write(_manager);
            writer.Write(_company);
            writer.Write(_copyright);
            writer.Write(_category);
            writer.Write(_keywords);
            writer.Write(_comments);
            writer.Write(_creator);
            writer.Write(_created);
            writer.Write(_modified);
            // The count comes first so that the following key/value pairs can be read back as a
            // counted list.
            writer.Write(_properties.Count);
            foreach (KeyValuePair<string, string> item in _properties)
            {
                writer.Write(item.Key);
                writer.Write(item.Value);
            }
        }
    }
}
