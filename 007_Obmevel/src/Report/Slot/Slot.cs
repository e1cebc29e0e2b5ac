using System;
using System.Collections.Generic;
using System.Linq;
using Obmevel.Report.Projection;
using Obmevel.Graphics;

namespace Obmevel.Report.Slot
{
  #region Slot
  /// <summary>
  /// Слот.
  /// </summary>
  internal class Slot : Element, ISlot, IChain
  {
    /// <summary>
    /// Местоположение.
    /// </summary>
    private Location _location;
    /// <summary>
    /// Ширина.
    /// </summary>
    private Width _width;
    /// <summary>
    /// Высота.
    /// </summary>
    private Height _height;
    /// <summary>
    /// Границы.
    /// </summary>
    private Borders _borders;
    /// <summary>
    /// Интервалы.
    /// </summary>
    private Spacings _spacings;
    /// <summary>
    /// Отступы.
    /// </summary>
    private Paddings _paddings;
    /// <summary>
    /// Фон.
    /// </summary>
    private Background _background;
    /// <summary>
    /// Передний план.
    /// </summary>
    private Foreground _foreground;
    /// <summary>
    /// Ячейки.
    /// </summary>
    private CellCollection _cells;
    /// <summary>
    /// Целостность, сохранять в одной области (или перенести в другую область), а не дробить по высоте.
    /// </summary>
    private bool _keepSolid;
    /// <summary>
    /// Расширять нужно обязательно за счет постоянной части документа.
    /// </summary>
    private bool _keepWithNext;
    /// <summary>
    /// Растягивать по высоте остаточную часть.
    /// </summary>
    private bool _stretchOnBreak;
    /// <summary>
    /// Минимальная высота при вынужденном дроблении.
    /// </summary>
    private float _minHeightOnBreak;


    /// <summary>
    /// Конструктор.
    /// </summary>
    public Slot(Report report, IElement parent)
      : base(report, parent)
    {
      // Every style field starts out as the shared Element default instance, and the property
      // getters compare against it by reference. A slot that is never styled therefore allocates
      // nothing of its own.
      _width = Element.DefaultWidth;
      _height = Element.DefaultHeight;
      _borders = Element.DefaultBorders;
      _spacings = Element.DefaultSpacings;
      _paddings = Element.DefaultPaddings;
      _background = Element.DefaultBackground;
      _foreground = Element.DefaultForeground;
      _cells = new CellCollection();
    }

    /// <summary>
    /// Тип элемента.
    /// </summary>
    public override ElementType Type
    {
      get { return ElementType.Slot; }
    }

    /// <summary>
    /// Конструктор.
    /// </summary>
    public Slot(Report report, IElement parent, Location location)
      :
      this(report, parent)
    {
      _location = location;
    }

    /// <summary>
    /// Местоположение.
    /// </summary>
    public Location Location
    {
      get { return _location; }
    }
    /// <summary>
    /// Ширина.
    /// </summary>
    public Width Width
    {
      get
      {
        // Reading the property replaces the shared default with a private instance, so callers can
        // edit it without changing the default for every element. Use GetWidth() to read the value
        // without forcing this copy.
        if (_width == Element.DefaultWidth)
          _width = new Width();
        return _width;
      }
      set
      {
        // Assigning null goes back to the shared default, so the field never holds null. Measure
        // relies on this when it reads _width.Type.
        if (value != null)
          _width = value;
        else
          _width = Element.DefaultWidth;
      }
    }
    /// <summary>
    /// Высота.
    /// </summary>
    public Height Height
    {
      get
      {
        if (_height == Element.DefaultHeight)
          _height = new Height();
        return _height;
      }
      set
      {
        if (value != null)
          _height = value;
        else
          _height = Element.DefaultHeight;
      }
    }
    /// <summary>
    /// Границы.
    /// </summary>
    public Borders Borders
    {
      get
      {
        if (_borders == Element.DefaultBorders)
          _borders = new Borders();
        return _borders;
      }
      set
      {
        if (value != null)
          _borders = value;
        else
          _borders = Element.DefaultBorders;
      }
    }
    /// <summary>
    /// Интервалы.
    /// </summary>
    public Spacings Spacings
    {
      get
      {
        if (_spacings == Element.DefaultSpacings)
          _spacings = new Spacings();
        return _spacings;
      }
      set
      {
        if (value != null)
          _spacings = value;
        else
          _spacings = Element.DefaultSpacings;
      }
    }
    /// <summary>
    /// Отступы.
    /// </summary>
    public Paddings Paddings
    {
      get
      {
        if (_paddings == Element.DefaultPaddings)
          _paddings = new Paddings();
        return _paddings;
      }
      set
      {
        if (value != null)
          _paddings = value;
        else
          _paddings = Element.DefaultPaddings;
      }
    }
    /// <summary>
    /// Фон.
    /// </summary>
    public Background Background
    {
      get
      {
        if (_background == Element.DefaultBackground)
          _background = new Background();
        return _background;
      }
      set
      {
        if (value != null)
          _background = value;
        else
          _background = Element.DefaultBackground;
      }
    }
    /// <summary>
    /// Передний план.
    /// </summary>
    public Foreground Foreground
    {
      get
      {
        if (_foreground == Element.DefaultForeground)
          _foreground = new Foreground();
        return _foreground;
      }
      set
      {
        if (value != null)
          _foreground = value;
        else
          _foreground = Element.DefaultForeground;
      }
    }

