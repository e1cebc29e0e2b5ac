/*
 * Holds one HTML attribute as a read-only name and value pair, fixed when the attribute is
 * constructed and exposed only through getters.
 */
namespace Obmevel.Readers.HTML
{
    internal class Attribute
    {
        #region Private Fields

        private string _name;
        private string _value;

        #endregion

        #region Constructors

        /// <summary>
        /// Creates an attribute with no value, so Value returns null.
        /// </summary>
        public Attribute(string name)
            : this(name, null)
        {
        }

        public Attribute(string name, string value)
        {
            _name = name;
            _value = value;
        }
        #endregion

        #region Public Properties

        public string Name
        {
            get { return _name; }
        }

        public string Value
        {
            get { return _value; }
        }

        #endregion
    }
}
