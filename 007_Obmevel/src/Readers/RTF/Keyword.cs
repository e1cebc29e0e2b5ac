/*
 * Base for parsed RTF keywords: a one-byte symbol and the Target it applies to, both settable
 * after construction. TextReader checks only Symbol, adding a line break for three of its values.
 */
namespace Obmevel.Readers.RTF
{
    internal class Keyword
    {
        protected byte _symbol;
        protected Target _target;

        public Keyword(byte symbol, Target target)
        {
            this._symbol = symbol;
            this._target = target;
        }

        public byte Symbol
        {
            get
            {
                return _symbol;
            }
            set
            {
                _symbol = value;
            }
        }

        public Target Target
        {
            get
            {
                return _target;
            }
            set
            {
                _target = value;
            }
        }
    }
}
