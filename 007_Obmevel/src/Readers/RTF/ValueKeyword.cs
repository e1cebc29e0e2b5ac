/*
 * A keyword that carries a writable integer, Value, alongside its symbol and target.
 */
namespace Obmevel.Readers.RTF
{
    internal class ValueKeyword : Keyword
    {
        #region Private Fields

        private int _value;

        #endregion

        #region Constructors

        /// <summary>
        /// Value starts at 0 unless the three-argument constructor supplies one.
        /// </summary>
        public ValueKeyword(byte symbol, Target target)
            : this(symbol, target, 0)
        {
        }

        public ValueKeyword(byte symbol, Target target, int value)
            : base(symbol, target)
        {
            _value = value;
        }

        #endregion

        #region Public Properties

        public int Value
        {
            get { return _value; }
            set { _value = value; }
        }

        #endregion
    }
}
