namespace Obmevel.Report.Grid
{
    /// <summary>
    /// Hands a row template selector new templates of the grid.
    /// </summary>
    internal class RowTemplateFactory : IRowTemplateFactory
    {
        private Grid _grid;

        public RowTemplateFactory(Grid grid)
        {
            _grid = grid;
        }

        public IRowTemplate CreateRowTemplate()
        {
            return new RowTemplate(_grid.Report, _grid, _grid);
        }
    }
}
