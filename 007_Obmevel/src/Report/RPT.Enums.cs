/*
 * Enumerations shared across the report model: how a height is given, the kind of each element,
 * and choices for font variant, baseline and horizontal alignment, output file format and bullet
 * style.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using Obmevel.Report;
using Obmevel.Report.Data;
using Obmevel.Report.Section;
using Obmevel.Report.Text;

namespace Obmevel.Report
{
    internal enum HeightType { Default, Direct, Relative }

    public enum ElementType
    {
        /// <summary>
        /// Default is fixed at 0, so an unset ElementType reads as Default; the members after it
        /// count up from 1 in the order written.
        /// </summary>
        Default = 0,
        Section, SectionHeader, SectionFooter, SectionWatermark, SectionDecoration,
        Text, Image, Metafile, Frame, Group, Grid, GridColumn, GridHeader, GridFooter,
        GridRow, GridRowTemplate, GridCell, List, ListItem, ListItemTemplate,Tree, TreeNode,
        Flow, FlowColumn, FlowColumnBreak, Site, Label, Line, Polyline, Polygon,
        Rectangle, Ellipse, Arc, Pie, Path, Canvas, Repeater, RepeaterItemTemplate,
        Slot, SlotCell, PageNumber, PageReference, PageBreak, Gap
    }

    public enum FontVariant { Normal, Subscript, Superscript }

    public enum BaselineAlignment { Top, Middle, Bottom, Baseline }

    public enum HorizontalAlignment { Left, Center, Right }

    public enum FileFormat { PDF, XPS, LEAF }

    public enum BulletType { Circle, Square, Decimal, SmallLetters,
        BigLetters, SmallRoman, BigRoman }
}
