/*
 * Renders RTF text into bitmaps and lays each bitmap out as an ImageArea, splitting long text
 * across several Measure calls. The constructor loads the text into a micrtf instance with a white
 * background. Measure asks micrtf.GetbmpRendered to draw, from the current start character,
 * whatever fits the available width and residual height. When the renderer reports that text
 * remains, Measure stores where drawing stopped as the next start and returns ContentBreak, so the
 * next call continues from there. The borders, paddings and background inherited from
 * DecoratedBlock are assigned to each image.
 */
using Obmevel.Graphics;
using Obmevel.Report.Projection;
using Obmevel.Report.Projection.Image;
using Obmevel.Utils;
using System;
using System.Drawing;
using System.Windows.Forms;


using Obmevel.RTF;


namespace Obmevel.Report
{
    internal class RtfAsImage : DecoratedBlock, IRtfAsImage
    {
        private Obmevel.Graphics.Image _value;
        private Obmevel.Graphics.Color _transparentColor;
        private float _alpha;
        
        private bool mivblnMaximaResolucion;
        private string mivrtf;
        /// <summary>
        /// Holds the RTF text; Measure also reads its Text to skip the element when there is only
        /// whitespace.
        /// </summary>
        private Obmevel.RTF.micrtf micrtf;
        /// <summary>
        /// First character to render on the next Measure call; it starts at 0 and moves forward
        /// after each ContentBreak.
        /// </summary>
        private int mivnumCharFrom;
        /// <summary>
        /// Set by GetbmpRendered to where rendering stopped; it is -1 until the first render.
        /// </summary>
        private int mivnumLastChar;
        /// <summary>
        /// When not null, this buffer is attached to every image created in Measure.
        /// </summary>
        private FileBuffer mioFB = null;

        public RtfAsImage(Report report, string vivrtf, bool vivblnMaximaResolucion, FileBuffer vioFB)
            : base(report)
        {
            mivrtf = vivrtf;
            _width = new MaxWidth();
            mivblnMaximaResolucion = vivblnMaximaResolucion;
            _alpha = 1.0f;

            mioFB = vioFB;
            micrtf = new Obmevel.RTF.micrtf();
            micrtf.Rtf = mivrtf;
            micrtf.BackColor = System.Drawing.Color.White;
            mivnumCharFrom = 0;
            mivnumLastChar = -1;


        }


        #region Element Members

        public override ElementType Type
        {
            get { return ElementType.Image; }
        }

        #endregion

        #region IRtfAsImage Members

        /// <summary>
        /// Obtém o valor do elemento.
        /// </summary>
        public Obmevel.Graphics.Image Value
        {
            get { return _value; }

        }

        public FileBuffer ioFB      { set { mioFB = value; } }
        



         /// <summary>
         /// Obtém ou define a cor a ser considerada no processo de gerar transparência no valor.
         /// </summary>
        public Obmevel.Graphics.Color TransparentColor
        {
            get { return _transparentColor; }
            set { _transparentColor = value; }
        }



        /// <summary>
        /// Obtém ou define un valor que indica que la imagen se generará al máximo de resolución, o se usará la resolución que viene en la imagen
        /// </summary>
        public bool ivblnMaximaResolucion
        {
            get { return mivblnMaximaResolucion; }
            set { mivblnMaximaResolucion = value; }
        }

        #endregion

        public override Bounds GetBounds(Composition composition, IGraphics graphics)
        {
            float width = 0.0f;
            float height = 0.0f;

            float borders = _spacings.Left + _spacings.Right;

            // Width stays 0 and the second value is the full scene width. With a scene 500 wide
            // and spacings of 10 and 10, this returns Bounds(20, 500).
            height = composition.Scene.Width - borders;



            return new Bounds(width + borders, height + borders);
        }

