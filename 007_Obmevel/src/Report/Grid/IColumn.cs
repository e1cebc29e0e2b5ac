/*
 * Describes a grid column with its owning IGrid, a Width and horizontal spacings.
 */
namespace Obmevel.Report.Grid
{
    public interface IColumn : IElement
    {
        IGrid Grid { get; }

        Width Width { get; set; }

        HorizontalSpacings Spacings { get; set; }
    }
}
