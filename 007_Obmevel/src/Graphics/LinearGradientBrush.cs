/*
 * Describes a linear gradient by a colour blend and an angle in degrees, and turns it into a
 * drawable brush for a given rectangle. Bound builds a transform that moves the rectangle's centre
 * to the origin, stretches it so the rotated gradient still spans the whole box, rotates by Angle
 * and moves it back. It then passes the blend, the rectangle and that transform to
 * LinearGradientDirectBrush.
 */
using System;

namespace Obmevel.Graphics
{
    /// <summary>
    /// 线性梯度画刷
    /// </summary>
    public class LinearGradientBrush : IndirectBrush
    {
        /// <summary>
        /// 构造函数
        /// </summary>
        /// <param name="startColor">渐变开始颜色</param>
        /// <param name="endColor">渐变结束颜色</param>
        public LinearGradientBrush(Color startColor, Color endColor) : this(new ColorBlend(startColor, endColor), 0.0f)
        {
        }
        /// <summary>
        /// 构造函数
        /// </summary>
        /// <param name="startColor">渐变开始颜色</param>
        /// <param name="endColor">渐变结束颜色</param>
        /// <param name="angle">渐变角度</param>
        public LinearGradientBrush(Color startColor, Color endColor, float angle) : this(new ColorBlend(startColor, endColor), angle)
        {
        }
        /// <summary>
        /// 构造函数
        /// </summary>
        /// <param name="blend">渐变色集合</param>
        /// <param name="angle">渐变角度</param>
        public LinearGradientBrush(ColorBlend blend, float angle)
        {
            // Only the blend reference is checked here; its entry count is checked later, in
            // Bound.
            if (blend == null)
            {
                throw new ArgumentNullException("blend");
            }
            this.Blend = blend;
            this.Angle = angle;
        }
        /// <summary>
        /// 画刷类型
        /// </summary>
        internal override BrushType Type
        {
            get { return BrushType.LinearGradient; }
        }
        /// <summary>
        /// 颜色渐变处理策略
        /// </summary>
        public ColorBlend Blend { get; private set; }
        /// <summary>
        /// 角度
        /// </summary>
        public float Angle { get; private set; }
        /// <summary>
        /// 根据具体轮廓大小绑定生成直接绘制画刷
        /// </summary>
        /// <param name="x">左侧起点</param>
        /// <param name="y">顶端起点</param>
        /// <param name="width">宽度</param>
        /// <param name="height">高度</param>
        /// <returns></returns>
        public override DirectBrush Bound(float x, float y, float width, float height)
        {
            // A gradient needs at least two stops, so a shorter blend throws each time Bound is
            // called rather than when the brush is made.
            if (Blend.Count < 2)
            {
                throw new ArgumentOutOfRangeException("Blend.Count", "[2, ..]");
            }
            float cx = x + width / 2.0f;
            float cy = y + height / 2.0f;
            double deg = Angle * Math.PI / 180.0;
            float cos = (float)Math.Cos(deg);
            float sin = (float)Math.Sin(deg);
            // sx and sy scale the box to the bounding box of itself rotated by Angle: width 100,
            // height 50 at 90 degrees gives sx = 50/100 = 0.5 and sy = 100/50 = 2, while 0 degrees
            // gives 1 and 1. A zero width or height divides by zero here, which for float gives
            // infinity or NaN rather than an exception.
            float sx = (width * Math.Abs(cos) + height * Math.Abs(sin)) / width;
            float sy = (width * Math.Abs(sin) + height * Math.Abs(cos)) / height;
            Matrix matrix = new Matrix();
            // Each step is appended, so points are centred first, then scaled, then rotated, and
            // finally moved back to the centre.
            matrix.Multiply(new Matrix(1, 0, 0, 1, -cx, -cy), MatrixOrder.Append);
            matrix.Multiply(new Matrix(sx, 0, 0, sy, 0, 0), MatrixOrder.Append);
            matrix.Multiply(new Matrix(cos, sin, -sin, cos, 0, 0), MatrixOrder.Append);
            matrix.Multiply(new Matrix(1, 0, 0, 1, cx, cy), MatrixOrder.Append);
            return new LinearGradientDirectBrush(this.Blend, new Rectangle(x, y, width, height), matrix);
        }
    }
}
