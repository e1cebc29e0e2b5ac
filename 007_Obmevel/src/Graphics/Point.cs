/*
 * Immutable 2-D point with float coordinates that can only be set through the constructor.
 */
using System;

namespace Obmevel.Graphics
{
    public class Point
    {
        private float _x;
        private float _y;

        public Point(float x, float y)
        {
            _x = x;
            _y = y;
        }

        public float X
        {
            get { return _x; }
        }

        public float Y
        {
            get { return _y; }
        }

        /// <summary>
        /// Empty only when both coordinates are exactly 0, so (0, 0.001) is not empty.
        /// </summary>
        public Boolean IsEmpty
        {
            get
            {
                if (_x == 0 && _y == 0)
                {
                    return true;
                }

                return false;
            }
        }

        public Point Clone()
        {
            return new Point(_x, _y);
        }
    }
}
