/*
 * Collects the distinct patterns used by texts, tables, grids, flows, lists and trees. For each of
 * the six kinds it keeps an ordered pattern collection and a map from pattern to id. Each Process
 * override reads its element's pattern. If the pattern is non-null and new, it is appended and the
 * collection's Count right after the append becomes its id, so ids start at 1. The GetId overloads
 * look up those ids and return -1 for null or unseen patterns. Their answers therefore depend on
 * which elements were processed before the call.
 */
using System;
using System.Collections.Generic;
using Obmevel.Report.Text;
using Obmevel.Report.Table;
using Obmevel.Report.Grid;
using Obmevel.Report.Flow;
using Obmevel.Report.List;
using Obmevel.Report.Tree;

namespace Obmevel.Report.Collectors
{
  /// <summary>
  /// Pattern collector.
  /// </summary>
  internal class PatternCollector : Visitor
  {
    /// <summary>
    /// Ordered pattern lists, one per kind, exposed through the properties below.
    /// </summary>
    private Text.PatternCollection _textPatterns;
    private Table.PatternCollection _tablePatterns;
    private Grid.PatternCollection _gridPatterns;
    private Flow.PatternCollection _flowPatterns;
    private List.PatternCollection _listPatterns;
    private Tree.PatternCollection _treePatterns;

    /// <summary>
    /// Id lookups per kind. Only these maps decide whether a pattern is new; the collections above
    /// are never searched. Keys compare by each Pattern type's equality.
    /// </summary>
    private Dictionary<Text.Pattern, int> _textPatternIds;
    private Dictionary<Table.Pattern, int> _tablePatternIds;
    private Dictionary<Grid.Pattern, int> _gridPatternIds;
    private Dictionary<Flow.Pattern, int> _flowPatternIds;
    private Dictionary<List.Pattern, int> _listPatternIds;
    private Dictionary<Tree.Pattern, int> _treePatternIds;

    public PatternCollector()
    {
      _textPatterns = new Text.PatternCollection();
      _tablePatterns = new Table.PatternCollection();
      _gridPatterns = new Grid.PatternCollection();
      _flowPatterns = new Flow.PatternCollection();
      _listPatterns = new List.PatternCollection();
      _treePatterns = new Tree.PatternCollection();

      _textPatternIds = new Dictionary<Text.Pattern, int>(25);
      _tablePatternIds = new Dictionary<Table.Pattern, int>(25);
      _gridPatternIds = new Dictionary<Grid.Pattern, int>(25);
      _flowPatternIds = new Dictionary<Flow.Pattern, int>(25);
      _listPatternIds = new Dictionary<List.Pattern, int>(25);
      _treePatternIds = new Dictionary<Tree.Pattern, int>(25);
    }

    public Text.PatternCollection TextPatterns
    {
      get { return _textPatterns; }
    }

    public Table.PatternCollection TablePatterns
    {
      get { return _tablePatterns; }
    }

    public Grid.PatternCollection GridPatterns
    {
      get { return _gridPatterns; }
    }

    public Flow.PatternCollection FlowPatterns
    {
      get { return _flowPatterns; }
    }

    public List.PatternCollection ListPatterns
    {
      get { return _listPatterns; }
    }

    public Tree.PatternCollection TreePatterns
    {
      get { return _treePatterns; }
    }

    public override void Process(Obmevel.Report.Text.Text text)
    {
      Text.Pattern pattern = text.Pattern;
      // The map check comes before Add, so a pattern shared by several texts is stored once. The
      // id is the Count after Add: for example, the third distinct text pattern gets 3.
      if (pattern != null && !_textPatternIds.ContainsKey(pattern))
      {
        _textPatterns.Add(pattern);
        _textPatternIds.Add(pattern, _textPatterns.Count);
      }
    }

    public override void Process(Obmevel.Report.Table.Table table)
    {
      Table.Pattern pattern = table.Pattern;
      // Same scheme as for texts, but with separate numbering, so a table pattern and a text
      // pattern can both have id 1.
      if (pattern != null && !_tablePatternIds.ContainsKey(pattern))
      {
        _tablePatterns.Add(pattern);
        _tablePatternIds.Add(pattern, _tablePatterns.Count);
      }
    }

    public override void Process(Obmevel.Report.Grid.Grid grid)
    {
      Grid.Pattern pattern = grid.Pattern;
      if (pattern != null && !_gridPatternIds.ContainsKey(pattern))
      {
        _gridPatterns.Add(pattern);
        _gridPatternIds.Add(pattern, _gridPatterns.Count);
      }
    }

    public override void Process(Flow.Flow flow)
    {
      Flow.Pattern pattern = flow.Pattern;
      if (pattern != null && !_flowPatternIds.ContainsKey(pattern))
      {
        _flowPatterns.Add(pattern);
        _flowPatternIds.Add(pattern, _flowPatterns.Count);
      }
    }

    public override void Process(Obmevel.Report.List.List list)
    {
      Obmevel.Report.List.Pattern pattern = list.Pattern;
      if (pattern != null && !_listPatternIds.ContainsKey(pattern))
      {
        _listPatterns.Add(pattern);
        _listPatternIds.Add(pattern, _listPatterns.Count);
      }
    }

    public override void Process(Obmevel.Report.Tree.Tree tree)
    {
      Tree.Pattern pattern = tree.Pattern;
      if (pattern != null && !_treePatternIds.ContainsKey(pattern))
      {
        _treePatterns.Add(pattern);
        _treePatternIds.Add(pattern, _treePatterns.Count);
      }
    }

    /// <summary>
    /// Returns -1 both for null and for a pattern never processed, so the result cannot tell these
    /// two cases apart. Otherwise the id is 1-based.
    /// </summary>
    public int GetId(Text.Pattern pattern)
    {
      if (pattern == null) return -1;
      else
        if (_textPatternIds.ContainsKey(pattern)) return _textPatternIds[pattern];
        else return -1;

    }

    public int GetId(Table.Pattern pattern)
    {
      if (pattern == null) return -1;
      else
        if (_tablePatternIds.ContainsKey(pattern)) return _tablePatternIds[pattern];
        else return -1;

    }

    public int GetId(Grid.Pattern pattern)
    {
      if (pattern == null) return -1;
      else
        if (_gridPatternIds.ContainsKey(pattern)) return _gridPatternIds[pattern];
        else return -1;

    }

    public int GetId(Flow.Pattern pattern)
    {
      if (pattern == null) return -1;
      else
        if (_flowPatternIds.ContainsKey(pattern)) return _flowPatternIds[pattern];
        else return -1;

    }

    public int GetId(List.Pattern pattern)
    {
      if (pattern == null) return -1;
      else
        if (_listPatternIds.ContainsKey(pattern)) return _listPatternIds[pattern];
        else return -1;
    }

    /// <summary>
    /// Same lookup for tree patterns. It finds only patterns of trees already passed to
    /// Process(Tree).
    /// </summary>
    public int GetId(Tree.Pattern pattern)
    {
      if (pattern == null) return -1;
      else
        if (_treePatternIds.ContainsKey(pattern)) return _treePatternIds[pattern];
        else return -1;
    }
  }
}
