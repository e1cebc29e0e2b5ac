/*
 * Lays out a fixed image as one block that is placed whole and never split. The width is either
 * the image's pixel width converted to points or, with Stretch, the full scene width minus the
 * horizontal spacings; the height follows the image's aspect ratio. Measure runs a resumable state
 * machine on the inherited _state. In Normal mode it checks that the whole block fits the residual
 * height and returns BreakBefore if it does not. Otherwise it creates a fake ImageArea, adds it to
 * the composition and advances ActiveHeight.
 */
using Obmevel.Graphics;
using Obmevel.Report.Projection;
using Obmevel.Report.Projection.Image;
using Obmevel.Utils;

namespace Obmevel.Report
{
    internal class QuickImage : Block, IQuickImage
    {
        private Obmevel.Graphics.Image _value;
        private Color _transparentColor;
        /// <summary>
        /// Opacity passed to the ImageArea; the constructor starts it at 1.0.
        /// </summary>
        private float _alpha;
        private bool _stretch;

        public QuickImage(Report report, Obmevel.Graphics.Image value)
            : base(report)
        {
            _value = value;
            _alpha = 1.0f;
        }

        #region Element Members

        public override ElementType Type
        {
            get { return ElementType.QuickImage; }
        }

        #endregion

        #region IQuickImage Members

        /// <summary>
        /// Obtém o valor do elemento.
        /// </summary>
        public Obmevel.Graphics.Image Value
        {
            get { return _value; }
        }

        /// <summary>
        /// Obtém ou define a cor a ser considerada no processo de gerar transparência no valor.
        /// </summary>
        public Color TransparentColor
        {
            get { return _transparentColor; }
            set { _transparentColor = value; }
        }

        /// <summary>
        /// Obtém ou define o índice de transparência a ser utilizado na geração da imagem.
        /// </summary>
        public float Alpha
        {
            get { return _alpha; }
            set
            {
                // Both ends are accepted: 0.0 and 1.0 pass, while -0.01 or 1.01 throws and keeps
                // the previous value.
                if (value < 0.0f || value > 1.0f)
                    throw new System.ArgumentOutOfRangeException(null, "[0.0, 1.0]");

                _alpha = value;
            }
        }

        /// <summary>
        /// Obtém ou define um valor que indica se a imagem será esticada ou não, preenchendo o espaço do contêiner.
        /// </summary>
        public bool Stretch
        {
            get { return _stretch; }
            set { _stretch = value; }
        }

        /// <summary>
        /// Define a cor a ser considerada no processo de gerar transparência no valor.
        /// </summary>
        /// <param name="value">Representação textual da cor no formato {neither empty nor null}. * | Name | #ARGB | #RGB | Decimal | (Red, Green, Blue) | (Alpha, Red, Green, Blue) | (Alpha=Byte, Red=Byte, Green=Byte, Blue=Byte)</param>
        public void SetTransparentColor(string value)
        {
            if (value == null)
                throw new System.ArgumentNullException("value");

            // The match is exact and case-sensitive. Only "Auto" uses the image's pixel at (0, 0)
            // as the transparent color; any other text, including "auto", goes to Color.Parse.
            if (value == "Auto")
                _transparentColor = _value.GetPixel(0, 0);
            else _transparentColor = Color.Parse(value);
        }

        #endregion

        public override Bounds GetBounds(Composition composition, Obmevel.Graphics.IGraphics graphics)
        {
            float width = 0.0f;

            float borders = _spacings.Left + _spacings.Right;

            if (_stretch)
                width = composition.Scene.Width - borders;
            else width = Converter.PixelsToPoints(_value.Width);

            // Both values of Bounds are the same width plus spacings. For example, with Stretch, a
            // scene 500 wide and spacings of 10 and 10, the width is 480 and the result is
            // Bounds(500, 500). Unlike Measure, this method does not clamp a negative width.
            return new Bounds(width + borders, width + borders);
        }

