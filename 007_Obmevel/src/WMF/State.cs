/*
 * Holds the current drawing state while a metafile is played back. It keeps the selected font,
 * brush and pen, the text and background settings, and the values that map logical coordinates to
 * output coordinates. Assign copies every field from another state, so a caller can take a
 * snapshot of the state and restore it. TranslateX and TranslateY apply the mapping to single
 * coordinates.
 */
namespace Obmevel.WMF
{
    internal class State
    {
        #region Fields

        private Font _font;
        private Brush _brush;
        private Pen _pen;

        private Graphics.Point _position;
        private Graphics.Color _textColor;
        private Graphics.Color _backColor;
        private short _backMode;
        private short _textAlignment;
        private short _characterExtra;

        /// <summary>
        /// Output origin that each translated coordinate is added to.
        /// </summary>
        private float _x;
        private float _y;
        /// <summary>
        /// Logical origin, subtracted from each coordinate before scaling.
        /// </summary>
        private float _offsetX;
        private float _offsetY;
        /// <summary>
        /// Logical extent. Coordinates are divided by it, so it defaults to 1 and must not be zero,
        /// or translation yields infinity or NaN.
        /// </summary>
        private float _extentX;
        private float _extentY;
        private float _scaleX;
        private float _scaleY;

        #endregion

        #region Constructor

        /// <summary>
        /// With these defaults, origins 0 and scale and extent 1, TranslateX(v) and TranslateY(v)
        /// return v unchanged.
        /// </summary>
        public State()
        {
            _position = new Graphics.Point(0, 0);
            _textColor = Graphics.Colors.Black;
            _backColor = Graphics.Colors.White;
            _backMode = 2; // OPAQUE
            _extentX = 1;
            _extentY = 1;
            _scaleX = 1;
            _scaleY = 1;
        }

        #endregion

        #region Properties

        public Font Font
        {
            get { return _font; }
            set { _font = value; }
        }
        public Brush Brush
        {
            get { return _brush; }
            set { _brush = value; }
        }
        public Pen Pen
        {
            get { return _pen; }
            set { _pen = value; }
        }

        public Graphics.Point Position
        {
            get { return _position; }
            set { _position = value; }
        }
        public Graphics.Color TextColor
        {
            get { return _textColor; }
            set { _textColor = value; }
        }
        public Graphics.Color BackColor
        {
            get { return _backColor; }
            set { _backColor = value; }
        }
        public short BackMode
        {
            get { return _backMode; }
            set { _backMode = value; }
        }
        public short TextAlignment
        {
            get { return _textAlignment; }
            set { _textAlignment = value; }
        }
        public short CharacterExtra
        {
            get { return _characterExtra; }
            set { _characterExtra = value; }
        }
        public float X
        {
            get { return _x; }
            set { _x = value; }
        }
        public float Y
        {
            get { return _y; }
            set { _y = value; }
        }
        public float OffsetX
        {
            get { return _offsetX; }
            set { _offsetX = value; }
        }
        public float OffsetY
        {
            get { return _offsetY; }
            set { _offsetY = value; }
        }
        public float ExtentX
        {
            get { return _extentX; }
            set { _extentX = value; }
        }
        public float ExtentY
        {
            get { return _extentY; }
            set { _extentY = value; }
        }
        public float ScaleX
        {
            get { return _scaleX; }
            set { _scaleX = value; }
        }
        public float ScaleY
        {
            get { return _scaleY; }
            set { _scaleY = value; }
        }

        #endregion

        #region Methods

        /// <summary>
        /// Copies every field; the font, brush and pen objects are shared with the source rather
        /// than cloned. A null source leaves this state unchanged.
        /// </summary>
        public void Assign(State state)
        {
            if (state != null)
            {
                _font = state.Font;
                _brush = state.Brush;
                _pen = state.Pen;

                _position = state.Position;
                _textColor = state.TextColor;
                _backColor = state.BackColor;
                _backMode = state.BackMode;
                _textAlignment = state.TextAlignment;
                _characterExtra = state.CharacterExtra;

                _x = state.X;
                _y = state.Y;
                _offsetX = state.OffsetX;
                _offsetY = state.OffsetY;
                _extentX = state.ExtentX;
                _extentY = state.ExtentY;
                _scaleX = state.ScaleX;
                _scaleY = state.ScaleY;
            }
        }

        /// <summary>
        /// Maps a logical x into output space. For example, x 10, offsetX 100, scaleX 2, extentX 50
        /// and value 150 give 10 + (150 - 100) * 2 / 50 = 12.
        /// </summary>
        public float TranslateX(float value)
        {
            return _x + (value - _offsetX) * _scaleX / _extentX;
        }
        /// <summary>
        /// Same mapping on the vertical axis using the y fields; a negative scaleY or extentY flips
        /// the axis.
        /// </summary>
        public float TranslateY(float value)
        {
            return _y + (value - _offsetY) * _scaleY / _extentY;
        }

        #endregion
    }
}
