/*
 * Describes a linear gradient by a colour blend and an angle in degrees, and turns it into a
 * LinearGradientDirectBrush for a given rectangle. Bound builds a transform about the rectangle's
 * centre. The transform scales the rectangle by the ratio of its turned bounding box to its own
 * size, then rotates it by the angle. The blend object itself is handed to the direct brush.
 */
using System;

namespace Obmevel.Sparkle.Graphics
{
    /// <summary>
    /// 线性渐变画刷。
    /// </summary>
    public class LinearGradientBrush : IndirectBrush
    {
        private ColorBlend _blend;
        /// <summary>
        /// The angle is in degrees, and Bound converts it to radians; the two-colour constructor
        /// leaves it at 0.
        /// </summary>
        private float _angle;

        /// <summary>
        /// 初始化 <see cref="LinearGradientBrush"/> 的新实例。
        /// </summary>
        /// <param name="startColor">渐变起始颜色。</param>
        /// <param name="endColor">渐变结束颜色。</param>
        public LinearGradientBrush(Color startColor, Color endColor)
            : this(new ColorBlend(startColor, endColor), 0.0f)
        { }

        /// <summary>
        /// 初始化 <see cref="LinearGradientBrush"/> 的新实例。
        /// </summary>
        /// <param name="startColor">渐变起始颜色。</param>
        /// <param name="endColor">渐变结束颜色。</param>
        /// <param name="angle">渐变延伸角度。</param>
        public LinearGradientBrush(Color startColor, Color endColor, float angle)
            : this(new ColorBlend(startColor, endColor), angle)
        { }

        /// <summary>
        /// 初始化 <see cref="LinearGradientBrush"/> 的新实例。
        /// </summary>
        /// <param name="blend">渐变颜色混合器。</param>
        /// <param name="angle">渐变延伸角度。</param>
        public LinearGradientBrush(ColorBlend blend, float angle)
        {
            if (blend == null) throw new ArgumentNullException("blend");

            _blend = blend;
            _angle = angle;
        }

        internal override BrushType Type
        {
            get { return BrushType.LinearGradient; }
        }

        /// <summary>
        /// 获取线性渐变画刷的颜色混合器。
        /// </summary>
        public ColorBlend Blend
        {
            get { return _blend; }
        }

        /// <summary>
        /// 获取渐变延伸角度。
        /// </summary>
        public float Angle
        {
            get { return _angle; }
        }

        /// <summary>
        /// 转换为直接画笔。
        /// </summary>
        /// <param name="x">边界 X 坐标。</param>
        /// <param name="y">边界 Y 坐标。</param>
        /// <param name="width">边界宽度。</param>
        /// <param name="height">边界高度。</param>
        /// <returns>转换后的直接画笔。</returns>
        public override DirectBrush Bound(float x, float y, float width, float height)
        {
            // A gradient needs at least two colour entries, and fewer throws with parameter name
            // "Blend.Count". The count is checked here, on every call, not in the constructor.
            if (_blend.Count < 2) throw new ArgumentOutOfRangeException("Blend.Count", "[2, ..]");

            float cx = x + (width / 2);
            float cy = y + (height / 2);
            double rf = _angle * System.Math.PI / 180;
            float c = (float)System.Math.Cos(rf), s = (float)System.Math.Sin(rf);
            // sx and sy are the width and height of the rectangle's box after turning it by the
            // angle, divided by the original width and height. For 200 by 100 at 45 degrees, sx =
            // (200·0.7071 + 100·0.7071) / 200 ≈ 1.061 and sy ≈ 2.121. At 0 degrees both are 1. A
            // zero width or height gives an infinite or NaN ratio, since float division does not
            // throw.
            float sx = (float)((width * System.Math.Abs(c) + height * System.Math.Abs(s))) / width;
            float sy = (float)((width * System.Math.Abs(s) + height * System.Math.Abs(c))) / height;
            Matrix matrix = new Matrix();
            // The steps are appended in this order: move the centre to the origin, scale by sx and
            // sy, rotate by the angle's cosine and sine, then move back, so (cx, cy) stays fixed.
            matrix.Multiply(new Matrix(1, 0, 0, 1, -cx, -cy), MatrixOrder.Append);
            matrix.Multiply(new Matrix(sx, 0, 0, sy, 0, 0), MatrixOrder.Append);
            matrix.Multiply(new Matrix(c, s, -s, c, 0, 0), MatrixOrder.Append);
            matrix.Multiply(new Matrix(1, 0, 0, 1, cx, cy), MatrixOrder.Append);
            return new LinearGradientDirectBrush(_blend, new Rectangle(x, y, width, height), matrix);
        }
    }
}