    /// <summary>
    /// Ячейки.
    /// </summary>
    public CellCollection Cells
    {
      get { return _cells; }
    }

    /// <summary>
    /// Целостность, сохранять в одной области (или перенести в другую область), а не дробить по высоте.
    /// </summary>
    public bool KeepSolid
    {
      get { return _keepSolid; }
      set { _keepSolid = value; }
    }
    /// <summary>
    /// Расширять нужно обязательно за счет постоянной части документа.
    /// </summary>
    public bool KeepWithNext
    {
      get { return _keepWithNext; }
      set { _keepWithNext = value; }
    }
    /// <summary>
    /// Растягивать по высоте остаточную часть.
    /// </summary>
    public bool StretchOnBreak
    {
      get { return _stretchOnBreak; }
      set { _stretchOnBreak = value; }
    }
    /// <summary>
    /// Минимальная высота при вынужденном дроблении.
    /// </summary>
    public float MinHeightOnBreak
    {
      get { return _minHeightOnBreak; }
      set { _minHeightOnBreak = value; }
    }

    /// <summary>
    /// Получить настройки ширины.
    /// </summary>
    /// <returns>Настройка ширины.</returns>
    public Width GetWidth()
    {
      // This returns the raw field, which may be the shared default, and it never allocates.
      // Measure and other readers use it, and callers must not modify the object it returns.
      return _width;
    }
    /// <summary>
    /// Получить настройки высоты.
    /// </summary>
    /// <returns>Настройка высоты.</returns>
    public Height GetHeight()
    {
      return _height;
    }
    /// <summary>
    /// Получить настройки бордюра.
    /// </summary>
    /// <returns>Настройка бордюра.</returns>
    public Borders GetBorders()
    {
      return _borders;
    }
    /// <summary>
    /// Получить настройки интервала.
    /// </summary>
    /// <returns>Настройка интервала.</returns>
    public Spacings GetSpacings()
    {
      return _spacings;
    }
    /// <summary>
    /// Получить настройки отступа.
    /// </summary>
    /// <returns>Настройка отступа.</returns>
    public Paddings GetPaddings()
    {
      return _paddings;
    }
    /// <summary>
    /// Получить настройки фона.
    /// </summary>
    /// <returns>Настройка фона.</returns>
    public Background GetBackground()
    {
      return _background;
    }
    /// <summary>
    /// Получить настройки переднего плана.
    /// </summary>
    /// <returns>Настройка переднего плана.</returns>
    public Foreground GetForeground()
    {
      return _foreground;
    }

    /// <summary>
    /// Добавить ячейку.
    /// </summary>
    /// <returns>Ячейка.</returns>
    public ICell AddCell()
    {
      // The new cell is parented to this slot and added to the end, and its order in _cells is its
      // left-to-right position in the row.
      var cell = new Cell(_report, this);
      _cells.Add(cell);
      return cell;
    }
    /// <summary>
    /// Очистить слот.
    /// </summary>
    public void Clear()
    {
      _cells.Clear();
    }
    /// <summary>
    /// Удалить элемент.
    /// </summary>
    /// <param name="element">Элемент.</param>
    public void Remove(IElement element)
    {
      // The cast throws InvalidCastException for an element that is not a Cell.
      _cells.Remove((Cell)element);
    }

