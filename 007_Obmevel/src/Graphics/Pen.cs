/*
 * Describes how lines are stroked: colour, width, dash style with an optional custom pattern, line
 * cap, line join and miter limit, all fixed once constructed. The constructors check the limits,
 * Equals and GetHashCode compare by value, and ToString and Parse write and read a comma-separated
 * text form that leaves out trailing default fields. ToNative turns the pen into a GDI+ pen and
 * keeps it in a per-platform slot on the instance. DashStylePattern maps a pen's dash style to a
 * float pattern array.
 */
using System;

namespace Obmevel.Graphics
{
    /// <summary>
    /// 画笔
    /// </summary>
    public class Pen
    {
        //本地画笔缓存
        private object[] _nativePens;

        /// <summary>
        /// 颜色
        /// </summary>
        public Color Color { get; private set; }
        /// <summary>
        /// 画笔粗细
        /// </summary>
        public float Width { get; private set; }
        /// <summary>
        /// 虚线类型
        /// </summary>
        public DashStyle Style { get; private set; }
        /// <summary>
        /// 虚线模式
        /// </summary>
        public float[] Pattern { get; private set; }
        /// <summary>
        /// 线帽样式
        /// </summary>
        public LineCap Cap { get; private set; }
        /// <summary>
        /// 线联接方法
        /// </summary>
        public LineJoin Join { get; private set; }
        /// <summary>
        /// 线联接尖角剪裁阀值
        /// </summary>
        public float MiterLimit { get; private set; }

        /// <summary>
        /// 构造函数
        /// </summary>
        public Pen(Color color, DashStyle style)
            : this(color, 1.0f, style, LineCap.Flat, LineJoin.Miter, 10.0f )
        {
        }
        /// <summary>
        /// 构造函数
        /// </summary>
        public Pen(Color color, float width = 1.0f, DashStyle style = DashStyle.Solid, LineCap cap = LineCap.Flat, LineJoin join = LineJoin.Miter, float miterLimit = 10.0f)
        {
            // Width must be above zero and miterLimit at least 1, so a width of 0 or a limit of
            // 0.5 throws ArgumentOutOfRangeException.
            if (color == null)
            {
                throw new ArgumentNullException("color");
            }
            if (width <= 0.0f)
            {
                throw new ArgumentOutOfRangeException("width", "(0.0, ...]");
            }
            if (miterLimit < 1.0f)
            {
                throw new ArgumentOutOfRangeException("miterLimit", "[1.0, ...]");
            }

            this.Color = color;
            this.Width = width;
            this.Style = style;
            this.Cap = cap;
            this.Join = join;
            this.MiterLimit = miterLimit;
        }
        /// <summary>
        /// 构造函数
        /// </summary>
        public Pen(Color color,float width, DashStyle style, float[] pattern, LineCap cap, LineJoin join, float miterLimit)
            : this(color, width, style, cap, join, miterLimit)
        {
            // The pattern array is stored as given, without validation, after the chained
            // constructor has run its checks. ToNative, ToString and DashStylePattern read it only
            // when Style is Custom, while Equals and GetHashCode always include it.
            this.Pattern = pattern;
        }
        /// <summary>
        /// 构造函数
        /// </summary>
        public Pen(System.Drawing.Color color, float width = 1.0f, DashStyle style = DashStyle.Solid, LineCap cap = LineCap.Flat, LineJoin join = LineJoin.Miter, float miterLimit = 10.0f)
            : this(new Color(color), width, style, cap, join, miterLimit)
        {
        }

