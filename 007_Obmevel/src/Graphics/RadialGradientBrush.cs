/*
 * Describes a radial gradient by a colour blend, a rotation angle in degrees, and a center, radius
 * and focus given as fractions of the shape's box, each 0.5 by default. Bound turns these into
 * absolute values for a concrete rectangle. It enlarges the box to hold the rotated rectangle,
 * sizes an ellipse large enough to reach the box's farthest corner, rescales the blend offsets so
 * the requested radius still ends where Radius says, and rotates about the center. The result goes
 * to RadialGradientDirectBrush.
 */
using System;

namespace Obmevel.Graphics
{
    /// <summary>
    /// 径向梯度描述
    /// </summary>
    public class RadialGradientBrush : IndirectBrush
    {
        /// <summary>
        /// 构造函数
        /// </summary>
        /// <param name="startColor">渐变开始颜色</param>
        /// <param name="endColor">渐变结束颜色</param>
        public RadialGradientBrush(Color startColor, Color endColor) : this(new ColorBlend(startColor, endColor), 0.0f)
        {
        }
        /// <summary>
        /// 构造函数
        /// </summary>
        /// <param name="startColor">渐变开始颜色</param>
        /// <param name="endColor">渐变结束颜色</param>
        /// <param name="angle">渐变角度</param>
        public RadialGradientBrush(Color startColor, Color endColor, float angle) : this(new ColorBlend(startColor, endColor), angle)
        {
        }
        /// <summary>
        /// 构造函数
        /// </summary>
        /// <param name="startColor">渐变开始颜色</param>
        /// <param name="endColor">渐变结束颜色</param>
        /// <param name="angle">渐变角度</param>
        /// <param name="center">渐变色中心点</param>
        /// <param name="radius">渐变色圆半径大小</param>
        /// <param name="focus">渐变色聚焦点</param>
        public RadialGradientBrush(Color startColor, Color endColor, float angle, Point center, Point radius, Point focus) : this(new ColorBlend(startColor, endColor), angle, center, radius, focus)
        {
        }
        /// <summary>
        /// 构造函数
        /// </summary>
        /// <param name="blend">渐变色集合</param>
        /// <param name="angle">渐变角度</param>
        public RadialGradientBrush(ColorBlend blend, float angle) : this(blend, angle, new Point(0.5f, 0.5f), new Point(0.5f, 0.5f), new Point(0.5f, 0.5f))
        {
        }
        /// <summary>
        /// 构造函数
        /// </summary>
        /// <param name="blend">渐变色集合</param>
        /// <param name="angle">渐变角度</param>
        /// <param name="center">渐变色中心点</param>
        /// <param name="radius">渐变色圆半径大小</param>
        /// <param name="focus">渐变色聚焦点</param>
        public RadialGradientBrush(ColorBlend blend, float angle, Point center, Point radius, Point focus)
        {
            // Every argument must be non-null; the blend's entry count is checked only in Bound.
            if (blend == null)
            {
                throw new ArgumentNullException("blend");
            }
            if (center == null)
            {
                throw new ArgumentNullException("center");
            }
            if (radius == null)
            {
                throw new ArgumentNullException("radius");
            }
            if (focus == null)
            {
                throw new ArgumentNullException("focus");
            }
            this.Blend = blend;
            this.Angle = angle;
            this.Center = center;
            this.Radius = radius;
            this.Focus = focus;
        }
        /// <summary>
        /// 画刷类型
        /// </summary>
        internal override BrushType Type
        {
            get { return BrushType.RadialGradient; }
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
        /// 渐变色中心点
        /// </summary>
        public Point Center { get; private set; }
        /// <summary>
        /// 渐变色圆半径
        /// </summary>
        public Point Radius { get; private set; }
        /// <summary>
        /// 渐变色聚焦点
        /// </summary>
        public Point Focus { get; private set; }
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
            if (Blend.Count < 2)
            {
                throw new ArgumentOutOfRangeException("Blend.Count", "[2, ..]");
            }
            double deg = this.Angle * Math.PI / 180.0;
            float radCos = (float)Math.Cos(deg);
            float radSin = (float)Math.Sin(deg);
            // transWidth and transHeight give the bounding box of the rectangle rotated by Angle,
            // and x and y move left and up so that box shares the rectangle's center; at 0 degrees
            // nothing changes.
            float transWidth = width * Math.Abs(radCos) + height * Math.Abs(radSin);
            float transHeight = width * Math.Abs(radSin) + height * Math.Abs(radCos);
            x -= (transWidth - width) / 2.0f;
            y -= (transHeight - height) / 2.0f;
            Point center = new Point(x + transWidth * Center.X, y + transHeight * Center.Y);
            Point focus = new Point(x + transWidth * Focus.X, y + transHeight * Focus.Y);
            // wR is the horizontal radius from Radius.X, and r is the vertical-to-horizontal
            // ratio, so the ellipse below keeps the shape Radius asks for.
            float wR = transWidth * Radius.X;
            float r = transHeight * Radius.Y / wR;
            float max = Math.Max(x + transWidth - center.X, center.X - x);
            float hR = Math.Max(y + transHeight - center.Y, center.Y - y) / r;
            // max and hR are the farthest horizontal and ratio-scaled vertical distances from the
            // center to the box edges, so ellR is the horizontal semi-axis of an ellipse of that
            // shape through the farthest corner and rR the vertical one. Example: a 100 by 100 box
            // at 0 degrees with defaults gives wR 50, r 1, max 50, hR 50 and ellR = rR, about
            // 70.71.
            float ellR = (float)Math.Sqrt(max * max + hR * hR);
            float rR = ellR * r;
            // The stops are rebuilt in reverse order from the result of Complete(): a first stop
            // at 0 with the last colour, then each original offset o at (1 - o)*d + 1 - d, where d
            // = wR/ellR. With d about 0.707, offset 0 lands at 1 and offset 1 at about 0.293, and
            // the range from 0 up to that holds the last colour.
            ColorBlend blend = new ColorBlend();
            ColorBlend newBlend = this.Blend.Complete();
            int i = newBlend.Count - 1;
            blend.Add(newBlend[i].Color, 0.0f);
            float d = wR / ellR;
            float m = 1.0f - d;
            for (; i >= 0; i--)
            {
                ColorBlend.Entry entry = newBlend[i];
                blend.Add(entry.Color, (1.0f - entry.Offset) * d + m);
            }
            // The transform only rotates about the computed center; the enlargement is already in
            // the ellipse size.
            Matrix newMatrix = new Matrix();
            newMatrix.Multiply(new Matrix(1, 0, 0, 1, -center.X, -center.Y), MatrixOrder.Append);
            newMatrix.Multiply(new Matrix(radCos, radSin, -radSin, radCos, 0, 0), MatrixOrder.Append);
            newMatrix.Multiply(new Matrix(1, 0, 0, 1, center.X, center.Y), MatrixOrder.Append);
            return new RadialGradientDirectBrush(blend, center, new Point(ellR, rR), focus, newMatrix);
        }
    }
}
