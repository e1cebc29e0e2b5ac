/*
 * Provides a do-nothing base for IVisitor implementations. Each entry point that takes an element
 * interface casts its argument to the matching concrete class and forwards it to a virtual
 * overload of the same name whose body is empty. A subclass therefore overrides only the
 * concrete-class overloads for the elements it cares about, and all other calls quietly do
 * nothing. Every element type gets a Process and Exit pair routed the same way, while Report is
 * taken directly as its concrete class. Because of the casts, an interface implemented by any
 * other class fails with InvalidCastException before any override runs.
 */
namespace Obmevel.Report
{
    /// <summary>
    /// The class is abstract but declares no abstract members, so a subclass inherits a working
    /// IVisitor implementation and overrides only what it needs.
    /// </summary>
    internal abstract class Visitor: IVisitor
    {
        /// <summary>
        /// Report has no interface overload and no cast, so overriding this method and its Exit
        /// partner is enough to act on the report itself.
        /// </summary>
        public virtual void Process(Report _)
        {}

        public virtual void Exit(Report _)
        {}

        /// <summary>
        /// The cast to Section is what binds the call to the concrete overload below. Passing the
        /// ISection argument unchanged would make overload resolution pick this same method again,
        /// and it would recurse until the stack overflows. A null argument passes through the cast
        /// and reaches the concrete overload as null. An ISection that is not a Section throws
        /// InvalidCastException.
        /// </summary>
        public void Process(Obmevel.Report.Section.ISection _)
        {
            this.Process((Obmevel.Report.Section.Section)_);
        }

        /// <summary>
        /// Empty by default. A subclass reacts to a section by overriding this concrete overload,
        /// because the interface overload above is not virtual and cannot be overridden.
        /// </summary>
        public virtual void Process(Obmevel.Report.Section.Section _)
        {}

        /// <summary>
        /// Exit is routed through its own cast in the same way as Process, so a subclass can
        /// override either method of the pair without the other.
        /// </summary>
        public void Exit(Obmevel.Report.Section.ISection _)
        {
            this.Exit((Obmevel.Report.Section.Section)_);
        }

        public virtual void Exit(Obmevel.Report.Section.Section _)
        {}

        /// <summary>
        /// Section.Header and Grid.Header share a simple name, so both are written fully qualified.
        /// Overriding the wrong one raises no error; calls for the other type just keep reaching
        /// the empty default.
        /// </summary>
        public void Process(Obmevel.Report.Section.IHeader _)
        {
            this.Process((Obmevel.Report.Section.Header)_);
        }

        public virtual void Process(Obmevel.Report.Section.Header _)
        {}

        public void Exit(Obmevel.Report.Section.IHeader _)
        {
            this.Exit((Obmevel.Report.Section.Header)_);
        }

        public virtual void Exit(Obmevel.Report.Section.Header _)
        {}

        /// <summary>
        /// Section.Footer and Grid.Footer are likewise distinct types, each with its own pair of
        /// overloads.
        /// </summary>
        public void Process(Obmevel.Report.Section.IFooter _)
        {
            this.Process((Obmevel.Report.Section.Footer)_);
        }

        public virtual void Process(Obmevel.Report.Section.Footer _)
        {}

        public void Exit(Obmevel.Report.Section.IFooter _)
        {
            this.Exit((Obmevel.Report.Section.Footer)_);
        }

        public virtual void Exit(Obmevel.Report.Section.Footer _)
        {}

        /// <summary>
        /// Watermark and Decoration belong to the Section namespace like Header and Footer, but
        /// each has a separate pair, so handling a header does not handle them.
        /// </summary>
        public void Process(Obmevel.Report.Section.IWatermark _)
        {
            this.Process((Obmevel.Report.Section.Watermark)_);
        }

        public virtual void Process(Obmevel.Report.Section.Watermark _)
        {}

        public void Exit(Obmevel.Report.Section.IWatermark _)
        {
            this.Exit((Obmevel.Report.Section.Watermark)_);
        }

        public virtual void Exit(Obmevel.Report.Section.Watermark _)
        {}

        public void Process(Obmevel.Report.Section.IDecoration _)
        {
            this.Process((Obmevel.Report.Section.Decoration)_);
        }