        /// <summary>
        /// 获得当前对象的哈希码
        /// </summary>
        /// <returns></returns>
        public override int GetHashCode()
        {
            // Pattern elements are XORed in on top of the six fields, so equal values in pairs
            // cancel: a pattern { 3, 3 } hashes like no pattern at all.
            int hc = this.Color.GetHashCode() ^ this.Width.GetHashCode() ^ this.Style.GetHashCode() ^ this.Cap.GetHashCode() ^ this.Join.GetHashCode() ^ this.MiterLimit.GetHashCode();
            if (Obmevel.Utils.Extensions.IsNullOrEmpty(this.Pattern) == false)
            {
                foreach (float value in this.Pattern)
                {
                    hc ^= value.GetHashCode();
                }
            }
            return hc;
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
            if (obj is Pen)
            {
                Pen pen = (Pen)obj;
                // The six scalar fields must match first; the pattern comparison runs only after
                // that.
                if (this.Color.Equals(pen.Color) == true && this.Width == pen.Width && this.Style == pen.Style && this.Cap == pen.Cap && this.Join == pen.Join && this.MiterLimit == pen.MiterLimit)
                {
                    float[] pattern = pen.Pattern;
                    // The same reference, including both null, counts as equal. If this pen's
                    // pattern is null or empty and the references differ, the result is false, so
                    // a null pattern and an empty one are not equal.
                    if (this.Pattern == pattern)
                    {
                        return true;
                    }
                    if (!Obmevel.Utils.Extensions.IsNullOrEmpty(this.Pattern))
                    {
                        if (Obmevel.Utils.Extensions.IsNullOrEmpty(pattern) == true)
                        {
                            return false;
                        }
                        if (this.Pattern.Length != pattern.Length)
                        {
                            return false;
                        }
                        // Exact element-by-element comparison of two patterns of the same length.
                        for (int i = this.Pattern.Length, j = 0; j < i; j++)
                        {
                            if (this.Pattern[j] != pattern[j])
                            {
                                return false;
                            }
                        }
                        return true;
                    }
                }
            }
            return false;
        }
        /// <summary>
        /// 根据当前对象的画笔区域等属性重新组织出描述字符串
        /// </summary>
        /// <returns></returns>
        public override string ToString()
        {
            // fieldCount marks the last field that differs from the default. Only fields up to and
            // including it are written, so the output stays positional for Parse.
            int fieldCount = 1;
            if (this.Width != 1.0f)
            {
                fieldCount = 2;
            }
            if (this.Style != DashStyle.Solid)
            {
                fieldCount = 3;
            }
            if (this.Cap != LineCap.Flat)
            {
                fieldCount = 4;
            }
            if (this.Join != LineJoin.Miter)
            {
                fieldCount = 5;
            }
            if (this.MiterLimit != 10.0f)
            {
                fieldCount = 6;
            }
            // Example: a pen whose only non-default field is Join = Round gets fieldCount 5, so
            // colour, width, style, cap and join are all written even though width, style and cap
            // are defaults, and MiterLimit is left out.
            Obmevel.Utils.CharBuffer buffer = new Obmevel.Utils.CharBuffer();
            buffer.Add(this.Color.ToString());
            if (fieldCount > 1)
            {
                buffer.Add(", ");
                buffer.Add(Obmevel.Utils.Converter.ToString(this.Width, 3));
            }
            if (fieldCount > 2)
            {
                buffer.Add(", ");
                buffer.Add(Style.ToString());
                // A custom pattern is appended right after the style name inside square brackets,
                // as joined by Converter.Join; an empty or missing pattern writes just the style
                // name.
                if (this.Style == DashStyle.Custom && Obmevel.Utils.Extensions.IsNullOrEmpty(this.Pattern) == false)
                {
                    buffer.Add('[');
                    buffer.Add(Obmevel.Utils.Converter.Join(this.Pattern));
                    buffer.Add(']');
                }
            }
            if (fieldCount > 3)
            {
                buffer.Add(", ");
                buffer.Add(this.Cap.ToString());
            }
            if (fieldCount > 4)
            {
                buffer.Add(", ");
                buffer.Add(this.Join.ToString());
            }
            if (fieldCount > 5)
            {
                buffer.Add(", ");
                buffer.Add(Obmevel.Utils.Converter.ToString(this.MiterLimit, 3));
            }
            return buffer.ToString();
        }
        /// <summary>
        /// 从描述字符串解析构建当前类实例
        /// </summary>
        /// <param name="s">描述字符串</param>
        /// <returns></returns>
        public static Pen Parse(string s)
        {
            // Fields are positional: the number of parts decides which ones are read, and each
            // missing trailing field takes the constructor's default (width 1, Solid, Flat, Miter,
            // limit 10). Values still pass through the constructor checks, so a width of 0 throws.
            if (string.IsNullOrEmpty(s))
            {
                throw new System.ArgumentException("s");
            }
            string[] parts = Obmevel.Utils.Converter.Split(s, Obmevel.Utils.Converter.SplitOptions.Groups);
            Color color = Color.Parse(parts[0]);
            int count = parts.Length;
            if (count == 1)
            {
                return new Pen(color, 1.0f, DashStyle.Solid, LineCap.Flat, LineJoin.Miter, 10.0f);
            }
            float width = Obmevel.Utils.Converter.ToPoints(parts[1]);
            if (count == 2)
            {
                return new Pen(color, width, DashStyle.Solid, LineCap.Flat, LineJoin.Miter, 10.0f);
            }
            // Enum.Parse throws ArgumentException for text that is not a DashStyle name or number;
            // the same holds for cap and join below.
            DashStyle style = (DashStyle)Enum.Parse(typeof(DashStyle), parts[2]);
            if (count == 3)
            {
                return new Pen(color, width, style, LineCap.Flat, LineJoin.Miter, 10.0f);
            }
            float[] pattern;
            LineCap cap;
            LineJoin join;
            float limit;
            // A Custom style carries its pattern as part 3, split again and converted with
            // Converter.ToPoints, which shifts cap, join and limit one place to the right compared
            // with other styles.
            if (style == DashStyle.Custom)
            {
                pattern = Obmevel.Utils.Converter.ToPoints(Obmevel.Utils.Converter.Split(parts[3]));
                if (count == 4)
                {
                    return new Pen(color, width, style, pattern, LineCap.Flat, LineJoin.Miter, 10.0f);
                }
                cap = (LineCap)Enum.Parse(typeof(LineCap), parts[4]);
                if (count == 5)
                {
                    return new Pen(color, width, style, pattern, cap, LineJoin.Miter, 10.0f);
                }
                join = (LineJoin)Enum.Parse(typeof(LineJoin), parts[5]);
                if (count == 6)
                {
                    return new Pen(color, width, style, pattern, cap, join, 10.0f);
                }
                limit = Obmevel.Utils.Converter.ToPoints(parts[6]);
                return new Pen(color, width, style, pattern, cap, join, limit);
            }
            // Without a custom pattern, cap, join and limit are parts 3, 4 and 5; any parts beyond
            // these are ignored.
            LineCap cap1 = (LineCap)Enum.Parse(typeof(LineCap), parts[3]);
            if (count == 4)
            {
                return new Pen(color, width, style, cap1, LineJoin.Miter, 10.0f);
            }
            LineJoin join1 = (LineJoin)Enum.Parse(typeof(LineJoin), parts[4]);
            if (count == 5)
            {
                return new Pen(color, width, style, cap1, join1, 10.0f);
            }
            float minLimit = Obmevel.Utils.Converter.ToPoints(parts[5]);
            return new Pen(color, width, style, cap1, join1, minLimit);
        }

