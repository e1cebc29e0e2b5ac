/*
 * Plain mutable record of three unsigned 16-bit values, Platform, Length and Offset, each behind a
 * get/set property with no validation or logic. The parameterless constructor leaves all three at
 * zero until a caller assigns them.
 */
using System;

namespace Obmevel.TTF
{
    internal class NameReference
    {
        #region Field

        private UInt16 _platform;

        private UInt16 _length;

        private UInt16 _offset;

        #endregion

        #region Property

        public UInt16 Platform
        {
            get { return _platform; }
            set { _platform = value; }
        }

        public UInt16 Length
        {
            get { return _length; }
            set { _length = value; }
        }

        public UInt16 Offset
        {
            get { return _offset; }
            set { _offset = value; }
        }

        #endregion

        #region Constructor

        /// <summary>
        /// Initialize a new instance from <see cref="NameReference"/> .
        /// </summary>
        public NameReference()
        {
        }

        #endregion
    }
}