    /// <summary>
    /// Найти элемент.
    /// </summary>
    /// <param name="match">Условие поиска.</param>
    /// <returns>Элемент.</returns>
    public IElement Find(Predicate<IElement> match)
    {
      foreach (Cell cell in _cells)
        if (match(cell))
          return cell;
      return null;
    }
    /// <summary>
    /// Найти элемент.
    /// </summary>
    /// <param name="match">Условие поиска.</param>
    /// <returns>Элемент.</returns>
    public IElement Find(Func<IElement, Int32, bool> match)
    {
      // i counts the cells visited so far, so the predicate gets each cell's zero-based position
      // in the row.
      int i = 0;
      foreach (Cell cell in _cells)
      {
        if (match(cell, i))
          return cell;
        i++;
      }
      return null;
    }

    /// <summary>
    /// Найти элементы.
    /// </summary>
    /// <param name="match">Условие поиска.</param>
    /// <returns>Список найденных элементов.</returns>
    public List<IElement> Select(Predicate<IElement> match)
    {
      var list = new List<IElement>();
      Perform(match, element => list.Add(element));
      return list;
    }
    /// <summary>
    /// Найти элементы.
    /// </summary>
    /// <param name="match">Условие поиска.</param>
    /// <returns>Список найденных элементов.</returns>
    public List<IElement> Select(Func<IElement, Int32, bool> match)
    {
      var list = new List<IElement>();
      Perform(match, element => list.Add(element));
      return list;
    }

    /// <summary>
    /// Выполнить действие.
    /// </summary>
    /// <param name="match">Условие поиска.</param>
    /// <param name="action">Действие.</param>
    public void Perform(Predicate<IElement> match, Action<IElement> action)
    {
      foreach (Cell cell in _cells)
        if (match(cell))
          action(cell);
    }
    /// <summary>
    /// Выполнить действие.
    /// </summary>
    /// <param name="match">Условие поиска.</param>
    /// <param name="action">Действие.</param>
    public void Perform(Func<IElement, Int32, bool> match, Action<IElement> action)
    {
      int i = 0;
      foreach (Cell cell in _cells)
      {
        if (match(cell, i))
          action(cell);
        i++;
      }
    }

