/*
 * Keeps attributes in list order and adds a case-insensitive lookup by name. The lookup is a
 * dictionary keyed by the lowercased name, built lazily from the list.
 */
using System.Collections.Generic;

namespace Obmevel.Readers.HTML
{
    internal class AttributeCollection : List<Attribute>
    {
        #region Private Fields

        private Dictionary<string, Attribute> _hash;

        #endregion

        #region Public Methods

        /// <summary>
        /// The first call builds the index. Items added to or removed from the list later are not
        /// seen until UpdateItems runs again. An unknown name returns null.
        /// </summary>
        public Attribute GetItem(string name)
        {
            name = name.ToLower();

            if (_hash == null)
            {
                UpdateItems();
            }

            if (_hash.ContainsKey(name))
            {
                return _hash[name];
            }

            return null;
        }

        public void UpdateItems()
        {
            // The capacity of 25 is only a starting size; the dictionary grows as needed.
            _hash = new Dictionary<string, Attribute>(25);

            foreach (Attribute attr in this)
            {
                string name = attr.Name.ToLower();

                // When names repeat or differ only in case, the attribute that comes later in the
                // list wins.
                if (_hash.ContainsKey(name))
                {
                    _hash[name] = attr;
                }
                else
                {
                    _hash.Add(name, attr);
                }
            }
        }

        #endregion
    }
}
