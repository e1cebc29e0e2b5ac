/*
 * A brush that fills with one colour, taken either from the library's Color or from a
 * System.Drawing.Color. Equality and hash depend only on that colour, and ToNative produces a GDI+
 * SolidBrush by way of the base class's GetNativeBrush and SetNativeBrush.
 */
namespace Obmevel.Graphics
{
    /// <summary>
    /// 单色画刷
    /// </summary>
    public class SolidColorBrush : DirectBrush
    {
        //颜色
        private readonly Color _color;

        /// <summary>
        /// 构造函数
        /// </summary>
        /// <param name="color">颜色值</param>
        public SolidColorBrush(Color color)
        {
            _color = color;
        }
        /// <summary>
        /// 构造函数
        /// </summary>
        public SolidColorBrush(System.Drawing.Color objColour)
        {
            _color = new Color(objColour);
        }

        /// <summary>
        /// 画刷类型
        /// </summary>
        internal override BrushType Type
        {
            get { return BrushType.SolidColor; }
        }
        /// <summary>
        /// 单色颜色描述
        /// </summary>
        public Color Color
        {
            get { return _color; }
        }

        public int X1;

        /// <summary>
        /// 获得当前对象的哈希码
        /// </summary>
        /// <returns></returns>
        public override int GetHashCode()
        {
            return _color.GetHashCode();
        }
        /// <summary>
        /// 判定与指定比较对象是否相等
        /// </summary>
        /// <param name="obj">比较对象</param>
        /// <returns></returns>
        public override bool Equals(object obj)
        {
            if (obj == null)
            {
                return false;
            }
            if (object.ReferenceEquals(obj, this))
            {
                return true;
            }
            if (obj is SolidColorBrush)
            {
                SolidColorBrush brush = (SolidColorBrush)obj;
                // Any other SolidColorBrush with an equal colour counts as equal, matching
                // GetHashCode, which also uses only the colour.
                if (_color.Equals(brush.Color))
                {
                    return true;
                }
            }
            return false;
        }

        /// <summary>
        /// 绑定生成平台本地相关类的同类实例
        /// </summary>
        /// <param name="platform">平台类型</param>
        /// <returns></returns>
        internal override object ToNative(Native.Platform platform)
        {
            // A non-null result from GetNativeBrush is returned as is; otherwise a new GDI+
            // SolidBrush is made from the colour's native form and passed to SetNativeBrush before
            // it is returned.
            object da = GetNativeBrush(platform);
            if (da!= null) return da;
            switch (platform)
            {
                case Native.Platform.GDIPlus:
                    da = new System.Drawing.SolidBrush((System.Drawing.Color)_color.ToNative(platform));
                    break;
                case Native.Platform.Other:
                    // Other returns null without calling SetNativeBrush; an unlisted platform
                    // value reaches SetNativeBrush with null.
                    return null;
                default:
                    break;
            }
            SetNativeBrush(platform, da);
            return da;
        }
    }
}