        public override MeasureResult Measure(Composition composition, Obmevel.Graphics.IGraphics graphics, MeasureMode mode)
        {
            ImageArea image = null;

            float width = 0.0f;

            if (_stretch)
                width = composition.Scene.Width - _spacings.Left - _spacings.Right;
            else width = Converter.PixelsToPoints(_value.Width);

            if (width < 0.0f)
                width = 0.0f;

            float height = 0.0f;

            // Height keeps the image's aspect ratio: a 200 by 100 pixel image stretched to 480
            // points gets 100/200 × 480 = 240 points. A zero pixel width would divide by zero, so
            // in that case the raw pixel height is converted instead.
            if (_value.Width != 0)
                height = ((float)_value.Height / (float)_value.Width) * width;
            else height = Converter.PixelsToPoints(_value.Height);

            if (height < 0.0f)
                height = 0.0f;

            while (true)
            {
                switch (_state)
                {
                    case MeasureState.Start:
                        {
                            _freshBreak = false;

                            switch (mode)
                            {
                                case MeasureMode.Normal: _state = MeasureState.CheckOffset; break;
                                // Flush and MasterFlush skip CheckOffset, so the image is placed
                                // even when it is taller than the residual height; Flush still
                                // drops it when no residual height is left.
                                case MeasureMode.Flush: if (composition.ResidualHeight > 0.0f) _state = MeasureState.Create; else _state = MeasureState.End; break;
                                case MeasureMode.MasterFlush: _state = MeasureState.Create; break;
                            }
                        }
                        break;
                    case MeasureState.FreshBreak:
                        {
                            // Reached on the call after BreakBefore; the flag records that
                            // measuring resumed after a break, and the same mode dispatch as Start
                            // follows.
                            _freshBreak = true;

                            switch (mode)
                            {
                                case MeasureMode.Normal: _state = MeasureState.CheckOffset; break;
                                case MeasureMode.Flush: if (composition.ResidualHeight > 0.0f) _state = MeasureState.Create; else _state = MeasureState.End; break;
                                case MeasureMode.MasterFlush: _state = MeasureState.Create; break;
                            }
                        }
                        break;
                    case MeasureState.CheckOffset:
                        {
                            float target = height + _spacings.Top + _spacings.Bottom;

                            // The fit test uses the full block height, including top and bottom
                            // spacings. On failure the state stays at FreshBreak, so the next
                            // call, made after the caller has opened new space, runs the check
                            // again.
                            if (composition.ResidualHeight < target)
                            {
                                _state = MeasureState.FreshBreak;
                                return MeasureResult.BreakBefore;
                            }

                            _state = MeasureState.Create;
                        }
                        break;
                    case MeasureState.Create:
                        {
                            image = new ImageArea(_value, _transparentColor, _alpha, false);
                            image.Fake = true;
                            image.Parent = composition;
                            // The image is offset by the left and top spacings, and ActiveHeight
                            // pushes it below the content already laid out.
                            image.Left = composition.Scene.Left + _spacings.Left;
                            image.Top = composition.Scene.Top + composition.ActiveHeight + _spacings.Top;
                            image.Width = width;
                            image.Height = height;
                            image.Spacings = _spacings;
                            image.ResetScene();
                            _state = MeasureState.Layout;
                        }
                        break;
                    case MeasureState.Layout:
                        {
                            composition.Content.Add(image);
                            // Advances the insertion point by the same amount that CheckOffset
                            // tested as the target.
                            composition.ActiveHeight += height + _spacings.Top + _spacings.Bottom;
                            _state = MeasureState.End;
                        }
                        break;
                    case MeasureState.End:
                        {
                            return MeasureResult.Ok;
                        }
                }
            }
        }

        public override void Process(Visitor visitor)
        {
            visitor.Process(this);
            visitor.Exit(this);
        }
    }
}