        /// <summary>
        /// 绑定生成平台本地相关类的同类实例
        /// </summary>
        /// <param name="platform">平台类型</param>
        /// <returns></returns>
        internal virtual object ToNative(Native.Platform platform)
        {
            // A stored native object for this platform is returned at once; the slot array is
            // allocated with Native.PlatformCount entries on first use.
            object obj = null;
            if (_nativePens != null)
            {
                obj = _nativePens[(int)platform];
            }
            else
            {
                _nativePens = new object[Native.PlatformCount];
            }
            if (obj != null) return obj;
            switch (platform)
            {
                case Native.Platform.GDIPlus:
                    // When the slot is empty, a new System.Drawing.Pen is built from the colour's
                    // own native form and this width, and dash style, caps and join are then
                    // copied across one by one.
                    System.Drawing.Pen pen = new System.Drawing.Pen((System.Drawing.Color)this.Color.ToNative(platform), this.Width);
                    switch (this.Style)
                    {
                        case DashStyle.Solid:
                            pen.DashStyle = System.Drawing.Drawing2D.DashStyle.Solid;
                            break;
                        case DashStyle.Dash:
                            pen.DashStyle = System.Drawing.Drawing2D.DashStyle.Dash;
                            break;
                        case DashStyle.DashDot:
                            pen.DashStyle = System.Drawing.Drawing2D.DashStyle.DashDot;
                            break;
                        case DashStyle.DashDotDot:
                            pen.DashStyle = System.Drawing.Drawing2D.DashStyle.DashDotDot;
                            break;
                        case DashStyle.Dot:
                            pen.DashStyle = System.Drawing.Drawing2D.DashStyle.Dot;
                            break;
                        case DashStyle.Custom:
                            pen.DashStyle = System.Drawing.Drawing2D.DashStyle.Custom;
                            if (Obmevel.Utils.Extensions.IsNullOrEmpty(this.Pattern) == false)
                            {
                                // A custom style with a null or empty pattern leaves DashPattern
                                // unset.
                                pen.DashPattern = this.Pattern;
                            }
                            break;
                        default:
                            break;
                    }
                    switch (this.Cap)
                    {
                        case LineCap.Flat:
                            // The single Cap value is applied to both ends of the line.
                            pen.StartCap = System.Drawing.Drawing2D.LineCap.Flat;
                            pen.EndCap = System.Drawing.Drawing2D.LineCap.Flat;
                            break;
                        case LineCap.Round:
                            pen.StartCap = System.Drawing.Drawing2D.LineCap.Round;
                            pen.EndCap = System.Drawing.Drawing2D.LineCap.Round;
                            break;
                        case LineCap.Square:
                            pen.StartCap = System.Drawing.Drawing2D.LineCap.Square;
                            pen.EndCap = System.Drawing.Drawing2D.LineCap.Square;
                            break;
                        default:
                            break;
                    }
                    switch (this.Join)
                    {
                        case LineJoin.Miter:
                            pen.LineJoin = System.Drawing.Drawing2D.LineJoin.Miter;
                            break;
                        case LineJoin.Round:
                            pen.LineJoin = System.Drawing.Drawing2D.LineJoin.Round;
                            break;
                        case LineJoin.Bevel:
                            pen.LineJoin = System.Drawing.Drawing2D.LineJoin.Bevel;
                            break;
                        default:
                            break;
                    }
                    pen.MiterLimit = this.MiterLimit;
                    obj = pen;
                    break;
                case Native.Platform.Other:
                    // Other returns null before anything is stored, so its slot stays empty; an
                    // unlisted platform value falls through and stores null.
                    return null;
                default:
                    break;
            }
            // The pen is stored in this platform's slot and returned on later calls instead of
            // building a new one.
            _nativePens[(int)platform] = obj;
            return obj;
        }
    }

