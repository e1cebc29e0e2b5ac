/*
 * An abstract container element that owns an ordered collection of child elements and builds them
 * on request. Each Add method constructs one child with the same report and this panel as parent,
 * appends it to Content and returns it through its interface, so creation order is also collection
 * order. Find, Select and Perform walk that collection in order, optionally passing each element's
 * zero-based position to the match. Reset walks the collection too, clearing every child's state
 * before the panel's own.
 */
namespace Obmevel.Report
{
    using System;
    using System.Collections.Generic;
    using Obmevel.Report.Shapes;
    using Obmevel.Report.Text;
    using Obmevel.Graphics;
    using Obmevel.Report.Grid;
    using Obmevel.Report.Slot;
    using Obmevel.Report.List;
    using Obmevel.Report.Flow;
    using Obmevel.Report.Tree;
    using Obmevel.Report.Repeater;
    using Rectangle = Obmevel.Report.Shapes.Rectangle;

    internal abstract class Panel : Element, IShapes
    {
        /// <summary>
        /// Protected so derived panels work on the same ordered child list. Clear and Remove change
        /// it directly.
        /// </summary>
        protected ElementCollection _content;

        public Panel(Report report, IElement parent)
            : base(report, parent)
        {
            // Created empty here, so Content is never null after construction.
            _content = new ElementCollection();
        }

        public ElementCollection Content
        {
            get { return _content; }
        }

        /*************************Shapes*************************/

        public IShapes Shapes
        {
            // The panel implements IShapes itself, so this returns the same object and children
            // added through it land in Content.
            get { return this; }
        }