        public virtual void Process(Obmevel.Report.Section.Decoration _)
        {}

        public void Exit(Obmevel.Report.Section.IDecoration _)
        {
            this.Exit((Obmevel.Report.Section.Decoration)_);
        }

        public virtual void Exit(Obmevel.Report.Section.Decoration _)
        {}

        /// <summary>
        /// Text has one pair, and each of its block types (Run, Binder, Spacer, Image, Metafile,
        /// Plot, FlowControl) has its own pair below. Overriding the Text overloads therefore does
        /// not intercept calls made for the blocks.
        /// </summary>
        public void Process(Obmevel.Report.Text.IText _)
        {
            this.Process((Obmevel.Report.Text.Text)_);
        }

        public virtual void Process(Obmevel.Report.Text.Text _)
        {}

        public void Exit(Obmevel.Report.Text.IText _)
        {
            this.Exit((Obmevel.Report.Text.Text)_);
        }

        public virtual void Exit(Obmevel.Report.Text.Text _)
        {}

        /// <summary>
        /// Each block type casts to its own concrete class. A block object passed through the wrong
        /// interface overload would fail the cast rather than be handled as another kind.
        /// </summary>
        public void Process(Obmevel.Report.Text.Blocks.IRun _)
        {
            this.Process((Obmevel.Report.Text.Blocks.Run)_);
        }

        public virtual void Process(Obmevel.Report.Text.Blocks.Run _)
        {}

        public void Exit(Obmevel.Report.Text.Blocks.IRun _)
        {
            this.Exit((Obmevel.Report.Text.Blocks.Run)_);
        }

        public virtual void Exit(Obmevel.Report.Text.Blocks.Run _)
        {}

        public void Process(Obmevel.Report.Text.Blocks.IBinder _)
        {
            this.Process((Obmevel.Report.Text.Blocks.Binder)_);
        }

        public virtual void Process(Obmevel.Report.Text.Blocks.Binder _)
        {}

        public void Exit(Obmevel.Report.Text.Blocks.IBinder _)
        {
            this.Exit((Obmevel.Report.Text.Blocks.Binder)_);
        }

        public virtual void Exit(Obmevel.Report.Text.Blocks.Binder _)
        {}

        public void Process(Obmevel.Report.Text.Blocks.ISpacer _)
        {
            this.Process((Obmevel.Report.Text.Blocks.Spacer)_);
        }

        public virtual void Process(Obmevel.Report.Text.Blocks.Spacer _)
        {}

        public void Exit(Obmevel.Report.Text.Blocks.ISpacer _)
        {
            this.Exit((Obmevel.Report.Text.Blocks.Spacer)_);
        }

        public virtual void Exit(Obmevel.Report.Text.Blocks.Spacer _)
        {}

        /// <summary>
        /// Text.Blocks.Image is a different type from the unqualified Image further down; both are
        /// declared here, which the compiler would reject if they were the same type. A subclass
        /// that handles images of both kinds overrides both concrete overloads.
        /// </summary>
        public void Process(Obmevel.Report.Text.Blocks.IImage _)
        {
            this.Process((Obmevel.Report.Text.Blocks.Image)_);
        }

        public virtual void Process(Obmevel.Report.Text.Blocks.Image _)
        {}

        public void Exit(Obmevel.Report.Text.Blocks.IImage _)
        {
            this.Exit((Obmevel.Report.Text.Blocks.Image)_);
        }

        public virtual void Exit(Obmevel.Report.Text.Blocks.Image _)
        {}

        /// <summary>
        /// Text.Blocks.Metafile is likewise separate from the unqualified Metafile below, so each
        /// kind needs its own override.
        /// </summary>
        public void Process(Obmevel.Report.Text.Blocks.IMetafile _)
        {
            this.Process((Obmevel.Report.Text.Blocks.Metafile)_);
        }

        public virtual void Process(Obmevel.Report.Text.Blocks.Metafile _)
        {}

        public void Exit(Obmevel.Report.Text.Blocks.IMetafile _)
        {
            this.Exit((Obmevel.Report.Text.Blocks.Metafile)_);
        }

        public virtual void Exit(Obmevel.Report.Text.Blocks.Metafile _)
        {}