    /// <summary>
    /// Измерить.
    /// </summary>
    /// <param name="composition">Композиция.</param>
    /// <param name="graphics">Графика.</param>
    /// <param name="breakApart">Признак необходимости дробления.</param>
    /// <returns>Result.</returns>
    public override MeasureResult Measure(Composition composition, IGraphics graphics, bool breakApart)
    {
      // An empty slot takes up no space at all: it adds nothing to the composition and reports
      // everything as placed.
      if (_cells.Count == 0)
        return MeasureResult.All;

      var frameWidth = 0F;
      switch (_width.Type)
      {
        case WidthType.Default:
          // For Default and Relative widths the base is the scene width minus the slot's own left
          // and right spacing. For example, a scene of 500 with spacings of 10 and 10 and a
          // Relative value of 50 gives (500-20)*50/100 = 240.
          frameWidth = composition.Scene.Width - _spacings.Left - _spacings.Right;
          break;
        case WidthType.Direct:
          frameWidth = ((DirectWidth)_width).Value;
          break;
        case WidthType.Relative:
          frameWidth = (composition.Scene.Width - _spacings.Left - _spacings.Right) * ((RelativeWidth)_width).Value / 100F;
          break;
      }
      if (frameWidth < 0)
        frameWidth = 0;

      // The frame may only use the height that is still free on the page, after the slot's top and
      // bottom spacing are taken off. It is clamped at 0 when that space is already used up.
      var frameHeight = composition.ResidualHeight - _spacings.Top - _spacings.Bottom;
      if (frameHeight < 0)
        frameHeight = 0;

      var frame = new Composition();
      frame.Parent = composition;
      frame.Left = composition.Scene.Left; frame.Top = composition.Scene.Top;
      frame.Width = frameWidth; frame.Height = frameHeight;
      frame.Borders = _borders; frame.Spacings = _spacings; frame.Paddings = _paddings;
      frame.Background = _background; frame.Foreground = _foreground;
      // When a Location is set, the frame is placed at that fixed offset and rotation and ignores
      // the current flow. Otherwise it is stacked below the content already placed, at
      // ActiveHeight.
      if (_location != null)
      {
        frame.Left += _location.Left; frame.Top += _location.Top;
        frame.Angle = _location.Angle;
      }
      else
      {
        frame.Left += _spacings.Left; frame.Top += composition.ActiveHeight + _spacings.Top;
      }
      frame.ResetScene();

      //Меряем ширину
      var directWidth = 0F; var relativeWidth = 0F;
      // First pass. Direct cells reserve their fixed width plus their spacing. A Default cell
      // counts as a relative weight of 100, and a Relative cell counts its own value as its
      // weight.
      foreach (Cell cell in _cells)
      {
        var width = cell.GetWidth();
        var spacings = cell.GetSpacings();
        switch (width.Type)
        {
          case WidthType.Default:
            relativeWidth += 100F;
            break;
          case WidthType.Direct:
            directWidth += ((DirectWidth)width).Value + spacings.Left + spacings.Right;
            break;
          case WidthType.Relative:
            relativeWidth += ((RelativeWidth)width).Value;
            break;
        }
      }
      // Relative and Default cells share whatever width the Direct cells leave, never less than 0.
      var relativeFrameWidth = frame.Scene.Width - directWidth;
      if (relativeFrameWidth < 0)
        relativeFrameWidth = 0;

      foreach (Cell cell in _cells)
      {
        var width = cell.GetWidth();
        var spacings = cell.GetSpacings();
        switch (width.Type)
        {
          case WidthType.Default:
            if (relativeWidth > 0)
              cell.ActiveWidth = (100F * relativeFrameWidth / relativeWidth) - spacings.Left - spacings.Right;
            break;
          case WidthType.Direct:
            cell.ActiveWidth = ((DirectWidth)width).Value;
            break;
          case WidthType.Relative:
            if (relativeWidth > 0)
              cell.ActiveWidth = (((RelativeWidth)width).Value * relativeFrameWidth / relativeWidth) - spacings.Left - spacings.Right;
            break;
        }
      }
      var stop = false;
      //Меряем содержимое ячеек
      foreach (Cell cell in _cells)
      {
        var spacings = cell.GetSpacings();

        // A cell that was fully placed on an earlier page gets only an empty area here. This keeps
        // its column and background in the row and keeps frame.Content in step with _cells, one
        // area per cell, in order.
        if (!cell.Measured)
        {
          var cres = cell.Measure(frame, graphics, breakApart);
          switch (cres)
          {
            case MeasureResult.None:
              // If any cell cannot fit even partly, the whole slot is given up and every cell's
              // progress is reset.
              Reset(); return MeasureResult.None;
            case MeasureResult.Some:
              // With KeepSolid, a partial fit is turned into a full retry on the next page, unless
              // breakApart forces the split.
              if (_keepSolid && !breakApart)
              {
                Reset(); return MeasureResult.None;
              }
              stop = true;
              break;
          }
        }
        else
        {
          var area = new Area();
          area.Parent = frame;
          area.Left = frame.Scene.Left + spacings.Left; area.Top = frame.Scene.Top + spacings.Top;
          area.Width = cell.ActiveWidth; area.Borders = cell.GetBorders();
          area.Paddings = cell.GetPaddings(); area.Background = cell.GetBackground();
          frame.Content.Add(area);
        }

        // The scene cursor moves right past this cell's width and spacing, so the next cell starts
        // after it.
        frame.Scene.Left += spacings.Left + cell.ActiveWidth + spacings.Right;
      }

      //Определяем максимальную высоту ячеек
      var ch = frame.TopOffset + frame.Top + frame.Scene.Top + frame.ActiveHeight;
      var i = 0;
      foreach (Cell cell in _cells)
      {
        var area = frame.Content[i];
        var ah = area.TopOffset + area.Top + area.Height + cell.GetSpacings().Bottom;
        if (ch < ah)
          ch = ah;
        i++;
      }
      frame.ActiveHeight = ch - frame.TopOffset - frame.Top - frame.Scene.Top;

      //Отменяем остаточные поля.
      if (frame.ResidualHeight > 0)
        frame.Height -= frame.ResidualHeight;
      //Сбрасываем рабочую область.
      frame.ResetScene();

      switch (_height.Type)
      {
        case HeightType.Default:
          frameHeight = frame.Height;
          break;
        case HeightType.Direct:
          frameHeight = ((DirectHeight)_height).Value;
          break;
        case HeightType.Relative:
          frameHeight = (composition.ResidualHeight - _spacings.Top - _spacings.Bottom) * ((RelativeHeight)_height).Value / 100F;
          break;
      }

      // A slot in the normal flow whose required height is more than the free space is rejected,
      // so it can be placed on a later page.
      if (_location == null && frameHeight > (composition.ResidualHeight - _spacings.Top - _spacings.Bottom))
      {
        Reset(); return MeasureResult.None;
      }

      if (stop)
      {
        // StretchOnBreak makes the part that was split fill the rest of the page.
        if (_stretchOnBreak)
          frameHeight = composition.ResidualHeight - _spacings.Top - _spacings.Bottom;
        if (frame.Height < frameHeight)
          frame.Height = frameHeight;
        // If the split part ends up below MinHeightOnBreak, the slot is not split and moves on
        // whole.
        if (_minHeightOnBreak > 0 && frame.Height < _minHeightOnBreak)
        {
          Reset(); return MeasureResult.None;
        }
      }
      else
      {
        if (frame.Height < frameHeight)
          frame.Height = frameHeight;
      }

      //Сбрасываем рабочую область.
      frame.ResetScene();
      
      //Подравниваем по высоте и расставляем ячейки.
      ch = frame.TopOffset + frame.Top + frame.Scene.Top + frame.Scene.Height;
      i = 0;
      foreach (Cell cell in _cells)
      {
        var area = frame.Content[i];
        // Every cell area is stretched to the same bottom line as the final frame, so the
        // backgrounds and borders in the row line up. The alignment below then uses that height.
        area.Height = ch - area.TopOffset - area.Top - cell.Spacings.Bottom;
        //Выравнивание.
        if (area is Composition)
        {
          area.ResetScene();
          var align = cell.GetAlignment();
          Composition.Align((Composition)area, align.Horizontal);
          Composition.Align((Composition)area, align.Vertical);
        }
        i++;
      }

      //Добавляем охранную ячейку в основную композицию.
      composition.Content.Add(frame);
      // Only the first frame, the one on the first page, is kept as the slot's area. Frames from
      // later pages do not replace it.
      if (_area == null)
        _area = frame;

      // A slot with a fixed Location does not move the flow forward.
      if (_location == null)
        composition.ActiveHeight += frame.Height + _spacings.Top + _spacings.Bottom;

      if (stop)
        return MeasureResult.Some;
      return MeasureResult.All;
    }

