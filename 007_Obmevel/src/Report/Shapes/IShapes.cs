namespace Obmevel.Report.Shapes
{
    /// <summary>
    /// Section vector shapes defines absolutely positioned shape.
    /// </summary>
    public interface IShapes
    {
        /// <summary>
        /// Add label
        /// </summary>
        /// <returns>Label instance</returns>
        ILabel AddLabel();


        /// <summary>
        /// Add line
        /// </summary>
        /// <returns>Line instance</returns>
        ILine AddLine();


        /// <summary>
        /// Add polyline
        /// </summary>
        /// <returns>Polyline instance</returns>
        IPolyline AddPolyline();

        /// <summary>
        /// Add polygon
        /// </summary>
        /// <returns>Polygon instance</returns>
        IPolygon AddPolygon();


        /// <summary>
        /// Add rectangle
        /// </summary>
        /// <returns>Rectangle instance</returns>
        IRectangle AddRectangle();


        /// <summary>
        /// Add ellipse
        /// </summary>
        /// <returns>Ellipse instance</returns>
        IEllipse AddEllipse();


        /// <summary>
        /// Add arc
        /// </summary>
        /// <returns>Arc instance</returns>
        IArc AddArc();

        /// <summary>
        /// Add pie
        /// </summary>
        /// <returns>Pie instance</returns>
        IPie AddPie();


        /// <summary>
        /// Add path
        /// </summary>
        /// <returns>Path instance</returns>
        IPath AddPath();
    }
}
