/*
 * A keyword that carries an on or off flag, Active, which can be changed after construction.
 */
namespace Obmevel.Readers.RTF
{
    internal class ToggleKeyword : Keyword
    {
        #region Private Fields

        private bool _active;

        #endregion

        #region Constructors

        /// <summary>
        /// Active starts as false unless the three-argument constructor sets it.
        /// </summary>
        public ToggleKeyword(byte symbol, Target target)
            : this(symbol, target, false)
        {
        }

        public ToggleKeyword(byte symbol, Target target, bool active)
            : base(symbol, target)
        {
            _active = active;
        }

        #endregion

        #region Public Properties

        public bool Active
        {
            get { return _active; }
            set { _active = value; }
        }

        #endregion
    }
}
