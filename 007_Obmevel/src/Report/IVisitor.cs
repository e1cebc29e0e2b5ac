/*
 * Declares a visitor over the report element tree, with one Process and one Exit overload for each
 * element kind. The kinds run from the report and its sections, section headers, footers,
 * watermarks and decorations down to text blocks, grids, slots, lists, trees, flows, shapes,
 * canvases, repeaters and page elements. Every kind has both methods, so an implementation can
 * pair work in Process with matching work in Exit. The overload is chosen at compile time from the
 * argument's static type, so code holding only an IElement must cast, or have the element
 * dispatch, to reach a specific one.
 */
using Obmevel.Report.Shapes;

namespace Obmevel.Report
{
    public interface IVisitor
    {
        void Process(Obmevel.Report.Report report);
        void Exit(Obmevel.Report.Report report);

        void Process(Section.ISection section);
        void Exit(Section.ISection section);

        void Process(Section.IHeader header);
        void Exit(Section.IHeader header);

        void Process(Section.IFooter footer);
        void Exit(Section.IFooter footer);

        void Process(Section.IWatermark watermark);
        void Exit(Section.IWatermark watermark);

        void Process(Section.IDecoration decoration);
        void Exit(Section.IDecoration decoration);

        /// <summary>
        /// The text element is written in full as Obmevel.Report.Text.IText. The inline members of
        /// a text come from Text.Blocks: runs, binders, spacers, images, metafiles, plots and flow
        /// controls.
        /// </summary>
        void Process(Obmevel.Report.Text.IText text);
        void Exit(Obmevel.Report.Text.IText text);

        void Process(Text.Blocks.IRun run);
        void Exit(Text.Blocks.IRun run);

        void Process(Text.Blocks.IBinder binder);
        void Exit(Text.Blocks.IBinder binder);

        void Process(Text.Blocks.ISpacer spacer);
        void Exit(Text.Blocks.ISpacer spacer);

        void Process(Text.Blocks.IImage image);
        void Exit(Text.Blocks.IImage image);

        void Process(Text.Blocks.IMetafile metafile);
        void Exit(Text.Blocks.IMetafile metafile);

        void Process(Text.Blocks.IPlot plot);
        void Exit(Text.Blocks.IPlot plot);

        void Process(Text.Blocks.IFlowControl control);
        void Exit(Text.Blocks.IFlowControl control);

        /// <summary>
        /// Unqualified IImage and IMetafile resolve to the Obmevel.Report types, not the inline
        /// text blocks above.
        /// </summary>
        void Process(IImage image);
        void Exit(IImage image);

        void Process(IMetafile metafile);
        void Exit(IMetafile metafile);

        void Process(IFrame frame);
        void Exit(IFrame frame);

        void Process(IGroup group);
        void Exit(IGroup group);

        void Process(Grid.IGrid grid);
        void Exit(Grid.IGrid grid);

        /// <summary>
        /// Several names repeat across namespaces and get separate overloads. These are
        /// Grid.IColumn and Flow.IColumn, Grid.IHeader and Section.IHeader, Grid.IFooter and
        /// Section.IFooter, Grid.ICell and Slot.ICell, and List.IItemTemplate and
        /// Repeater.IItemTemplate.
        /// </summary>
        void Process(Grid.IColumn column);
        void Exit(Grid.IColumn column);

        void Process(Grid.IHeader header);
        void Exit(Grid.IHeader header);

        void Process(Grid.IFooter footer);
        void Exit(Grid.IFooter footer);

        /// <summary>
        /// Row templates have their own pair, separate from the rows of the same grid.
        /// </summary>
        void Process(Grid.IRowTemplate template);
        void Exit(Grid.IRowTemplate template);

        void Process(Grid.IRow row);
        void Exit(Grid.IRow row);

        void Process(Grid.ICell cell);
        void Exit(Grid.ICell cell);

        void Process(Slot.ISlot slot);
        void Exit(Slot.ISlot slot);

        void Process(Slot.ICell cell);
        void Exit(Slot.ICell cell);

        void Process(List.IList list);
        void Exit(List.IList list);

        /// <summary>
        /// A list has three node kinds with separate pairs: the list itself, its item templates and
        /// its items.
        /// </summary>
        void Process(List.IItemTemplate template);
        void Exit(List.IItemTemplate template);

        void Process(List.IItem item);
        void Exit(List.IItem item);

        void Process(Tree.ITree tree);
        void Exit(Tree.ITree tree);

        void Process(Tree.INode node);
        void Exit(Tree.INode node);

        void Process(Flow.IFlow flow);
        void Exit(Flow.IFlow flow);

        void Process(Flow.IColumn column);
        void Exit(Flow.IColumn column);

        /// <summary>
        /// Flow.IColumnBreak is the type returned by IFlow.AddColumnBreak.
        /// </summary>
        void Process(Flow.IColumnBreak columnBreak);
        void Exit(Flow.IColumnBreak columnBreak);

        void Process(ISite site);
        void Exit(ISite site);

        void Process(ILabel label);
        void Exit(ILabel label);

        void Process(ILine line);
        void Exit(ILine line);

        void Process(IPolyline polyline);
        void Exit(IPolyline polyline);

        void Process(IPolygon polygon);
        void Exit(IPolygon polygon);

        void Process(IRectangle rectangle);
        void Exit(IRectangle rectangle);

        void Process(IEllipse ellipse);
        void Exit(IEllipse ellipse);

        void Process(IArc arc);
        void Exit(IArc arc);

        void Process(IPie pie);
        void Exit(IPie pie);

        void Process(IPath path);
        void Exit(IPath path);

        void Process(ICanvas canvas);
        void Exit(ICanvas canvas);

        void Process(Repeater.IRepeater repeater);
        void Exit(Repeater.IRepeater repeater);

        void Process(Repeater.IItemTemplate template);
        void Exit(Repeater.IItemTemplate template);

        /// <summary>
        /// These pairs cover the element types returned by AddPageNumber, AddPageReference,
        /// AddPageBreak and AddGap on the container interfaces.
        /// </summary>
        void Process(IPageNumber pageNumber);
        void Exit(IPageNumber pageNumber);

        void Process(IPageReference pageReference);
        void Exit(IPageReference pageReference);

        void Process(IPageBreak pageBreak);
        void Exit(IPageBreak pageBreak);

        void Process(IGap gap);
        void Exit(IGap gap);
    }
}