        /// <summary>
        /// Plot and FlowControl complete the block types. Like the others, a null argument reaches
        /// the concrete overload as null, so an override must not assume a non-null element.
        /// </summary>
        public void Process(Obmevel.Report.Text.Blocks.IPlot _)
        {
            this.Process((Obmevel.Report.Text.Blocks.Plot)_);
        }

        public virtual void Process(Obmevel.Report.Text.Blocks.Plot _)
        {}

        public void Exit(Obmevel.Report.Text.Blocks.IPlot _)
        {
            this.Exit((Obmevel.Report.Text.Blocks.Plot)_);
        }

        public virtual void Exit(Obmevel.Report.Text.Blocks.Plot _)
        {}

        public void Process(Obmevel.Report.Text.Blocks.IFlowControl _)
        {
            this.Process((Obmevel.Report.Text.Blocks.FlowControl)_);
        }

        public virtual void Process(Obmevel.Report.Text.Blocks.FlowControl _)
        {}

        public void Exit(Obmevel.Report.Text.Blocks.IFlowControl _)
        {
            this.Exit((Obmevel.Report.Text.Blocks.FlowControl)_);
        }

        public virtual void Exit(Obmevel.Report.Text.Blocks.FlowControl _)
        {}

        /// <summary>
        /// Image, Metafile, Frame, Group, Site, Canvas and the page types are unqualified, so they
        /// bind by ordinary name lookup from inside Obmevel.Report. They are separate from the
        /// Text.Blocks types of the same name.
        /// </summary>
        public void Process(IImage _)
        {
            this.Process((Image)_);
        }

        public virtual void Process(Image _)
        {}

        public void Exit(IImage _)
        {
            this.Exit((Image)_);
        }

        public virtual void Exit(Image _)
        {}

        public void Process(IMetafile _)
        {
            this.Process((Metafile)_);
        }

        public virtual void Process(Metafile _)
        {}

        public void Exit(IMetafile _)
        {
            this.Exit((Metafile)_);
        }

        public virtual void Exit(Metafile _)
        {}

        /// <summary>
        /// Frame and Group follow the same cast-and-forward pattern. Only their concrete overloads
        /// are meant for overriding.
        /// </summary>
        public void Process(IFrame _)
        {
            this.Process((Frame)_);
        }

        public virtual void Process(Frame _)
        {}

        public void Exit(IFrame _)
        {
            this.Exit((Frame)_);
        }

        public virtual void Exit(Frame _)
        {}

        public void Process(IGroup _)
        {
            this.Process((Group)_);
        }

        public virtual void Process(Group _)
        {}

        public void Exit(IGroup _)
        {
            this.Exit((Group)_);
        }

        public virtual void Exit(Group _)
        {}

        /// <summary>
        /// Grid types start here: Grid, Column, Header, Footer, RowTemplate, Row and Cell. They are
        /// fully qualified because Column, Header, Footer and Cell also exist in other namespaces
        /// handled by this class.
        /// </summary>
        public void Process(Obmevel.Report.Grid.IGrid _)
        {
            this.Process((Obmevel.Report.Grid.Grid)_);
        }

        public virtual void Process(Obmevel.Report.Grid.Grid _)
        {}

        public void Exit(Obmevel.Report.Grid.IGrid _)
        {
            this.Exit((Obmevel.Report.Grid.Grid)_);
        }

        public virtual void Exit(Obmevel.Report.Grid.Grid _)
        {}

        /// <summary>
        /// Grid.Column and Flow.Column are distinct types, so a column override in one namespace
        /// never sees columns from the other.
        /// </summary>
        public void Process(Obmevel.Report.Grid.IColumn _)
        {
            this.Process((Obmevel.Report.Grid.Column)_);
        }

        public virtual void Process(Obmevel.Report.Grid.Column _)
        {}

        /// <summary>
        /// This interface overload is declared virtual, unlike most of its neighbours. A subclass
        /// may therefore replace the cast-and-forward step itself, and if it does, the concrete
        /// Exit overload below is reached only if the replacement calls it.
        /// </summary>
        public virtual void Exit(Obmevel.Report.Grid.IColumn _)
        {
            this.Exit((Obmevel.Report.Grid.Column)_);
        }

