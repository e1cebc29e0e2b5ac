/*
 * Holds a resolved linear gradient: the colour blend, the rectangle it spans and the transform
 * produced for it by LinearGradientBrush.Bound. The constructor rejects null for all three, and
 * the class exposes them only through read-only properties.
 */
using System;

namespace Obmevel.Sparkle.Graphics
{
    /// <summary>
    /// 线性渐变画刷(直接)。
    /// </summary>
    public class LinearGradientDirectBrush : DirectBrush
    {
        private ColorBlend _blend;
        private Rectangle _rectangle;
        /// <summary>
        /// From LinearGradientBrush.Bound, this is a scale and rotation about the centre of the
        /// rectangle stored beside it.
        /// </summary>
        private Matrix _transform;

        /// <summary>
        /// 初始化 <see cref="LinearGradientDirectBrush"/> 的新实例。
        /// </summary>
        /// <param name="blend">颜色混合器。</param>
        /// <param name="rectangle">坐标范围。</param>
        /// <param name="transform">坐标转换矩阵。</param>
        public LinearGradientDirectBrush(ColorBlend blend, Rectangle rectangle, Matrix transform)
        {
            // Only nullness is checked here; the blend's entry count is checked earlier, by Bound.
            if (blend == null) throw new System.ArgumentNullException("blend");
            if (rectangle == null) throw new System.ArgumentNullException("rectangle");
            if (transform == null) throw new System.ArgumentNullException("transform");

            _blend = blend;
            _rectangle = rectangle;
            _transform = transform;
        }

        internal override BrushType Type
        {
            get { return BrushType.LinearGradientDirect; }
        }

        /// <summary>
        /// 获取线性渐变画刷的颜色混合器。
        /// </summary>
        public ColorBlend Blend
        {
            get { return _blend; }
        }

        /// <summary>
        /// 获取颜色混合范围。
        /// </summary>
        public Rectangle Rectangle
        {
            get { return _rectangle; }
        }

        /// <summary>
        /// 获取坐标转移矩阵。
        /// </summary>
        public Matrix Transform
        {
            get { return _transform; }
        }
    }
}
