/*     
 * Parent class for all report sections in the signature report
 * This class contains all the report formattiing information for the
 * application. 
 * It exposes methods to allow child classes to add tables etc to the report.
 */

using System;
using System.Globalization;
using System.Xml;
using CfrPart11.Properties;
using Obmevel.Graphics;
using Obmevel.Report;
using Obmevel.Report.Grid;
using Obmevel.Report.Section;
using Obmevel.Report.Text;
using Fonts = Obmevel.Graphics.Fonts;
using GridHeader = Obmevel.Report.Grid.IHeader;

namespace CfrPart11
{
    /// <summary>
    /// Base for the signature report sections: keeps the XML file name, the target section and
    /// shared styles, and offers helpers that add gaps, grids, rows and cells.
    /// </summary>
    class ReportSection
    {
        #region Constructors
        
        ///<summary>
        ///   Constructor
        ///</summary>
        public ReportSection( string xmlFileName )
        {
            this.xmlFileName = xmlFileName;

        }

        #endregion

        #region Protected Methods

        ///<summary>
        ///   Sets the section object
        ///</summary>
        protected void SetReportSection( ISection newSection )
        {
            section = newSection;
        }

        ///<summary>
        ///   Checks the file to see if it was saved with TL only. If so, the 
        ///   number of channels is read. In the TL only case, the report is different.
        ///</summary>
        protected void CheckIfOnlyTL( )
        {
            // A missing or malformed file is ignored, leaving tlOnly false and numberChannels at
            // zero.
            try
            {
                using( XmlTextReader reader = new XmlTextReader( xmlFileName ) )
                {
                    reader.WhitespaceHandling = WhitespaceHandling.None;
                    reader.XmlResolver = null;
                    bool endOfFile = false;

                    // Reading stops once NumberOfChannels has been read, so SavedWith only counts
                    // if it comes before it in the file.
                    while( reader.Read( ) && ( !endOfFile ) )
                    {
                        if ( reader.NodeType == XmlNodeType.Element )
                        {
                            switch( reader.Name )
                            {
                                case ("SavedWith"):
                                    {
                                        // A SavedWith element with no text yields null here, which
                                        // leaves tlOnly unchanged.
                                        if ( GetElementValue( reader ) == "TL" )
                                        {
                                            tlOnly = true;
                                        }
                                        break;
                                    }
                                case ( "NumberOfChannels" ):
                                    {
                                        // Convert.ToInt32 turns null into 0, but text that is not
                                        // a whole number throws a FormatException, which is not
                                        // caught here.
                                        numberChannels = Convert.ToInt32( GetElementValue( reader ), CultureInfo.InvariantCulture );
                                        endOfFile = true;
                                        break;
                                    }
                            }
                        }
                    }
                }
            }
            catch( XmlException )
            {
            }
            catch( System.IO.FileNotFoundException )
        {
        }
        }

        ///<summary>
        ///   Adds a gap in the report
        ///</summary>
        protected void AddGap()
        {
            IGap gap = section.AddGap( );
            // A fixed gap of 10 units between blocks.
            gap.Height = new DirectHeight( 10f );
        }

        ///<summary>
        ///   Create sub-header
        ///</summary>
        protected void AddResultsGrid( out IGrid grid, string name)
        {
            // add gap
            AddGap( );

            // add sub-title (Gel Results etc)
            IText subTitle = section.AddText( );
            subTitle.Style = subTitleStyle;
            subTitle.AddContent( name );

            // add grid to detail report
            grid = section.AddGrid( );
            // Borders are white on the outside and black on the inside, so only the lines between
            // cells show.
            grid.Borders = new Borders( Pens.White, Pens.Black );
            IColumn col = grid.AddColumn( );
            // The two relative widths divide the grid 30 to 70 between the name column and the
            // value column.
            col.Width = new RelativeWidth( 30 );
            col = grid.AddColumn( );
            col.Width = new RelativeWidth( 70 );
        }

       ///<summary>
        ///   Adds the row to the grid
        ///</summary>
        protected static void AddGridRow( IGrid grid, string rowName, string rowValue )
        {
            // A null grid is ignored, so callers may pass a grid that was never created.
            if( grid == null )
            {
                return;
            }

            // add row to report grid on ms report
            IRow row = grid.AddRow( );

            AddRowCell( row, typeStyle, rowName );
            AddRowCell( row, valueStyle, rowValue );
        }

        ///<summary>
        ///   Adds the channel row to the grid
        ///</summary>
        protected static void AddChannelGridRow( IGrid grid, string rowName )
        {
            if( grid == null )
            {
                return;
            }

            // add row to report grid on ms report
            IRow row = grid.AddRow( );

            // A channel row has just one cell, an underlined label that marks where a channel's
            // rows begin.
            AddRowCell( row, channelStyle, rowName );
        }

        ///<summary>
        ///   Adds the report cell to the row
        ///</summary>
        protected static void AddRowCell( IRow row, Style style, string content )
        {
            ICell cell = row.AddCell( );
            cell.Paddings.All = 1;
            cell.Alignment.Vertical = VerticalAlignment.Middle;

            IText report_text = cell.AddText( );
            report_text.Style = style;
            report_text.AddContent( content );
        }

