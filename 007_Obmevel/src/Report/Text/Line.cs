/*
 * Holds one laid-out line of text: the units placed on it and its measured geometry. Every value
 * except the unit list is set from outside by the layout code, so this class enforces no relation
 * between them.
 */
namespace Obmevel.Report.Text
{
    class Line
    {
        private UnitCollection _units;
        private float _indent;
        private float _width;
        private float _height;
        private float _ascent;
        private float _activeWidth;
        private int _activeCount;
        private bool _wrapped;

        public Line()
        {
            // The list is created once and has no setter, so callers add units to this instance
            // rather than replacing it.
            _units = new UnitCollection();
        }

        /// <summary>
        /// 单元集
        /// </summary>
        public UnitCollection Units
        {
            get { return _units; }
        }

        /// <summary>
        /// 缩进
        /// </summary>
        public float Indent
        {
            get { return _indent; }
            set { _indent = value; }
        }

        /// <summary>
        /// 行宽度
        /// </summary>
        public float Width
        {
            get { return _width; }
            set { _width = value; }
        }

        /// <summary>
        /// 行高度
        /// </summary>
        public float Height
        {
            get { return _height; }
            set { _height = value; }
        }

        /// <summary>
        /// 行基线
        /// </summary>
        public float Ascent
        {
            get { return _ascent; }
            set { _ascent = value; }
        }

        /// <summary>
        /// 当前行已用宽度
        /// </summary>
        public float ActiveWidth
        {
            // Nothing here keeps ActiveWidth or ActiveCount in step with Units; whoever adds units
            // must update both.
            get { return _activeWidth; }
            set { _activeWidth = value; }
        }

        /// <summary>
        /// 当前行坐标数量
        /// </summary>
        public int ActiveCount
        {
            get { return _activeCount; }
            set { _activeCount = value; }
        }

        /// <summary>
        /// 是否对行内容提前进行了批量换行
        /// </summary>
        public bool Wrapped
        {
            // Starts false; only callers set it.
            get { return _wrapped; }
            set { _wrapped = value; }
        }
    }
}