        public ILabel AddLabel()
        {
            // Every Add method follows this pattern: build the child with _report and this as
            // parent, append it to the end of _content, and return it.
            Label shape = new Label(_report, this);
            _content.Add(shape);
            return shape;
        }
        public ILine AddLine()
        {
            Line shape = new Line(_report, this);
            _content.Add(shape);
            return shape;
        }
        public IPolyline AddPolyline()
        {
            Polyline shape = new Polyline(_report, this);
            _content.Add(shape);
            return shape;
        }
        public IPolygon AddPolygon()
        {
            Polygon shape = new Polygon(_report, this);
            _content.Add(shape);
            return shape;
        }
        public IRectangle AddRectangle()
        {
            Rectangle shape = new Rectangle(_report, this);
            _content.Add(shape);
            return shape;
        }
        public IEllipse AddEllipse()
        {
            Ellipse shape = new Ellipse(_report, this);
            _content.Add(shape);
            return shape;
        }
        public IArc AddArc()
        {
            Arc shape = new Arc(_report, this);
            _content.Add(shape);
            return shape;
        }
        public IPie AddPie()
        {
            Pie shape = new Pie(_report, this);
            _content.Add(shape);
            return shape;
        }
        public IPath AddPath()
        {
            Obmevel.Report.Shapes.Path shape = new Obmevel.Report.Shapes.Path(_report, this);
            _content.Add(shape);
            return shape;
        }
        public IText AddText(float left, float top)
        {
            // Every overload without an angle delegates with angle 0, so it behaves like the full
            // form with no rotation.
            return AddText(left, top, 0);
        }
        public IText AddText(float left, float top, float angle)
        {
            // Position and rotation travel to the child as one Location value.
            Obmevel.Report.Text.Text text = new Obmevel.Report.Text.Text(_report, this, new Location(left, top, angle));
            _content.Add(text);
            return text;
        }
        public IImage AddImage(float left, float top)
        {
            return AddImage(left, top, 0);
        }
        public IImage AddImage(float left, float top, float angle)
        {
            // Passes null as the image, unlike the overload below that takes one.
            Image image = new Image(_report, this, null, new Location(left, top, angle));
            _content.Add(image);
            return image;
        }
        public IImage AddImage(Obmevel.Graphics.Image image, float left, float top)
        {
            return AddImage(image, left, top, 0);
        }
        public IImage AddImage(Obmevel.Graphics.Image image, float left, float top, float angle)
        {
            Image img = new Image(_report, this, image, new Location(left, top, angle));
            _content.Add(img);
            return img;
        }
        public IMetafile AddMetafile(float left, float top)
        {
            return AddMetafile(left, top, 0);
        }
        public IMetafile AddMetafile(float left, float top, float angle)
        {
            // Same as the image case: the element starts with no metafile.
            Metafile metafile = new Metafile(_report, this, null, new Location(left, top, angle));
            _content.Add(metafile);
            return metafile;
        }
        public IMetafile AddMetafile(Obmevel.Graphics.Metafile metafile, float left, float top)
        {
            return AddMetafile(metafile, left, top, 0);
        }
        public IMetafile AddMetafile(Obmevel.Graphics.Metafile metafile, float left, float top, float angle)
        {
            Metafile mtf = new Metafile(_report, this, metafile, new Location(left, top, angle));
            _content.Add(mtf);
            return mtf;            
        }
        public IFrame AddFrame(string factoryId, string extensionId, float left, float top)
        {
            return AddFrame(factoryId, extensionId, left, top, 0);
        }
        public IFrame AddFrame(string factoryId, string extensionId, float left, float top, float angle)
        {
            // Both ids are checked before anything is built, so a null or empty id throws and no
            // child is added.
            if (string.IsNullOrEmpty(factoryId))
                throw new ArgumentException("factoryId");
            if (string.IsNullOrEmpty(extensionId))
                throw new ArgumentException("extensionId");
            // The frame is created and added only after the factory lookup and CreateExtension
            // return. If either throws, Content is unchanged.
            IExtension extension = _report.GetExtensionFactory(factoryId).CreateExtension(extensionId);
            Frame frame = new Frame(_report, this, extension, new Location(left, top, angle));
            _content.Add(frame);
            return frame;            
        }
        public IGroup AddGroup(float left, float top)
        {
            return AddGroup(left, top, 0);
        }
        public IGroup AddGroup(float left, float top, float angle)
        {
            Group group = new Group(_report, this, new Location(left, top, angle));
            _content.Add(group);
            return group;
        }
        public IGrid AddGrid(float left, float top)
        {
            return AddGrid(left, top, 0);
        }
        public IGrid AddGrid(float left, float top, float angle)
        {
            Obmevel.Report.Grid.Grid grid = new Obmevel.Report.Grid.Grid(_report, this, new Location(left, top, angle));
            _content.Add(grid);
            return grid;
        }
        public ISlot AddSlot(float left, float top)
        {
            return AddSlot(left, top, 0);
        }
        public ISlot AddSlot(float left, float top, float angle)
        {
            Obmevel.Report.Slot.Slot slot = new Obmevel.Report.Slot.Slot(_report, this, new Location(left, top, angle));
            _content.Add(slot);
            return slot;
        }
        public IList AddList(float left, float top)
        {
            return AddList(left, top, 0);
        }
        public IList AddList(float left, float top, float angle)
        {
            Obmevel.Report.List.List list = new Obmevel.Report.List.List(_report, this, new Location(left, top, angle));
            _content.Add(list);
            return list;
        }
        public ITree AddTree(float left, float top)
        {
            return AddTree(left, top, 0);
        }
        public ITree AddTree(float left, float top, float angle)
        {
            Obmevel.Report.Tree.Tree tree = new Obmevel.Report.Tree.Tree(_report, this, new Location(left, top, angle));
            _content.Add(tree);
            return tree;
        }
        public IFlow AddFlow(float left, float top)
        {
            return AddFlow(left, top, 0);
        }
        public IFlow AddFlow(float left, float top, float angle)
        {
            Obmevel.Report.Flow.Flow flow = new Obmevel.Report.Flow.Flow(_report, this, new Location(left, top, angle));
            _content.Add(flow);
            return flow;
        }
        public ISite AddSite(float left, float top)
        {
            return AddSite(left, top, 0);
        }
        public ISite AddSite(float left, float top, float angle)
        {
            Site site = new Site(_report, this, new Location(left, top, angle));
            _content.Add(site);
            return site;
        }
        public ICanvas AddCanvas(float left, float top)
        {
            return AddCanvas(left, top, 0);
        }
        public ICanvas AddCanvas(float left, float top, float angle)
        {
            Canvas canvas = new Canvas(_report, this, new Location(left, top, angle));
            _content.Add(canvas);
            return canvas;
        }
        public IRepeater AddRepeater(float left, float top)
        {
            return AddRepeater(left, top, 0);
        }
        public IRepeater AddRepeater(float left, float top, float angle)
        {
            Obmevel.Report.Repeater.Repeater repeater = new Obmevel.Report.Repeater.Repeater(_report, this, new Location(left, top, angle));
            _content.Add(repeater);
            return repeater;
        }
        public IPageNumber AddPageNumber(float left, float top)
        {
            return AddPageNumber(left, top, 0);
        }
        public IPageNumber AddPageNumber(float left, float top, float angle)
        {
            PageNumber pageNumber = new PageNumber(_report, this, new Location(left, top, angle));
            _content.Add(pageNumber);
            return pageNumber;
        }
        public IPageReference AddPageReference(string reference, float left, float top)
        {
            return AddPageReference(reference, left, top, 0);
        }
        public IPageReference AddPageReference(string reference, float left, float top, float angle)
        {
            // A null or empty reference throws before construction, leaving Content untouched.
            if (string.IsNullOrEmpty(reference))
                throw new ArgumentException("reference");
            PageReference pageReference = new PageReference(_report, this, reference, new Location(left, top, angle));
            _content.Add(pageReference);
            return pageReference;
        }
        public void Clear()
        {
            // Removes every child without calling Reset on them.
            _content.Clear();
        }
        /// <summary>
        /// Only Obmevel.Report.Element instances can match. For any other IElement, the as-cast
        /// hands null to Remove.
        /// </summary>
        public void Remove(IElement element)
        {
            _content.Remove(element as Obmevel.Report.Element);
        }
        public IElement Find(Predicate<IElement> match)
        {
            // Tests elements in collection order and returns the first one that matches, so later
            // children are never passed to the predicate. An empty collection or no match gives
            // null.
            foreach (Element element in _content)
            {
                if (match(element))
                    return element;
            }
            return null;
        }
        public IElement Find(Func<IElement, int, bool> match)
        {
            // i counts every element, matched or not, so it equals the element's position in
            // Content. For example, (e, i) => i == 2 returns the third child.
            int i = 0;
            foreach (Element element in _content)
            {
                if (match(element, i))
                    return element;
                ++i;
            }
            return null;
        }
        public List<IElement> Select(Predicate<IElement> match)
        {
            // Always returns a new list, empty when nothing matches, with elements in Content
            // order.
            List<IElement> list = new List<IElement>();
            Perform(match, (IElement element) => { list.Add(element); });
            return list;
        }
        public List<IElement> Select(Func<IElement, int, bool> match)
        {
            List<IElement> list = new List<IElement>();
            // The index overload passes each element's Content position, as in Find.
            Perform(match, (IElement element) => { list.Add(element); });
            return list;
        }
        public void Perform(Predicate<IElement> match, Action<IElement> action)
        {
            // The action runs inside the foreach over _content, in collection order, once for each
            // element the predicate accepts.
            foreach (Element element in _content)
            {
                if (match(element))
                    action(element);
            }
        }
        public void Perform(Func<IElement, int, bool> match, Action<IElement> action)
        {
            int i = 0;
            foreach (Element element in _content)
            {
                // The counter advances for every element, so a skipped element still uses up its
                // index.
                if (match(element, i))
                    action(element);
                ++i;
            }
        }

        /*************************Reset*************************/

        public override void Reset()
        {
            // Children are reset first, then the panel's own state through base.Reset. Child
            // panels run this same override, so one call reaches the whole subtree.
            foreach (Element element in _content)
                element.Reset();
            base.Reset();
        }
    }
}