        public virtual void Exit(Obmevel.Report.Grid.Column _)
        {}

        public void Process(Obmevel.Report.Grid.IHeader _)
        {
            this.Process((Obmevel.Report.Grid.Header)_);
        }

        public virtual void Process(Obmevel.Report.Grid.Header _)
        {}

        public void Exit(Obmevel.Report.Grid.IHeader _)
        {
            this.Exit((Obmevel.Report.Grid.Header)_);
        }

        public virtual void Exit(Obmevel.Report.Grid.Header _)
        {}

        public void Process(Obmevel.Report.Grid.IFooter _)
        {
            this.Process((Obmevel.Report.Grid.Footer)_);
        }

        public virtual void Process(Obmevel.Report.Grid.Footer _)
        {}

        public void Exit(Obmevel.Report.Grid.IFooter _)
        {
            this.Exit((Obmevel.Report.Grid.Footer)_);
        }

        public virtual void Exit(Obmevel.Report.Grid.Footer _)
        {}

        /// <summary>
        /// RowTemplate and Row have separate pairs, so code written for rows is not run for the row
        /// template unless both concrete overloads are overridden.
        /// </summary>
        public void Process(Obmevel.Report.Grid.IRowTemplate _)
        {
            this.Process((Obmevel.Report.Grid.RowTemplate)_);
        }

        public virtual void Process(Obmevel.Report.Grid.RowTemplate _)
        {}

        public void Exit(Obmevel.Report.Grid.IRowTemplate _)
        {
            this.Exit((Obmevel.Report.Grid.RowTemplate)_);
        }

        public virtual void Exit(Obmevel.Report.Grid.RowTemplate _)
        {}

        /// <summary>
        /// This interface overload is also virtual, so an override here can bypass the cast and the
        /// concrete Row overload entirely.
        /// </summary>
        public virtual void Process(Obmevel.Report.Grid.IRow _)
        {
            this.Process((Obmevel.Report.Grid.Row)_);
        }

        public virtual void Process(Obmevel.Report.Grid.Row _)
        {}

        public void Exit(Obmevel.Report.Grid.IRow _)
        {
            this.Exit((Obmevel.Report.Grid.Row)_);
        }

        public virtual void Exit(Obmevel.Report.Grid.Row _)
        {}

        /// <summary>
        /// Grid.Cell is distinct from Slot.Cell below. A subclass that treats all cells alike has
        /// to override both concrete overloads.
        /// </summary>
        public void Process(Obmevel.Report.Grid.ICell _)
        {
            this.Process((Obmevel.Report.Grid.Cell)_);
        }

        public virtual void Process(Obmevel.Report.Grid.Cell _)
        {}

        public void Exit(Obmevel.Report.Grid.ICell _)
        {
            this.Exit((Obmevel.Report.Grid.Cell)_);
        }

        public virtual void Exit(Obmevel.Report.Grid.Cell _)
        {}

        /// <summary>
        /// The Slot namespace has two types, Slot and Cell, with the same routing. The fully
        /// qualified Slot.Slot names the concrete class inside that namespace.
        /// </summary>
        public void Process(Obmevel.Report.Slot.ISlot _)
        {
            this.Process((Obmevel.Report.Slot.Slot)_);
        }

        public virtual void Process(Obmevel.Report.Slot.Slot _)
        {}

        public void Exit(Obmevel.Report.Slot.ISlot _)
        {
            this.Exit((Obmevel.Report.Slot.Slot)_);
        }

        public virtual void Exit(Obmevel.Report.Slot.Slot _)
        {}

        public void Process(Obmevel.Report.Slot.ICell _)
        {
            this.Process((Obmevel.Report.Slot.Cell)_);
        }

        public virtual void Process(Obmevel.Report.Slot.Cell _)
        {}

        public void Exit(Obmevel.Report.Slot.ICell _)
        {
            this.Exit((Obmevel.Report.Slot.Cell)_);
        }

        public virtual void Exit(Obmevel.Report.Slot.Cell _)
        {}

        /// <summary>
        /// List.List is the concrete list class in the List namespace, with its ItemTemplate and
        /// Item following. Each of the three has its own pair.
        /// </summary>
        public void Process(Obmevel.Report.List.IList _)
        {
            this.Process((Obmevel.Report.List.List)_);
        }