    /// <summary>
    /// 虚线描述
    /// </summary>
    internal static class DashStylePattern
    {
        /// <summary>
        /// Custom uses the pen's own pattern unless it is null or empty; that case and any unknown
        /// style fall back to Solid. The arrays returned are the shared static fields or the pen's
        /// own array, not copies, so writing into one changes it for every later caller.
        /// </summary>
        public static float[] GetPattern(Pen pen)
        {
            switch (pen.Style)
            {
                case DashStyle.Solid:
                    return Solid;
                case DashStyle.Dash:
                    return Dash;
                case DashStyle.DashDot:
                    return DashDot;
                case DashStyle.DashDotDot:
                    return DashDotDot;
                case DashStyle.Dot:
                    return Dot;
                case DashStyle.Custom:
                    if (Obmevel.Utils.Extensions.IsNullOrEmpty(pen.Pattern))
                    {
                        return Solid;
                    }
                    return pen.Pattern;
                default:
                    return Solid;
            }
        }

        /// <summary>
        /// Solid is an empty array, which GetPattern also returns as its fallback.
        /// </summary>
        public static readonly float[] Solid = new float[0];
        public static readonly float[] Dash = new float[] { 7.0f, 4.0f };
        public static readonly float[] DashDot = new float[] { 7.0f, 4.0f, 1.0f, 4.0f, };
        public static readonly float[] DashDotDot = new float[] { 7.0f, 4.0f, 1.0f, 2.0f, 1.0f, 4.0f };
        public static readonly float[] Dot = new float[] { 1.0f, 2.0f };
    }
}
