/*
 * Describes one column of a flow. It links back to the owning IFlow and holds width, alignment,
 * borders, horizontal spacings, paddings, background and foreground.
 */
using Obmevel.Graphics;

namespace Obmevel.Report.Flow
{
    public interface IColumn : IElement
    {
        IFlow Flow { get; }

        Width Width { get; set; }

        Alignment Alignment { get; set; }

        Borders Borders { get; set; }

        HorizontalSpacings Spacings { get; set; }

        Paddings Paddings { get; set; }

        Background Background { get; set; }

        Foreground Foreground { get; set; }
    }
}
