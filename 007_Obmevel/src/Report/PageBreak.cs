/*
 * A page-break element whose Measure result depends on a one-shot flag and on page parity. On the
 * first Measure call after construction or Reset, it returns Some unless its master range matches
 * the current page's parity. Every later call returns All. Visitors see it as a leaf: Process is
 * followed directly by Exit.
 */
namespace Obmevel.Report
{
    using Obmevel.Report.Projection;
    using Obmevel.Graphics;

    internal class PageBreak : Element, IPageBreak
    {
        /// <summary>
        /// The constructor sets this to MasterRange.All, which falls to the default case in Measure
        /// and so gives Some on the first call.
        /// </summary>
        private MasterRange _range;

        /// <summary>
        /// Set on the first Measure call and cleared only by Reset, so the range test runs once per
        /// layout pass.
        /// </summary>
        private bool _measured;

        public PageBreak(Report report, IElement parent) : base(report, parent)
        {
            _range = MasterRange.All;
        }

        /*************************IPageBreak*************************/

        public override ElementType Type
        {
            get { return ElementType.PageBreak; }
        }

        public MasterRange Range
        {
            get { return _range; }
            set { _range = value; }
        }

        public override MeasureResult Measure(Composition composition, IGraphics graphics, bool breakApart)
        {
            if (!_measured)
            {
                _measured = true;
                // Example: with Range Odd, RelativeIndex 4 gives 4 % 2 == 0 and returns Some,
                // while RelativeIndex 3 breaks out to All. Even is the mirror case. Any other
                // range returns Some.
                switch (_range)
                {
                    case MasterRange.Even:
                        if (composition.Page.RelativeIndex % 2 != 0)
                            return MeasureResult.Some;
                        break;
                    case MasterRange.Odd:
                        if (composition.Page.RelativeIndex % 2 == 0)
                            return MeasureResult.Some;
                        break;
                    default:
                        return MeasureResult.Some;
                }
            }
            return MeasureResult.All;
        }

        /*************************Reset*************************/

        public override void Reset()
        {
            // Clearing the flag lets the next pass evaluate the range test again before the base
            // state is reset.
            _measured = false;
            base.Reset();
        }
     
        /*************************Processing*************************/

        public override void Process(IVisitor visitor)
        {
            visitor.Process(this);
            visitor.Exit(this);
        }
    }
}