        public virtual void Process(Obmevel.Report.List.List _)
        {}

        public void Exit(Obmevel.Report.List.IList _)
        {
            this.Exit((Obmevel.Report.List.List)_);
        }

        public virtual void Exit(Obmevel.Report.List.List _)
        {}

        /// <summary>
        /// List.ItemTemplate and Repeater.ItemTemplate are distinct types with separate overloads;
        /// overriding one does not affect calls for the other.
        /// </summary>
        public void Process(Obmevel.Report.List.IItemTemplate _)
        {
            this.Process((Obmevel.Report.List.ItemTemplate)_);
        }

        public virtual void Process(Obmevel.Report.List.ItemTemplate _)
        {}

        public void Exit(Obmevel.Report.List.IItemTemplate _)
        {
            this.Exit((Obmevel.Report.List.ItemTemplate)_);
        }

        public virtual void Exit(Obmevel.Report.List.ItemTemplate _)
        {}

        public void Process(Obmevel.Report.List.IItem _)
        {
            this.Process((Obmevel.Report.List.Item)_);
        }

        public virtual void Process(Obmevel.Report.List.Item _)
        {}

        public void Exit(Obmevel.Report.List.IItem _)
        {
            this.Exit((Obmevel.Report.List.Item)_);
        }

        public virtual void Exit(Obmevel.Report.List.Item _)
        {}

        /// <summary>
        /// Tree and Node have their own pairs. Whatever nesting the nodes have, each call for a
        /// node arrives here separately through the INode overload.
        /// </summary>
        public void Process(Obmevel.Report.Tree.ITree _)
        {
            this.Process((Obmevel.Report.Tree.Tree)_);
        }

        public virtual void Process(Obmevel.Report.Tree.Tree _)
        {}

        public void Exit(Obmevel.Report.Tree.ITree _)
        {
            this.Exit((Obmevel.Report.Tree.Tree)_);
        }

        public virtual void Exit(Obmevel.Report.Tree.Tree _)
        {}

        public void Process(Obmevel.Report.Tree.INode _)
        {
            this.Process((Obmevel.Report.Tree.Node)_);
        }

        public virtual void Process(Obmevel.Report.Tree.Node _)
        {}

        public void Exit(Obmevel.Report.Tree.INode _)
        {
            this.Exit((Obmevel.Report.Tree.Node)_);
        }

        public virtual void Exit(Obmevel.Report.Tree.Node _)
        {}

        /// <summary>
        /// The Flow namespace contributes Flow, Column and ColumnBreak. ColumnBreak has its own
        /// pair and is not routed through the Column overloads.
        /// </summary>
        public void Process(Obmevel.Report.Flow.IFlow _)
        {
            this.Process((Obmevel.Report.Flow.Flow)_);
        }

        public virtual void Process(Obmevel.Report.Flow.Flow _)
        {}

        public void Exit(Obmevel.Report.Flow.IFlow _)
        {
            this.Exit((Obmevel.Report.Flow.Flow)_);
        }

        public virtual void Exit(Obmevel.Report.Flow.Flow _)
        {}

        public void Process(Obmevel.Report.Flow.IColumn _)
        {
            this.Process((Obmevel.Report.Flow.Column)_);
        }

        public virtual void Process(Obmevel.Report.Flow.Column _)
        {}

        public void Exit(Obmevel.Report.Flow.IColumn _)
        {
            this.Exit((Obmevel.Report.Flow.Column)_);
        }

        public virtual void Exit(Obmevel.Report.Flow.Column _)
        {}

        public void Process(Obmevel.Report.Flow.IColumnBreak _)
        {
            this.Process((Obmevel.Report.Flow.ColumnBreak)_);
        }

        public virtual void Process(Obmevel.Report.Flow.ColumnBreak _)
        {}

        public void Exit(Obmevel.Report.Flow.IColumnBreak _)
        {
            this.Exit((Obmevel.Report.Flow.ColumnBreak)_);
        }

        public virtual void Exit(Obmevel.Report.Flow.ColumnBreak _)
        {}

