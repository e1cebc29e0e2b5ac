/*
 * Lists text units with a Measured flag that starts false and is set by callers.
 */
using System.Collections.Generic;

namespace Obmevel.Report.Text
{
    class UnitCollection : List<Unit>
    {
        private bool _measured;

        /// <summary>
        /// 是否已度量
        /// </summary>
        public bool Measured
        {
            get { return _measured; }
            set { _measured = value; }
        }
    }
}
