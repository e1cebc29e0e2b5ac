/*
 * Delegate types that each take a string id and return a style, data context, value formatter or
 * template selector.
 */
using System;
using Obmevel.Graphics;
using Obmevel.Report.Data;
using Obmevel.Report.Grid;
using Obmevel.Report.List;
using Obmevel.Report.Text;
using Obmevel.Report.Tree;

namespace Obmevel.Report
{
	public delegate Style GetStyleDelegate(String id);
	public delegate IDataContext GetDataContextDelegate(String id);
	public delegate IValueFormatter GetValueFormatterDelegate(String id);
	public delegate ITemplateSelector GetTemplateSelectorDelegate(String id);
}