        /// <summary>
        /// Site is unqualified like Frame and Group, and it is cast to the Site class found by
        /// lookup from Obmevel.Report.
        /// </summary>
        public void Process(ISite _)
        {
            this.Process((Site)_);
        }

        public virtual void Process(Site _)
        {}

        public void Exit(ISite _)
        {
            this.Exit((Site)_);
        }

        public virtual void Exit(Site _)
        {}

        /// <summary>
        /// Every shape type (Label, Line, Polyline, Polygon, Rectangle, Ellipse, Arc, Pie, Path) is
        /// dispatched to its own concrete overload, and none shares an overload with another. A
        /// subclass that treats every shape the same overrides each of the nine separately.
        /// </summary>
        public void Process(Obmevel.Report.Shapes.ILabel _)
        {
            this.Process((Obmevel.Report.Shapes.Label)_);
        }

        public virtual void Process(Obmevel.Report.Shapes.Label _)
        {}

        public void Exit(Obmevel.Report.Shapes.ILabel _)
        {
            this.Exit((Obmevel.Report.Shapes.Label)_);
        }

        public virtual void Exit(Obmevel.Report.Shapes.Label _)
        {}

        public void Process(Obmevel.Report.Shapes.ILine _)
        {
            this.Process((Obmevel.Report.Shapes.Line)_);
        }

        public virtual void Process(Obmevel.Report.Shapes.Line _)
        {}

        public void Exit(Obmevel.Report.Shapes.ILine _)
        {
            this.Exit((Obmevel.Report.Shapes.Line)_);
        }

        public virtual void Exit(Obmevel.Report.Shapes.Line _)
        {}

        public void Process(Obmevel.Report.Shapes.IPolyline _)
        {
            this.Process((Obmevel.Report.Shapes.Polyline)_);
        }

        public virtual void Process(Obmevel.Report.Shapes.Polyline _)
        {}

        public void Exit(Obmevel.Report.Shapes.IPolyline _)
        {
            this.Exit((Obmevel.Report.Shapes.Polyline)_);
        }

        public virtual void Exit(Obmevel.Report.Shapes.Polyline _)
        {}

        /// <summary>
        /// Polygon and Polyline are separate types here, so an override for one is never reached
        /// for the other.
        /// </summary>
        public void Process(Obmevel.Report.Shapes.IPolygon _)
        {
            this.Process((Obmevel.Report.Shapes.Polygon)_);
        }

        public virtual void Process(Obmevel.Report.Shapes.Polygon _)
        {}

        public void Exit(Obmevel.Report.Shapes.IPolygon _)
        {
            this.Exit((Obmevel.Report.Shapes.Polygon)_);
        }

        public virtual void Exit(Obmevel.Report.Shapes.Polygon _)
        {}

        public void Process(Obmevel.Report.Shapes.IRectangle _)
        {
            this.Process((Obmevel.Report.Shapes.Rectangle)_);
        }

        public virtual void Process(Obmevel.Report.Shapes.Rectangle _)
        {}

        public void Exit(Obmevel.Report.Shapes.IRectangle _)
        {
            this.Exit((Obmevel.Report.Shapes.Rectangle)_);
        }

        public virtual void Exit(Obmevel.Report.Shapes.Rectangle _)
        {}

        public void Process(Obmevel.Report.Shapes.IEllipse _)
        {
            this.Process((Obmevel.Report.Shapes.Ellipse)_);
        }

        public virtual void Process(Obmevel.Report.Shapes.Ellipse _)
        {}

        public void Exit(Obmevel.Report.Shapes.IEllipse _)
        {
            this.Exit((Obmevel.Report.Shapes.Ellipse)_);
        }

        public virtual void Exit(Obmevel.Report.Shapes.Ellipse _)
        {}

        public void Process(Obmevel.Report.Shapes.IArc _)
        {
            this.Process((Obmevel.Report.Shapes.Arc)_);
        }

        public virtual void Process(Obmevel.Report.Shapes.Arc _)
        {}

        public void Exit(Obmevel.Report.Shapes.IArc _)
        {
            this.Exit((Obmevel.Report.Shapes.Arc)_);
        }

        public virtual void Exit(Obmevel.Report.Shapes.Arc _)
        {}

