namespace Obmevel.Sparkle.Graphics
{
    /// <summary>
    /// 间接画笔。
    /// </summary>
    /// <remarks>
    /// 间接画笔无法直接绘图，需要转换为直接画笔才可用于绘图。
    /// </remarks>
    public abstract class IndirectBrush : Brush
    {
        /// <summary>
        /// 转换为直接画笔。
        /// </summary>
        /// <param name="x">边界 X 坐标。</param>
        /// <param name="y">边界 Y 坐标。</param>
        /// <param name="width">边界宽度。</param>
        /// <param name="height">边界高度。</param>
        /// <returns>转换后的直接画笔。</returns>
        public abstract DirectBrush Bound(float x, float y, float width, float height);

        /// <summary>
        /// 初始化 <see cref="IndirectBrush"/> 的新实例。
        /// </summary>
        protected IndirectBrush() { }
    }
}
