/*
 * Places an invisible marker in the layout flow that takes up no height. Measure is a resumable
 * state machine driven by the inherited _state. It creates a fake Area at the composition's
 * current insertion point, adds it to the composition's content and returns Ok, and it never asks
 * for a break. Process only notifies the visitor, since the element has no children.
 */
using Obmevel.Report.Projection;

namespace Obmevel.Report
{
    internal class Dummy : Element
    {
        public Dummy(Report report)
            : base(report)
        {
        }

        #region Element Members

        public override ElementType Type
        {
            get { return ElementType.Dummy; }
        }

        public override MeasureResult Measure(Composition composition, Obmevel.Graphics.IGraphics graphics, MeasureMode mode)
        {
            Area area = null;

            while (true)
            {
                switch (_state)
                {
                    case MeasureState.Start:
                        {
                            _freshBreak = false;

                            switch (mode)
                            {
                                case MeasureMode.Normal: _state = MeasureState.Create; break;
                                // In Flush mode the marker is placed only while the composition
                                // still has positive residual height; at zero or less the machine
                                // goes straight to End.
                                case MeasureMode.Flush: if (composition.ResidualHeight > 0.0f) _state = MeasureState.Create; else _state = MeasureState.End; break;
                                case MeasureMode.MasterFlush: _state = MeasureState.Create; break;
                            }
                        }
                        break;
                    case MeasureState.Create:
                        {
                            area = new Area();
                            area.Parent = composition;
                            area.Fake = true;
                            area.Left = composition.Scene.Left;
                            // Top is the scene top plus ActiveHeight, so the area sits just below
                            // the content already laid out; no width or height is set here.
                            area.Top = composition.Scene.Top + composition.ActiveHeight;
                            area.ResetScene();
                            _state = MeasureState.Layout;
                        }
                        break;
                    case MeasureState.Layout:
                        {
                            // ActiveHeight is not advanced, so the next element starts at the same
                            // top as this area.
                            composition.Content.Add(area);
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

        #endregion

        public override void Process(Visitor visitor)
        {
            visitor.Process(this);
            visitor.Exit(this);
        }
    }
}