        /// <summary>
        /// Arc and Pie also have independent pairs, each cast to its own concrete class.
        /// </summary>
        public void Process(Obmevel.Report.Shapes.IPie _)
        {
            this.Process((Obmevel.Report.Shapes.Pie)_);
        }

        public virtual void Process(Obmevel.Report.Shapes.Pie _)
        {}

        public void Exit(Obmevel.Report.Shapes.IPie _)
        {
            this.Exit((Obmevel.Report.Shapes.Pie)_);
        }

        public virtual void Exit(Obmevel.Report.Shapes.Pie _)
        {}

        public void Process(Obmevel.Report.Shapes.IPath _)
        {
            this.Process((Obmevel.Report.Shapes.Path)_);
        }

        public virtual void Process(Obmevel.Report.Shapes.Path _)
        {}

        public void Exit(Obmevel.Report.Shapes.IPath _)
        {
            this.Exit((Obmevel.Report.Shapes.Path)_);
        }

        public virtual void Exit(Obmevel.Report.Shapes.Path _)
        {}

        /// <summary>
        /// Canvas is unqualified and resolved from Obmevel.Report like Site and Frame. Its Process
        /// and Exit are independent of the shape overloads above.
        /// </summary>
        public void Process(ICanvas _)
        {
            this.Process((Canvas)_);
        }

        public virtual void Process(Canvas _)
        {}

        public void Exit(ICanvas _)
        {
            this.Exit((Canvas)_);
        }

        public virtual void Exit(Canvas _)
        {}

        /// <summary>
        /// Repeater and its ItemTemplate follow the same pattern. The qualified names keep them
        /// apart from the List types of the same simple name.
        /// </summary>
        public void Process(Obmevel.Report.Repeater.IRepeater _)
        {
            this.Process((Obmevel.Report.Repeater.Repeater)_);
        }

        public virtual void Process(Obmevel.Report.Repeater.Repeater _)
        {}

        public void Exit(Obmevel.Report.Repeater.IRepeater _)
        {
            this.Exit((Obmevel.Report.Repeater.Repeater)_);
        }

        public virtual void Exit(Obmevel.Report.Repeater.Repeater _)
        {}

        public void Process(Obmevel.Report.Repeater.IItemTemplate _)
        {
            this.Process((Obmevel.Report.Repeater.ItemTemplate)_);
        }

        public virtual void Process(Obmevel.Report.Repeater.ItemTemplate _)
        {}

        public void Exit(Obmevel.Report.Repeater.IItemTemplate _)
        {
            this.Exit((Obmevel.Report.Repeater.ItemTemplate)_);
        }

        public virtual void Exit(Obmevel.Report.Repeater.ItemTemplate _)
        {}

        /// <summary>
        /// The page types PageNumber, PageReference, PageBreak and Gap are unqualified, so they
        /// bind to types found from Obmevel.Report. Each has its own pair.
        /// </summary>
        public void Process(IPageNumber _)
        {
            this.Process((PageNumber)_);
        }

        public virtual void Process(PageNumber _)
        {}

        public void Exit(IPageNumber _)
        {
            this.Exit((PageNumber)_);
        }

        public virtual void Exit(PageNumber _)
        {}

        public void Process(IPageReference _)
        {
            this.Process((PageReference)_);
        }

        public virtual void Process(PageReference _)
        {}

        public void Exit(IPageReference _)
        {
            this.Exit((PageReference)_);
        }

        public virtual void Exit(PageReference _)
        {}

        public void Process(IPageBreak _)
        {
            this.Process((PageBreak)_);
        }

        public virtual void Process(PageBreak _)
        {}

        public void Exit(IPageBreak _)
        {
            this.Exit((PageBreak)_);
        }

        public virtual void Exit(PageBreak _)
        {}

        /// <summary>
        /// Gap is the last pair and is routed exactly like the rest. Any new element type added to
        /// IVisitor would need the same four members here for the class to keep compiling as an
        /// implementation.
        /// </summary>
        public void Process(IGap _)
        {
            this.Process((Gap)_);
        }

        public virtual void Process(Gap _)
        {}

        public void Exit(IGap _)
        {
            this.Exit((Gap)_);
        }

        public virtual void Exit(Gap _)
        {}
    }
}