    /// <summary>
    /// Получить состояние.
    /// </summary>
    /// <returns>Состояние.</returns>
    protected override IElementState GetStateImpl()
    {
      var list = new ElementStateCollection();
      foreach (Cell cell in _cells)
      {
        var state = cell.GetState();
        list.Add(state);
      }
      return new SlotState(list, _area);
    }
    /// <summary>
    /// Установить состояние.
    /// </summary>
    /// <param name="state">Состояние.</param>
    protected override void SetStateImpl(IElementState state)
    {
      var list = ((SlotState)state).CellStates;
      // Cell states are restored only if the number of cells has not changed since they were
      // captured. The slot's own state is restored in either case.
      if (list.Count == _cells.Count)
      {
        var i = 0;
        foreach (Cell cell in _cells)
          cell.SetState(list[i++]);
      }
      base.SetStateImpl(state);
    }

    /// <summary>
    /// Сбросить в исходное состояние.
    /// </summary>
    public override void Reset()
    {
      foreach (Cell cell in _cells)
        cell.Reset();
      base.Reset();
    }
    /// <summary>
    /// Обработать.
    /// </summary>
    /// <param name="visitor">Посетитель.</param>
    public override void Process(IVisitor visitor)
    {
      // The visitor sees the slot before its cells, in row order, and Exit is called after all of
      // them.
      visitor.Process(this);
      foreach (Cell cell in _cells)
        cell.Process(visitor);
      visitor.Exit(this);
    }


    /// <summary>
    /// Состояние слота.
    /// </summary>
    private class SlotState : ElementState
    {
      /// <summary>
      /// Дочерние состояния.
      /// </summary>
      private ElementStateCollection _cellStates;

      /// <summary>
      /// Конструктор.
      /// </summary>
      /// <param name="cellStates">Состояния ячеек.</param>
      /// <param name="area">Ссылка на область.</param>
      public SlotState(ElementStateCollection cellStates, Area area)
        : base(area)
      {
        _cellStates = cellStates;
      }

      /// <summary>
      /// Состояния ячеек.
      /// </summary>
      public ElementStateCollection CellStates
      {
        get { return _cellStates; }
      }
    }
  }
  #endregion
}