        ///<summary>
        ///   Adds a column to the report grid
        ///</summary>
        protected static void AddColumn( IGrid table, string title )
        {
            IColumn tableColumn = table.AddColumn( );
            // Every column is a fixed 60 units wide, so the table grows wider with each column
            // added.
            tableColumn.Width = new DirectWidth( 60 );

            // Adding a column also adds its header cell, which keeps headers matched to columns in
            // the order they were added.
            // The grid's one header row, made with its first column.
            GridHeader gridHeader = (GridHeader) table.Find( element => element is GridHeader );
            ICell tableCell = ( (IRow) gridHeader.Find( element => element is IRow ) ?? gridHeader.AddRow( ) ).AddCell( );
            tableCell.Borders = new Borders( Pens.Black );
            tableCell.Paddings.All = 3f;
            tableCell.Background.Brush = tableHeaderBrush;
            tableCell.Alignment.Vertical = VerticalAlignment.Bottom;

            IText tableHeaderText = tableCell.AddText( );
            tableHeaderText.Style = tableTitleStyle;
            tableHeaderText.AddContent( title );
            tableHeaderText.Alignment = TextAlignment.Center;
        }

        ///<summary>
        ///   Adds a value to the report grid
        ///</summary>
        protected static void AddValue( IRow row, string value, bool edited )
        {
            ICell cell = row.AddCell( );
            cell.Borders = new Borders( Pens.Black );
            cell.Paddings.All = 1;
            cell.Alignment.Vertical = VerticalAlignment.Bottom;

            if( edited )
            { 
                // A grey background marks a value that was edited.
                cell.Background.Brush = editedBrush;
            }

            // A null value still adds a bordered, shaded cell, so the row keeps one cell for each
            // column.
            if( value != null )
            {
                IText text = cell.AddText( );
                text.Style = valueStyle;
                text.AddContent( value );
                text.Alignment = TextAlignment.Right;
            }
        }

        ///<summary>
        ///   Extracts the value from an element
        ///</summary>
        protected static string GetElementValue( XmlTextReader reader )
        {
            if( reader.IsEmptyElement )
            {
                return null;
            }

            while ( reader.Read( ) )
            {
                if( reader.NodeType == XmlNodeType.Text )
                {
                    string value = reader.Value;

                    reader.Skip( );

                    // return the info.
                    return value;
                }

                if( reader.NodeType == XmlNodeType.EndElement )
                {
                    // Unlike the ReadXmlFile version, this one returns null rather than an empty
                    // string when the element has no text.
                    return null;
               }
            }

            return null;
        }

        ///<summary>
        ///   Gets string of rectangle attributes
        ///</summary>
        protected static string GetRectangleValues( XmlTextReader reader )
        {
            string left     = reader.GetAttribute( "Left" );
            string right    = reader.GetAttribute( "Right" );
            string top      = reader.GetAttribute( "Top" );
            string bottom   = reader.GetAttribute( "Bottom" );

            // An attribute that is not present is null and is formatted as an empty string.
            return String.Format(
                CultureInfo.InvariantCulture, 
                Resources.RectangleFormat, 
                left, right, top, bottom );
        }

        ///<summary>
        ///   Gets string of band attributes
        ///</summary>
        protected static string GetBandValues( XmlTextReader reader )
        {
            string laneNumber   = reader.GetAttribute( "LaneNumber" );
            string bandNumber    = reader.GetAttribute( "BandNumber" );
            
            return String.Format(
                CultureInfo.InvariantCulture,
                Resources.BandFormat,
                laneNumber, bandNumber );
        }

        ///<summary>
        ///   Gets string of Coordinate attributes
        ///</summary>
        protected static string GetCoordinateValues( XmlTextReader reader, bool swap )
        {
            string x = reader.GetAttribute( "X" );
            string y = reader.GetAttribute( "Y" );

            // When swap is true, Y is written first and X second in the same format.
            if( !swap )
            {
                return String.Format( CultureInfo.InvariantCulture,
                    Resources.CoordFormat, x, y );            }
            else
            {
                return String.Format( CultureInfo.InvariantCulture,
                    Resources.CoordFormat, y, x );
            }
        }

        #endregion 

        #region Protected Fields

        /// <summary>
        /// Styles and brushes are static, so every section shares them.
        /// </summary>
        protected static Style titleStyle = new Style( 
            new Fonts.ArialBold( 16 ), Brushes.Black );
        protected static Style subTitleStyle = new Style( 
            new Fonts.ArialBold( 10 ), Brushes.Black  );
        protected static Style valueStyle = new Style( 
            new Fonts.Arial( 8 ), Brushes.Black  );
        protected static Style typeStyle = new Style( 
            new Fonts.ArialBold( 8 ), Brushes.Black  );
        protected static Style channelStyle = new Style( 
            new Fonts.Arial( 8 ), Brushes.Black  ) { Underline = Pens.Black };
        protected static Style tableTitleStyle = new Style( 
            new Fonts.ArialBold( 8 ), Brushes.White );
        protected static Brush tableHeaderBrush = Brushes.SaddleBrown;
        protected static Brush editedBrush = Brushes.LightGray;

        protected ISection section;
        protected string xmlFileName;
        protected bool tlOnly = false;
        protected int numberChannels;
       
        #endregion

    }
}