        public override MeasureResult Measure(Composition composition, Obmevel.Graphics.IGraphics graphics, MeasureMode mode)
        {
            // Set only through the out parameter of GetbmpRendered and reset to false on every
            // call, so Layout reports ContentBreak only for an image rendered in this call.
            bool mblnContinua = false;
            ImageArea image = null;

            float width = 0.0f;

            // Width and height are recomputed from the composition on every call and ignore the
            // Width and Height properties, so a continuation after a break takes the size of the
            // new space.
            width = composition.Scene.Width - _spacings.Left - _spacings.Right;

            if (width < 0.0f)   width = 0.0f;

            float height = 0.0f;

            height = composition.ResidualHeight - _spacings.Top - _spacings.Bottom;

            if (height < 0.0f)  height = 0.0f;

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
                                case MeasureMode.Flush: if (composition.ResidualHeight > 0.0f) _state = MeasureState.Create; else _state = MeasureState.End; break;
                                case MeasureMode.MasterFlush: _state = MeasureState.Create; break;
                            }
                        }
                        break;
                    case MeasureState.FreshBreak:
                        {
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
                            // Height is the residual height minus the vertical spacings, so the
                            // target equals the residual height whenever that height is positive.
                            // The check fails only when the spacings exceed the space: a residual
                            // of 30 with spacings of 20 and 20 clamps height to 0, gives a target
                            // of 40 and returns BreakBefore.
                            float target = height + _spacings.Top + _spacings.Bottom;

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
                            // Empty or whitespace-only text produces no image; the machine jumps
                            // to End and returns Ok without adding content.
                            if (micrtf.Text.Trim() == "")
                            {
                                _state = MeasureState.End;
                                continue;
                            }

                            float mflReduccionH;
                            float mflReduccionW;

                            // Width and height are converted to twips and truncated to Int32. The
                            // renderer returns the bitmap, the stop position, whether text remains
                            // and two factors applied below.
                            System.Drawing.Image imagen = micrtf.GetbmpRendered(ivblnMaximaResolucion, (Int32)Converter.PointsToTwips(width), (Int32)Converter.PointsToTwips(height), mivnumCharFrom, out mivnumLastChar, out mblnContinua, out mflReduccionH, out mflReduccionW);

                            // The final size is the bitmap's pixel size converted to points and
                            // scaled by the renderer's factors, so it can differ from the space
                            // offered.
                            height = Converter.PixelsToPoints(imagen.Height) * mflReduccionH;
                            width = Converter.PixelsToPoints(imagen.Width) * mflReduccionW;

                            Obmevel.Graphics.Image img = new Obmevel.Graphics.Image(imagen);



                            if (mioFB != null) { img.Attach(mioFB); }

                            image = new ImageArea(img, _transparentColor, _alpha, false);
                            image.Parent = composition;
                            image.Left = composition.Scene.Left;
                            image.Top = composition.Scene.Top;
                            image.Width = width;
                            image.Height = height;
                            image.Borders = _borders;
                            image.Spacings = _spacings;
                            image.Paddings = _paddings;
                            image.Background = _background;

                            // Without a panel, the image flows below earlier content with the
                            // spacings applied. With a panel, its attached Left, Top and Angle
                            // values, each defaulting to 0, position and rotate it instead.
                            if (_panel == null)
                            {
                                image.Left += _spacings.Left;
                                image.Top += composition.ActiveHeight + _spacings.Top;
                            }
                            else
                            {
                                PropertyCollection properties = _panel.AttachedProperties[this];
                                image.Left += properties.GetValue("Left", 0.0f);
                                image.Top += properties.GetValue("Top", 0.0f);
                                image.RotationAngle = properties.GetValue("Angle", 0.0f);
                            }

                            image.ResetScene();
                            _state = MeasureState.Layout;
                        }
                        break;
                    case MeasureState.Layout:
                        {
                            composition.Content.Add(image);

                            // Only flowing images advance ActiveHeight; images placed by a panel
                            // take up no vertical space in the flow.
                            if (_panel == null)
                                composition.ActiveHeight += height + _spacings.Top + _spacings.Bottom;

                            if (mblnContinua)
                            {
                                // In Normal mode the next call goes from FreshBreak through
                                // CheckOffset and then renders again from this stored character.
                                mivnumCharFrom = mivnumLastChar;
                                _state = MeasureState.FreshBreak;
                                return MeasureResult.ContentBreak;
                            }
                            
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
