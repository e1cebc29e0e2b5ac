/*
 * An immutable width and height pair with an emptiness test, a copy and conversion to the GDI+
 * SizeF.
 */
namespace Obmevel.Graphics
{
    /// <summary>
    /// 尺寸
    /// </summary>
    public class Size
    {
        //宽度
        private float _width;
        //高度
        private float _height;

        /// <summary>
        /// 构造函数
        /// </summary>
        public Size(float width, float height)
        {
            _width = width;
            _height = height;
        }

        /// <summary>
        /// 宽度
        /// </summary>
        public float Width
        {
            get { return _width; }
        }
        /// <summary>
        /// 高度
        /// </summary>
        public float Height
        {
            get { return _height; }
        }

        /// <summary>
        /// 是否是空
        /// </summary>
        public bool IsEmpty
        {
            get
            {
                // Empty only when both sides are exactly zero, so a 0 by 5 size is not empty;
                // negative values are not checked.
                if (_width == 0.0f && _height == 0.0f)
                {
                    return true;
                }
                return false;
            }
        }

        /// <summary>
        /// 克隆产生新对象返回
        /// </summary>
        /// <returns></returns>
        public Size Clone()
        {
            return new Size(_width, _height);
        }

        /// <summary>
        /// 绑定生成平台特定结构<paramref name="platform"/>
        /// </summary>
        /// <param name="platform"></param>
        /// <returns></returns>
        internal object ToNative(Native.Platform platform)
        {
            // Only GDIPlus yields a value, a new SizeF on each call; other platforms get null.
            switch (platform)
            {
                case Native.Platform.GDIPlus:
                    return new System.Drawing.SizeF(_width, _height);
                case Native.Platform.Other:
                    break;
                default:
                    break;
            }
            return null;
        }
    }
}
