/*
 * Describes an elliptical gradient by a colour blend, an angle in degrees, and a centre, radius
 * and focus given as fractions. Bound converts it into a RadialGradientDirectBrush for a
 * rectangle. It grows the rectangle to the box of it turned by the angle and resolves the
 * fractions inside that box. It then enlarges the ellipse to reach the box's farthest corner and
 * remaps the blend offsets so colours keep their distances from the centre.
 */
using System;

namespace Obmevel.Sparkle.Graphics
{
    /// <summary>
    /// 径向渐变画刷。
    /// </summary>
    public class RadialGradientBrush : IndirectBrush
    {
        private ColorBlend _blend;
        private float _angle;
        /// <summary>
        /// Center, radius and focus are fractions of the turned box that Bound computes, not
        /// coordinates. The (0.5, 0.5) defaults put centre and focus in the middle and make each
        /// radius half the box.
        /// </summary>
        private Point _center;
        private Point _radius;
        private Point _focus;

        /// <summary>
        /// 初始化 <see cref="RadialGradientBrush"/> 的新实例。
        /// </summary>
        /// <param name="startColor">渐变起始颜色。</param>
        /// <param name="endColor">渐变结束颜色。</param>
        public RadialGradientBrush(Color startColor, Color endColor)
            : this(new ColorBlend(startColor, endColor), 0.0f)
        { }

        /// <summary>
        /// 初始化 <see cref="RadialGradientBrush"/> 的新实例。
        /// </summary>
        /// <param name="startColor">渐变起始颜色。</param>
        /// <param name="endColor">渐变结束颜色。</param>
        /// <param name="angle">渐变延伸角度。</param>
        public RadialGradientBrush(Color startColor, Color endColor, float angle)
            : this(new ColorBlend(startColor, endColor), angle)
        { }

        /// <summary>
        /// 初始化 <see cref="RadialGradientBrush"/> 的新实例。
        /// </summary>
        /// <param name="startColor">渐变起始颜色。</param>
        /// <param name="endColor">渐变结束颜色。</param>
        /// <param name="angle">渐变延伸角度。</param>
        /// <param name="center">渐变中心点。</param>
        /// <param name="radius">渐变半径。</param>
        /// <param name="focus">高光中心点。</param>
        public RadialGradientBrush(Color startColor, Color endColor, float angle, Point center, Point radius, Point focus)
            : this(new ColorBlend(startColor, endColor), angle, center, radius, focus)
        { }

        /// <summary>
        /// 初始化 <see cref="RadialGradientBrush"/> 的新实例。
        /// </summary>
        /// <param name="blend">渐变颜色混合器。</param>
        /// <param name="angle">渐变延伸角度。</param>
        public RadialGradientBrush(ColorBlend blend, float angle)
            : this(blend, angle, new Point(0.5f, 0.5f), new Point(0.5f, 0.5f), new Point(0.5f, 0.5f))
        { }

        /// <summary>
        /// 初始化 <see cref="RadialGradientBrush"/> 的新实例。
        /// </summary>
        /// <param name="blend">渐变颜色混合器。</param>
        /// <param name="angle">渐变延伸角度。</param>
        /// <param name="center">渐变中心点。</param>
        /// <param name="radius">渐变半径。</param>
        /// <param name="focus">高光中心点。</param>
        public RadialGradientBrush(ColorBlend blend, float angle, Point center, Point radius, Point focus)
        {
            if (blend == null) throw new System.ArgumentNullException("blend");
            if (center == null) throw new System.ArgumentNullException("center");
            if (radius == null) throw new System.ArgumentNullException("radius");
            if (focus == null) throw new System.ArgumentNullException("focus");

            _blend = blend;
            _angle = angle;
            _center = center;
            _radius = radius;
            _focus = focus;
        }

        internal override BrushType Type
        {
            get { return BrushType.RadialGradient; }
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
        /// 获取渐变中心点。
        /// </summary>
        public Point Center
        {
            get { return _center; }
        }

        /// <summary>
        /// 获取渐变半径。
        /// </summary>
        public Point Radius
        {
            get { return _radius; }
        }

        /// <summary>
        /// 获取高光中心点。
        /// </summary>
        public Point Focus
        {
            get { return _focus; }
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
            // At least two colour entries are required, and this is checked on every call rather
            // than at construction.
            if (_blend.Count < 2) throw new ArgumentOutOfRangeException("Blend.Count", "[2, ..]");

            // 计算倾斜渐变的总坐标
            double rf = _angle * System.Math.PI / 180;
            float cos = (float)System.Math.Cos(rf), sin = (float)System.Math.Sin(rf);
            // swidth and sheight are the size of the rectangle's box after turning it by the
            // angle. x and y then move left and up by half the growth, so that box shares the
            // rectangle's centre. At 0 degrees nothing moves.
            float swidth = (float)(width * System.Math.Abs(cos) + height * System.Math.Abs(sin));
            float sheight = (float)(width * System.Math.Abs(sin) + height * System.Math.Abs(cos));
            x -= (swidth - width) / 2;
            y -= (sheight - height) / 2;

            // 计算总坐标范围内的中心点、高光点和半径
            Point center = new Point(x + swidth * _center.X, y + sheight * _center.Y);
            Point focus = new Point(x + swidth * _focus.X, y + sheight * _focus.Y);
            float radiusX = swidth * _radius.X;
            float radiusY = sheight * _radius.Y;
            float nratio = radiusY / radiusX; // 纵横比例

            // 计算从半径向两端最远放大到超过整个范围需要的长度
            float rScaleX = System.Math.Max(x + swidth - center.X, center.X - x);
            float rScaleY = System.Math.Max(y + sheight - center.Y, center.Y - y);
            float rScaleYR = rScaleY / nratio;
            float rScale = (float)System.Math.Sqrt((rScaleX * rScaleX) + (rScaleYR * rScaleYR));
            float nScaleY = rScale * nratio;

            ColorBlend nBlend = new ColorBlend();
            ColorBlend cBlend = _blend.Complete();
            // 传递在范围之外的尾迹
            int i = cBlend.Count - 1;
            // The last colour sits at offset 0 and again at its mapped offset below, so it fills
            // the span beyond the original radius.
            nBlend.Add(cBlend[i].Color, 0.0f);
            // 绘制非线性渐变区域
            float nx = radiusX / rScale;
            float nxx = 1 - nx;
            for (; i >= 0; i--)
            {
                ColorBlend.Entry entry = cBlend[i];
                nBlend.Add(entry.Color, (1 - entry.Offset) * nx + nxx);
            }
            Matrix matrix = new Matrix();
            // This only rotates about the centre; the stretch lives in the radii passed to the
            // direct brush, and the focus stays in box coordinates.
            matrix.Multiply(new Matrix(1, 0, 0, 1, -center.X, -center.Y), MatrixOrder.Append);
            matrix.Multiply(new Matrix(cos, sin, -sin, cos, 0, 0), MatrixOrder.Append);
            matrix.Multiply(new Matrix(1, 0, 0, 1, center.X, center.Y), MatrixOrder.Append);
            return new RadialGradientDirectBrush(nBlend, center, new Point(rScale, nScaleY), focus, matrix);
        }
    }
}
