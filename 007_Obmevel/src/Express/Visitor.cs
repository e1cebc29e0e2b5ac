namespace Obmevel.Express
{
    /// <summary>
    /// This is an abstract helper class for the visitor pattern.
    /// </summary>
    internal abstract class Visitor
    {
        /// <summary>
        /// Process a report node.
        /// </summary>
        /// <param name="report">Reference to the report node.</param>
        public virtual void Process(Report report)
        {
        }


        /// <summary>
        /// Exit a report node.
        /// </summary>
        /// <param name="report">Reference to the report node.</param>
        public virtual void Exit(Report report)
        {
        }


        /// <summary>
        /// Process a page node.
        /// </summary>
        /// <param name="page">Reference to the page node.</param>
        public virtual void Process(Page page)
        {
        }


        /// <summary>
        /// Exit a page node.
        /// </summary>
        /// <param name="page">Reference to the page node.</param>
        public virtual void Exit(Page page)
        {
        }


        /// <summary>
        /// Process a label node.
        /// </summary>
        /// <param name="label">Reference to the label node.</param>
        public virtual void Process(Label label)
        {
        }


        /// <summary>
        /// Exit a label node.
        /// </summary>
        /// <param name="label">Reference to the label node.</param>
        public virtual void Exit(Label label)
        {
        }


        /// <summary>
        /// Process a line node.
        /// </summary>
        /// <param name="line">Reference to the line node.</param>
        public virtual void Process(Line line)
        {
        }


        /// <summary>
        /// Exit a line node.
        /// </summary>
        /// <param name="line">Reference to the line node.</param>
        public virtual void Exit(Line line)
        {
        }


        /// <summary>
        /// Process a polyline node.
        /// </summary>
        /// <param name="polyline">Reference to the polyline node.</param>
        public virtual void Process(Polyline polyline)
        {
        }


        /// <summary>
        /// Exit a polyline node.
        /// </summary>
        /// <param name="polyline">Reference to the polyline node.</param>
        public virtual void Exit(Polyline polyline)
        {
        }


        /// <summary>
        /// Process a polygon node.
        /// </summary>
        /// <param name="polygon">Reference to the polygon node.</param>
        public virtual void Process(Polygon polygon)
        {
        }


        /// <summary>
        /// Exit a polygon node.
        /// </summary>
        /// <param name="polygon">Reference to the polygon node.</param>
        public virtual void Exit(Polygon polygon)
        {
        }


        /// <summary>
        /// Process a rectangle node.
        /// </summary>
        /// <param name="rectangle">Reference to the rectangle node.</param>
        public virtual void Process(Rectangle rectangle)
        {
        }


        /// <summary>
        /// Exit a rectangle node.
        /// </summary>
        /// <param name="rectangle">Reference to the rectangle node.</param>
        public virtual void Exit(Rectangle rectangle)
        {
        }


        /// <summary>
        /// Process an ellipse node.
        /// </summary>
        /// <param name="ellipse">Reference to the ellipse node.</param>
        public virtual void Process(Ellipse ellipse)
        {
        }


        /// <summary>
        /// Exit an ellipse node.
        /// </summary>
        /// <param name="ellipse">Reference to the ellipse node.</param>
        public virtual void Exit(Ellipse ellipse)
        {
        }


        /// <summary>
        /// Process an arc node.
        /// </summary>
        /// <param name="arc">Reference to the arc node.</param>
        public virtual void Process(Arc arc)
        {
        }


        /// <summary>
        /// Exit an arc node.
        /// </summary>
        /// <param name="arc">Reference to the arc node.</param>
        public virtual void Exit(Arc arc)
        {
        }


        /// <summary>
        /// Process a pie node.
        /// </summary>
        /// <param name="pie">Reference to the pie node.</param>
        public virtual void Process(Pie pie)
        {
        }


        /// <summary>
        /// Exit a pie node.
        /// </summary>
        /// <param name="pie">Reference to the pie node.</param>
        public virtual void Exit(Pie pie)
        {
        }


        /// <summary>
        /// Process a path node.
        /// </summary>
        /// <param name="path">Reference to the path node.</param>
        public virtual void Process(Path path)
        {
        }


        /// <summary>
        /// Exit a path node.
        /// </summary>
        /// <param name="path">Reference to the path node.</param>
        public virtual void Exit(Path path)
        {
        }


        /// <summary>
        /// Process a text node.
        /// </summary>
        /// <param name="text">Reference to the text node.</param>
        public virtual void Process(Text text)
        {
        }


        /// <summary>
        /// Exit a text node.
        /// </summary>
        /// <param name="text">Reference to the text node.</param>
        public virtual void Exit(Text text)
        {
        }


        /// <summary>
        /// Process an image node.
        /// </summary>
        /// <param name="image">Reference to the image node.</param>
        public virtual void Process(Image image)
        {
        }


        /// <summary>
        /// Exit an image node.
        /// </summary>
        /// <param name="image">Reference to the image node.</param>
        public virtual void Exit(Image image)
        {
        }    
    }
}
