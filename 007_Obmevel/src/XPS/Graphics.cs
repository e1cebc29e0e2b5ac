/*
 * Turns drawing calls into XPS FixedPage markup, writing elements through a Writer into the page
 * stream as each call arrives. Font, brush, pen, spacing and matrix settings live in fields and
 * are snapshotted on a stack whose entries each own one open Canvas element, so restoring a state
 * closes canvases back to the last snapshot. Text is held in a TextState buffer so strings
 * continuing on one line merge into a single Glyphs element. Every setting change or drawing call
 * flushes that buffer first. Shapes are collected into a Path, either per call or between
 * StartShape and EndShape, then written as a Path element or applied as a clip, and Flush must
 * come last to close the open canvases and the page element.
 */
using System;
using System.IO;
using System.Collections.Generic;

using Obmevel.Utils;
using Obmevel.Graphics;

namespace Obmevel.XPS {
  /// <summary>
  /// Holds one writer on the page stream for its whole life: the constructor starts the FixedPage
  /// element and Flush ends it, so Flush has to be the final call made on an instance.
  /// </summary>
  internal class Graphics: IGraphics, Obmevel.Graphics.IGraphics {

    /// <summary>
    /// Because _freshState is still false here, the FROM_POINTS Transform below cannot reuse a
    /// canvas. It opens a nested Canvas carrying that scale and pushes a DummyState for it, so
    /// every later coordinate is given in points.
    /// </summary>
    public Graphics(Page page) {
      _page = page;
      _textState = new TextState();
      // Start the page element and set its size
      _writer = new Writer(_page.Stream);
      _writer.StartElement("FixedPage");
      _writer.SetAttribute("xmlns", "http://schemas.microsoft.com/xps/2005/06");
      // The page size is converted for the FixedPage attributes, while drawn content relies on the
      // FROM_POINTS scale applied below instead.
      _writer.SetAttribute("Width", Converter.PointsToPixels(_page.Width));
      _writer.SetAttribute("Height", Converter.PointsToPixels(_page.Height));
      _writer.SetAttribute("xml:lang", "en-US");
      // _matrix tracks only transforms requested by callers. It is reset after the initial scale,
      // so Transformation, saved states and HyperlinkArea never include that scale.
      _matrix = new Obmevel.Graphics.Matrix();
      _states = new Stack<State>();
      // Even-odd filling is the default until AlternateFill is cleared.
      _alternateFill = true;

      // Set the correct coordinate transformation
      Transform(new Obmevel.Graphics.Matrix(FROM_POINTS, 0, 0, FROM_POINTS, 0, 0));

      // Reset it (since tranformation is saved)
      _matrix.Reset();
    }

    public Page Page {
      get { return _page; }
    }

    private Page _page;
    private Writer _writer;
    private Obmevel.Graphics.Matrix _matrix;

    #region Setting objects

    /// <summary>
    /// The top entry belongs to the innermost open Canvas. RealState entries come from SaveState
    /// and SaveClip, and DummyState entries from extra canvases opened by Transform and ClipPath.
    /// </summary>
    private Stack<State> _states;
    /// <summary>
    /// True only while the newest Canvas from PushState has no attribute or child yet. This lets
    /// Transform or ClipPath put their attribute on it instead of nesting another Canvas, and
    /// anything written afterwards clears it.
    /// </summary>
    private bool _freshState;

    /// <summary>
    /// Changing the font first flushes buffered text so that text is written with the old font.
    /// Ascent, descent and height are scaled by the size, e.g. size 12 and ascent 0.8 give 9.6.
    /// Setting null keeps the old metrics but makes DrawString and CharWidth do nothing.
    /// </summary>
    public Obmevel.Graphics.Font Font {
      get { return _font; }
      set {
        if(_font != value) {
          FlushText();
          _font = value;
          if(_font != null) {
            _xpsFont = _page.GetFont(_font);
            _fontSize = _font.Size;
            _fontAscent = _fontSize * _xpsFont.Ascent;
            _fontDescent = _fontSize * _xpsFont.Descent;
            _fontHeight = _fontSize * _xpsFont.Height;
            // Dropping the cached metrics makes FontMetrics rebuild them from the new values on
            // next read.
            _fm = null;

            // Specify real font size
            _xpsFont.Size = _fontSize;
          } else {
            _xpsFont = null;
          }
        }
      }
    }
    private Obmevel.Graphics.Font _font;

    /// <summary>
    /// Indirect brushes are kept apart in _indirectBrush so each fill can bind them to the bounds
    /// of the shape or text run being painted. Any other brush, or null, clears that field.
    /// </summary>
    public Obmevel.Graphics.Brush Brush {
      get { return _brush; }
      set {
        if(_brush != value) {
          FlushText();
          _indirectBrush = null;
          _brush = value;
          if((_brush != null) && (_brush is IndirectBrush)) {
            _indirectBrush = (IndirectBrush)_brush;
          }
        }
      }
    }
    /// <summary>
    /// Returns null for empty or negative bounds, which SaveBrush treats as no fill; a horizontal
    /// line's path, with height 0, therefore gets no fill.
    /// </summary>
    private Obmevel.Graphics.Brush BoundIndirectBrush(Obmevel.Graphics.Rectangle rectangle) {
      if((rectangle.Width <= 0) || (rectangle.Height <= 0)) { return null; }
      return _indirectBrush.Bound(rectangle.X, rectangle.Y, rectangle.Width, rectangle.Height);
    }
    private Obmevel.Graphics.Brush _brush;
    private Obmevel.Graphics.IndirectBrush _indirectBrush;

    public Obmevel.Graphics.Pen Pen {
      get { return _pen; }
      set {
        if(_pen != value) {
          FlushText();
          _pen = value;
        }
      }
    }
    private Obmevel.Graphics.Pen _pen;

    /// <summary>
    /// Built on first read after a font change and reused until the next one. Before any font is
    /// set, all three values are zero.
    /// </summary>
    public Obmevel.Graphics.FontMetrics FontMetrics {
      get {
        if(_fm == null) {
          _fm = new Obmevel.Graphics.FontMetrics(_fontAscent, _fontDescent, _fontHeight);
        }
        return _fm;
      }
    }

    /// <summary>
    /// Returns a copy, so changes made by the caller do not reach the matrix used for hyperlinks or
    /// saved in states.
    /// </summary>
    public Obmevel.Graphics.Matrix Transformation {
      get { return _matrix.Clone(); }
    }

    public bool HyperlinkStarted {
      get { return _hyperlinkStarted; }
    }

    /// <summary>
    /// Buffered text is flushed before the change because its width was measured with the old
    /// spacing, and FlushText derives glyph advances from the spacing in force when it runs.
    /// </summary>
    public float CharSpacing {
      get { return _charSpacing; }
      set {
        if(_charSpacing != value) {
          FlushText();
          _charSpacing = value;
        }
      }
    }

    /// <summary>
    /// No flush is needed here: the value only selects the fill rule at the moment a shape is
    /// emitted, not anything in buffered text.
    /// </summary>
    public bool AlternateFill {
      get { return _alternateFill; }
      set { _alternateFill = value; }
    }

    /// <summary>
    /// Non-null only while a shape is being built. _paintMode is the mode given by whichever call
    /// created the path.
    /// </summary>
    private Obmevel.Graphics.Path _path;
    private Obmevel.Graphics.PaintMode _paintMode;
    private Font _xpsFont;
    /// <summary>
    /// Action of the open hyperlink. It is null when none is started or no target was resolved, and
    /// then HyperlinkArea records nothing.
    /// </summary>
    private Action _xpsAction;

    /// <summary>
    /// Metrics scaled to the current font size; they keep their values when Font is set to null.
    /// </summary>
    private float _fontSize;
    private float _fontAscent;
    private float _fontDescent;
    private float _fontHeight;
    private Obmevel.Graphics.FontMetrics _fm;
    private bool _hyperlinkStarted;

    /// <summary>
    /// Right edge of the most recently added string: its x plus its StringWidth.
    /// </summary>
    private float _posX;

    private float _charSpacing;

    private bool _alternateFill;

    #endregion

    #region State

    private enum StateType {
      Real,
      Dummy,
    }

    private abstract class State {
      public abstract StateType Type {
        get;
      }
    }

    /// <summary>
    /// Snapshot of the drawing settings taken by PushState. The matrix is stored as a clone so
    /// later transforms leave the snapshot unchanged.
    /// </summary>
    private class RealState: State {
      public override StateType Type {
        get { return StateType.Real; }
      }

      public Obmevel.Graphics.Font Font {
        get { return _font; }
        set { _font = value; }
      }
      public Obmevel.Graphics.Brush Brush {
        get { return _brush; }
        set { _brush = value; }
      }
      public Obmevel.Graphics.Pen Pen {
        get { return _pen; }
        set { _pen = value; }
      }
      public Obmevel.Graphics.Matrix Matrix {
        get { return _matrix; }
        set { _matrix = value; }
      }
      public float CharSpacing {
        get { return _charSpacing; }
        set { _charSpacing = value; }
      }
      public bool AlternateFill {
        get { return _alternateFill; }
        set { _alternateFill = value; }
      }

      private Obmevel.Graphics.Font _font;
      private Obmevel.Graphics.Brush _brush;
      private Obmevel.Graphics.Pen _pen;
      private Obmevel.Graphics.Matrix _matrix;
      private float _charSpacing;
      private bool _alternateFill;
    }

    /// <summary>
    /// Marks a Canvas opened only to carry a transform or a clip. Popping it closes that element
    /// without restoring any settings.
    /// </summary>
    private class DummyState: State {
      public override StateType Type {
        get { return StateType.Dummy; }
      }
    }

    /// <summary>
    /// Opens a Canvas and records the current settings. The matching PopState closes this Canvas
    /// and every nested one opened after it.
    /// </summary>
    private void PushState() {
      // Create the canvas
      _writer.StartElement("Canvas");
      _freshState = true;

      // Set real state
      RealState state = new RealState();
      state.Font = _font;
      state.Brush = _brush;
      state.Pen = _pen;
      state.Matrix = _matrix.Clone();
      state.CharSpacing = _charSpacing;
      state.AlternateFill = _alternateFill;
      _states.Push(state);
    }

    /// <summary>
    /// Pops entries until the first RealState, closing one Canvas per entry, so transforms and
    /// clips made after a save end with it. Example: SaveState, Transform (reuses the fresh
    /// canvas), Transform, ClipRectangle leaves Real, Dummy, Dummy, and one RestoreState closes
    /// three canvases. With no RealState left, it empties the stack.
    /// </summary>
    private void PopState() {
      // Cycle through stack
      while(_states.Count > 0) {
        // Pop state
        State state = _states.Pop();

        // This closes canvas being associated with this state
        _writer.EndElement();
        // A parent canvas that is reopened already holds content, so a later transform or clip
        // must nest a new canvas.
        _freshState = false;

        // Check for real state
        if(state.Type == StateType.Real) {
          RealState realState = (RealState)state;

          // Assign state back
          Font = realState.Font;
          Brush = realState.Brush;
          Pen = realState.Pen;
          _matrix = realState.Matrix;
          _charSpacing = realState.CharSpacing;
          _alternateFill = realState.AlternateFill;

          // Don't cycle any further
          break;
        }
      }
    }

    #endregion

    #region Drawing

    /// <summary>
    /// Writes the current _path as one Path element. A solid fill fits in a Fill attribute. Other
    /// brush types make SaveBrush return false and are written as a Path.Fill child after Data,
    /// since XML attributes must all sit in the start tag before any child.
    /// </summary>
    private void DrawPath(bool fill, bool stroke) {
      _writer.StartElement("Path");
      _freshState = false;
      Obmevel.Graphics.Brush indirectBrush = _brush;
      bool supported = true;
      if(fill) {
        // An indirect brush is bound to the path's bounds just before it is written.
        if(_indirectBrush != null) { indirectBrush = BoundIndirectBrush(_path.GetBounds()); }
        supported = SaveBrush(indirectBrush);
      }
      if(stroke) {
        SavePen(_pen);
      }
      _writer.SetAttribute("Data", _path.ToString());
      if(!supported) {
        SaveBrush("Path.Fill", indirectBrush);
      }
      _writer.EndElement();
    }

    /// <summary>
    /// Returns true when nothing more is needed: a null brush writes no fill, and a solid brush
    /// becomes a Fill colour attribute. Any other type returns false, leaving the caller to emit a
    /// property element through the overload below.
    /// </summary>
    private bool SaveBrush(Obmevel.Graphics.Brush brush) {
      if(brush == null) { return true; }
      switch(brush.Type) {
        case BrushType.SolidColor:
          Obmevel.Graphics.SolidColorBrush solidBrush = (Obmevel.Graphics.SolidColorBrush)brush;
          _writer.SetAttribute("Fill", solidBrush.Color.ToHex());
          return true;

        default:
          return false;
      }
    }

    /// <summary>
    /// Wraps the brush markup in a property element named by tag, such as Path.Fill or Glyphs.Fill.
    /// A brush type with no case below leaves that property element empty.
    /// </summary>
    private void SaveBrush(string tag, Obmevel.Graphics.Brush brush) {
      if(brush == null) { return; }
      _writer.StartElement(tag);
      switch(brush.Type) {
        case BrushType.LinearGradientDirect:
          Obmevel.Graphics.LinearGradientDirectBrush linearGradientBrush = (Obmevel.Graphics.LinearGradientDirectBrush)brush;
          _writer.StartElement("LinearGradientBrush");
          _writer.SetAttribute("MappingMode", "Absolute");
          // The gradient runs horizontally from the rectangle's left edge to its right edge in
          // absolute coordinates. The brush Transform then positions and orients it.
          _writer.SetAttribute("StartPoint", Converter.ToString(linearGradientBrush.Rectangle.X, 3) + ", 0");
          _writer.SetAttribute("EndPoint", Converter.ToString(linearGradientBrush.Rectangle.X + linearGradientBrush.Rectangle.Width, 3) + ", 0");
          _writer.SetAttribute("Transform", linearGradientBrush.Transform.ToString());
          _writer.StartElement("LinearGradientBrush.GradientStops");
          // Complete() supplies the stop list, which is written in order with each Offset copied
          // unchanged.
          foreach(ColorBlend.Entry entry in linearGradientBrush.Blend.Complete()) {
            _writer.StartElement("GradientStop");
            _writer.SetAttribute("Color", entry.Color.ToHex());
            _writer.SetAttribute("Offset", entry.Offset);
            _writer.EndElement();
          }
          _writer.EndElement();
          _writer.EndElement();
          break;

        case BrushType.RadialGradientDirect:
          Obmevel.Graphics.RadialGradientDirectBrush radialGradientBrush = (Obmevel.Graphics.RadialGradientDirectBrush)brush;
          // One radius is written to both RadiusX and RadiusY, so the larger radius is used and
          // the shorter axis is squeezed by the transform built below. Example: Radius (50, 25)
          // gives radius 50 with factors 1 and 0.5.
          float radius = Math.Max(radialGradientBrush.Radius.X, radialGradientBrush.Radius.Y);
          float radiusXFactor = radialGradientBrush.Radius.X / radius;
          float radiusYFactor = radialGradientBrush.Radius.Y / radius;
          float focusX = radialGradientBrush.Focus.X;
          float focusY = radialGradientBrush.Focus.Y;
          // The focus offset from the centre is divided by its factor so the later squeeze brings
          // it back to the given spot. With factor 0.5, a Y offset of 10 becomes 20, and the
          // transform scales it back to 10.
          focusX = radialGradientBrush.Center.X + (focusX - radialGradientBrush.Center.X) / radiusXFactor;
          focusY = radialGradientBrush.Center.Y + (focusY - radialGradientBrush.Center.Y) / radiusYFactor;
          Obmevel.Graphics.Point gradientOrigin = new Obmevel.Graphics.Point(focusX, focusY);
          Obmevel.Graphics.Matrix transform = new Obmevel.Graphics.Matrix();
          // With Append each step follows the previous one: move the centre to the origin, scale
          // by the factors, move back, then apply the brush's own transform.
          transform.Multiply(new Obmevel.Graphics.Matrix(1, 0, 0, 1, -radialGradientBrush.Center.X, -radialGradientBrush.Center.Y), MatrixOrder.Append);
          transform.Multiply(new Obmevel.Graphics.Matrix(radiusXFactor, 0, 0, radiusYFactor, 0, 0), MatrixOrder.Append);
          transform.Multiply(new Obmevel.Graphics.Matrix(1, 0, 0, 1, radialGradientBrush.Center.X, radialGradientBrush.Center.Y), MatrixOrder.Append);
          transform.Multiply(radialGradientBrush.Transform, MatrixOrder.Append);
          _writer.StartElement("RadialGradientBrush");
          _writer.SetAttribute("MappingMode", "Absolute");
          _writer.SetAttribute("Center", Converter.ToString(radialGradientBrush.Center.X, 3) + ", " + Converter.ToString(radialGradientBrush.Center.Y, 3));
          _writer.SetAttribute("GradientOrigin", Converter.ToString(gradientOrigin.X, 3) + ", " + Converter.ToString(gradientOrigin.Y, 3));
          _writer.SetAttribute("RadiusX", Converter.ToString(radius, 3));
          _writer.SetAttribute("RadiusY", Converter.ToString(radius, 3));
          _writer.SetAttribute("Transform", transform.ToString());
          _writer.StartElement("RadialGradientBrush.GradientStops");
          ColorBlend cb = radialGradientBrush.Blend.Complete(); int n = cb.Count;
          // Stops are written from last to first with offsets mirrored as 1 − Offset, which keeps
          // them ascending. Blend entries 0 red and 1 blue come out as 0 blue and 1 red, placing
          // blend offset 0 on the rim and 1 at the gradient origin.
          while(n-- > 0) {
            ColorBlend.Entry entry = cb[n];
            _writer.StartElement("GradientStop");
            _writer.SetAttribute("Color", entry.Color.ToHex());
            _writer.SetAttribute("Offset", 1 - entry.Offset);
            _writer.EndElement();
          }
          _writer.EndElement();
          _writer.EndElement();
          break;

        case BrushType.TextureDirect:
          Obmevel.Graphics.TextureDirectBrush textureBrush = (Obmevel.Graphics.TextureDirectBrush)brush;
          Image image = _page.GetImage(textureBrush.Image);
          // Tile size is the pixel count over the resolution times 96, truncated to a whole
          // number; e.g. 300 pixels at 150 gives 192. Viewbox and Viewport share that size, so
          // each tile shows the whole image before Transform applies.
          float sizeX = (int)((((float)textureBrush.Image.Width) / textureBrush.Image.HorizontalResolution) * 96);
          float sizeY = (int)((((float)textureBrush.Image.Height) / textureBrush.Image.VerticalResolution) * 96);
          _writer.StartElement("ImageBrush");
          _writer.SetAttribute("ImageSource", image.ResourceName(true));
          _writer.SetAttribute("TileMode", "Tile");
          _writer.SetAttribute("Viewbox", "0, 0, " + Converter.ToString(sizeX, 3) + ", " + Converter.ToString(sizeY, 3));
          _writer.SetAttribute("ViewboxUnits", "Absolute");
          _writer.SetAttribute("Viewport", "0, 0, " + Converter.ToString(sizeX, 3) + ", " + Converter.ToString(sizeY, 3));
          _writer.SetAttribute("ViewportUnits", "Absolute");
          _writer.SetAttribute("Transform", textureBrush.Transform.ToString());
          _writer.EndElement();
          break;
      }
      _writer.EndElement();
    }

    /// <summary>
    /// Adds stroke attributes to the element already open. It skips each value that equals the
    /// default assumed here: width 1, solid dashes, flat caps, miter joins, miter limit 10. With a
    /// null pen nothing is added, so a stroke-only path then has neither fill nor stroke.
    /// </summary>
    private void SavePen(Obmevel.Graphics.Pen pen) {
      if(pen == null) { return; }
      _writer.SetAttribute("Stroke", _pen.Color.ToHex());
      if(_pen.Width != 1) {
        _writer.SetAttribute("StrokeThickness", _pen.Width);
      }
      if(_pen.Style != DashStyle.Solid) {
        // Dash values from DashStylePattern are joined with single spaces, with no separator after
        // the last one.
        float[] points = DashStylePattern.GetPattern(_pen);
        CharBuffer cb = new CharBuffer();
        int length = points.Length;
        for(int i = 0; i < length; i++) {
          cb.Add(Converter.ToString(points[i], 3));
          if(i < length - 1) { cb.Add(" "); }
        }
        _writer.SetAttribute("StrokeDashArray", cb.ToString());
      }
      if(_pen.Cap != LineCap.Flat) {
        // The enum member name is written as-is, so the LineCap and LineJoin member names must
        // match values the output format accepts.
        string capType = _pen.Cap.ToString();
        _writer.SetAttribute("StrokeStartLineCap", capType);
        _writer.SetAttribute("StrokeEndLineCap", capType);
        if(_pen.Style != DashStyle.Solid) {
          _writer.SetAttribute("StrokeDashCap", capType);
        }
      }
      if(_pen.Join != LineJoin.Miter) {
        _writer.SetAttribute("StrokeLineJoin", _pen.Join.ToString());
      }
      if(_pen.MiterLimit != 10) {
        _writer.SetAttribute("StrokeMiterLimit", _pen.MiterLimit);
      }
    }

    /// <summary>
    /// Applies the current path as a clip to everything drawn afterwards until the enclosing state
    /// is restored. A fresh canvas takes the Clip directly. Otherwise a new Canvas is opened and a
    /// DummyState pushed so the next restore closes it.
    /// </summary>
    private void ClipPath() {
      if(_freshState) { // We do not need to nest this canvas
        _writer.SetAttribute("Clip", _path.ToString());
        _freshState = false;
      } else { // We need to nest this canvas
        _writer.StartElement("Canvas");
        _writer.SetAttribute("Clip", _path.ToString());
        _states.Push(new DummyState());
      }
    }

    #endregion

    #region Coordinate system

    /// <summary>
    /// Prepend places the new matrix inside the existing ones, as the nested canvases do, where the
    /// inner RenderTransform applies first. Example: Translate(10, 0) then Scale(2, 2) maps x 1 to
    /// 2 and then to 12. Text is flushed first so buffered glyphs keep the old transform.
    /// </summary>
    public void Transform(Obmevel.Graphics.Matrix matrix) {
      FlushText();
      _matrix.Multiply(matrix, MatrixOrder.Prepend);
      if(_freshState) { // We do not need to nest this canvas
        _writer.SetAttribute("RenderTransform", matrix);
        _freshState = false;
      } else { // We need to nest this canvas
        _writer.StartElement("Canvas");
        _writer.SetAttribute("RenderTransform", matrix);
        _states.Push(new DummyState());
      }
    }

    /// <summary>
    /// Each helper below builds a one-step matrix and routes it through Transform. All of them
    /// therefore flush text, update _matrix, and may open a Canvas.
    /// </summary>
    public void Translate(float offsetX, float offsetY) {
      Obmevel.Graphics.Matrix matrix = new Obmevel.Graphics.Matrix();
      matrix.Translate(offsetX, offsetY, MatrixOrder.Prepend);
      Transform(matrix);
    }

    public void Rotate(float centerX, float centerY, float angle) {
      Obmevel.Graphics.Matrix matrix = new Obmevel.Graphics.Matrix();
      matrix.RotateAt(angle, new Obmevel.Graphics.Point(centerX, centerY), MatrixOrder.Prepend);
      Transform(matrix);
    }

    public void Scale(float scaleX, float scaleY) {
      Obmevel.Graphics.Matrix matrix = new Obmevel.Graphics.Matrix();
      matrix.Scale(scaleX, scaleY, MatrixOrder.Prepend);
      Transform(matrix);
    }

    public void Shear(float shearX, float shearY) {
      Obmevel.Graphics.Matrix matrix = new Obmevel.Graphics.Matrix();
      matrix.Shear(shearX, shearY, MatrixOrder.Prepend);
      Transform(matrix);
    }

    public void Skew(float skewX, float skewY) {
      Obmevel.Graphics.Matrix matrix = new Obmevel.Graphics.Matrix();
      matrix.Skew(skewX, skewY, MatrixOrder.Prepend);
      Transform(matrix);
    }

    #endregion

    #region Clip

    /// <summary>
    /// Opens a state Canvas and clips it to the rectangle at once, so RestoreClip or RestoreState
    /// ends the clip and brings back the settings saved here. The rectangle is built in its own
    /// path and leaves any shape under construction untouched.
    /// </summary>
    public void SaveClip(float x, float y, float width, float height) {
      FlushText();
      PushState();
      float X1 = x;
      float Y1 = y;
      float X2 = X1 + width;
      float Y2 = Y1 + height;
      Obmevel.Graphics.Path clipRect = new Obmevel.Graphics.Path();
      clipRect.MoveTo(X1, Y1);
      clipRect.LineTo(X2, Y1);
      clipRect.LineTo(X2, Y2);
      clipRect.LineTo(X1, Y2);
      clipRect.ClosePath();
      _writer.SetAttribute("Clip", clipRect.ToString());
      _freshState = false;
    }

    /// <summary>
    /// Does nothing on an empty stack; otherwise it behaves exactly like RestoreState.
    /// </summary>
    public void RestoreClip() {
      if(_states.Count > 0) {
        FlushText();
        PopState();
      }
    }

    #endregion

    #region State

    public void SaveState() {
      FlushText();
      PushState();
    }

    public void RestoreState() {
      if(_states.Count > 0) {
        FlushText();
        PopState();
      }
    }

    #endregion

    #region Hyperlink

    /// <summary>
    /// A null reference still marks a hyperlink as started but leaves _xpsAction unchanged. After
    /// an EndHyperlink that means null, so no areas are recorded.
    /// </summary>
    public void StartHyperlink(string reference) {
      FlushText();
      _hyperlinkStarted = true;
      if(reference != null) {
        _xpsAction = new URIAction(reference);
      }
    }

    /// <summary>
    /// An action is set only when the document is not partial and the page index is below the page
    /// count. The point is resolved by that page's GetTarget.
    /// </summary>
    public void StartHyperlink(int pageIndex, float x, float y) {
      FlushText();
      _hyperlinkStarted = true;
      if(!_page.Document.Partial && pageIndex < _page.Document.Pages.Count) {
        Page page = _page.Document.Pages[pageIndex];
        _xpsAction = new GotoAction(page.GetTarget(x, y));
      }
    }

    public void EndHyperlink() {
      FlushText();
      _hyperlinkStarted = false;
      _xpsAction = null;
    }

    /// <summary>
    /// Maps the rectangle through the diagonal and offset terms of the current matrix before
    /// handing it to the page. With M11 = 2 and OffsetX = 10, x 5 and width 3 become x 20 and width
    /// 6. When called from FlushText, the flush below returns at once because of the Flushing
    /// guard.
    /// </summary>
    public void HyperlinkArea(float x, float y, float width, float height) {
      FlushText();
      if(_xpsAction != null) {
        float transformedX = x * _matrix.M11 + _matrix.OffsetX;
        float transformedY = y * _matrix.M22 + _matrix.OffsetY;
        float transformedWidth = width * _matrix.M11;
        float transformedHeight = height * _matrix.M22;
        _page.AddHyperlink(new Obmevel.Graphics.Rectangle(transformedX, transformedY, transformedWidth, transformedHeight), _xpsAction);
      }
    }

    #endregion

    #region String drawing

    /// <summary>
    /// Glyph widths are per 1000 units of font size, so width 500 at size 12 gives 6. Char spacing
    /// is then added for every character. Returns 0 while no font is set.
    /// </summary>
    public float CharWidth(char ch) {
      if(_xpsFont != null) {
        return ((_fontSize * _xpsFont.GlyphWidth(ch)) / 1000) + _charSpacing;
      } else {
        return 0;
      }
    }

    /// <summary>
    /// Control characters are measured as spaces, the same substitution FlushText makes when
    /// writing them.
    /// </summary>
    public float StringWidth(string text) {
      float width = 0;
      for(int i = 0, n = text.Length; i < n; i++) {
        char ch = text[i];
        if(ch < ' ') { ch = ' '; }
        width += CharWidth(ch);
      }
      return width;
    }

    /// <summary>
    /// Holds the run of text not yet written: its top-left origin, measured width and characters.
    /// Flushing marks a flush in progress so calls made during it do not re-enter.
    /// </summary>
    private class TextState {
      private float _x;
      public float X {
        get { return _x; }
        set { _x = value; }
      }
      private float _y;
      public float Y {
        get { return _y; }
        set { _y = value; }
      }
      private float _width;
      public float Width {
        get { return _width; }
        set { _width = value; }
      }
      private bool _flushing;
      public bool Flushing {
        get { return _flushing; }
        set { _flushing = value; }
      }
      private CharBuffer _cb;
      public CharBuffer Buffer {
        get { return _cb; }
      }

      public TextState() {
        _cb = new CharBuffer(250);
      }

      /// <summary>
      /// Also clears Flushing, which is how a flush in progress ends.
      /// </summary>
      public void Reset() {
        _x = 0;
        _y = 0;
        _width = 0;
        _flushing = false;
        _cb.Clear();
      }
    }

    /// <summary>
    /// Text is only buffered here and reaches the output when FlushText runs. A string that starts
    /// one space width after the buffered run, on the same y, is appended with a separating space
    /// instead of starting a new Glyphs element.
    /// </summary>
    public void DrawString(float x, float y, string text) {
      if(_xpsFont == null) { return; }
      if(_textState.Buffer.Count > 0) {
        float spaceWidth = CharWidth(' ');
        // Positions are compared in hundredths and may differ by one. Example: a run at X 10,
        // width 20, with a space of 2.5 expects x 32.5 (3250), so x 32.5 joins. A y of 50.05
        // against 50 gives 5005 versus 5000 and starts a new run.
        int X1 = (int)(x * 100);
        int X2 = (int)((_textState.X + _textState.Width + spaceWidth) * 100);
        int Y1 = (int)(y * 100);
        int Y2 = (int)(_textState.Y * 100);
        if((Math.Abs(X1 - X2) <= 1) && (Math.Abs(Y1 - Y2) <= 1)) {
          _textState.Buffer.Add(' ');
          _posX += spaceWidth;
        } else {
          FlushText();
          _textState.X = x;
          _textState.Y = y;
        }
      } else {
        _textState.X = x;
        _textState.Y = y;
      }
      // Width is measured from the run's start, so after a join it covers the earlier text, the
      // space and the new string.
      _posX = x + StringWidth(text);
      _textState.Buffer.Add(text);
      _textState.Width = _posX - _textState.X;
    }

    private TextState _textState;

    /// <summary>
    /// Writes the buffered run as one Glyphs element and clears the buffer; with an empty buffer it
    /// does nothing. Setting changes and drawing calls run it first, so text is output before later
    /// content and with the settings it was drawn with.
    /// </summary>
    private void FlushText() {

      // Check for re-entrant call
      if(_textState.Flushing) { return; }
      if(_textState.Buffer.Count > 0) {
        _textState.Flushing = true;
        float x = _textState.X;
        float y = _textState.Y;
        float width = _textState.Width;

        // Need to add this hyperlink if this page supports it
        if(_hyperlinkStarted) {
          // Negative spacing shrinks the measured width of every character, and the link area is
          // widened by that amount once; e.g. width 40 with spacing −0.5 becomes 40.5.
          if(_charSpacing < 0) {
            width -= _charSpacing;
          }
          // The link box spans from the run's top down by the font height, taken before the
          // baseline shift below.
          HyperlinkArea(x, y, width, _fontHeight);
        }

        // With no brush the text is dropped, but any hyperlink area above has already been
        // recorded.
        if(_brush == null) {
          _textState.Reset();
          return;
        }
        // An indirect brush is bound to the same box as the link area: x and y at the run's
        // top-left, the run's width, and the font height.
        Obmevel.Graphics.Brush indirectBrush = _brush;
        if(_indirectBrush != null) {
          indirectBrush = BoundIndirectBrush(new Obmevel.Graphics.Rectangle(x, y, width, _fontHeight));
        }
        // Glyphs are positioned by baseline, while DrawString receives the top of the line, so the
        // ascent is added.
        y += _fontAscent;
        CharBuffer str = new CharBuffer();
        CharBuffer offsets = new CharBuffer();

        // If text starts with the "{" character it must be escaped by "{}"
        if(_textState.Buffer[0] == '{') { str.Add("{}"); }

        // Without extra spacing the font's own advances apply, so no Indices attribute is written.
        if(_charSpacing == 0f) {
          foreach(char ch in _textState.Buffer) {
            if(ch < ' ') { str.Add(' '); }
            else { str.Add(ch); }
          }
        } else {
          // Each character gets an Indices entry with an empty glyph index and an advance in
          // hundredths of the em size, with semicolons between entries. For size 12, glyph width
          // 500 and spacing 1, CharWidth is 7 and the advance is 7 × 100 / 12 ≈ 58.333.
          int n = _textState.Buffer.Count;
          foreach(char ch in _textState.Buffer) {
            if(ch < ' ') { str.Add(' '); }
            else { str.Add(ch); }
            offsets.Add(',');
            offsets.Add(Converter.ToString(CharWidth(ch) * 100 / _fontSize, 3));
            n--;
            if(n > 0) { offsets.Add(';'); }
          }
        }

        _writer.StartElement("Glyphs");
        _freshState = false;
        _writer.SetAttribute("OriginX", x);
        _writer.SetAttribute("OriginY", y);
        _writer.SetAttribute("FontRenderingEmSize", _fontSize);
        _writer.SetAttribute("FontUri", _xpsFont.ResourceName(true));
        _writer.SetAttribute("UnicodeString", str.ToString());
        if(offsets.Count > 0) {
          _writer.SetAttribute("Indices", offsets.ToString());
        }
        // Non-solid brushes are written as a Glyphs.Fill child, which comes after all the
        // attributes above.
        if(!SaveBrush(indirectBrush)) {
          SaveBrush("Glyphs.Fill", indirectBrush);
        }
        _writer.EndElement();
        _textState.Reset();
      }
    }

    #endregion

    #region Rectangles

    public void DrawRectangle(float x, float y, float width, float height) {
      DrawRectangle(x, y, width, height, PaintMode.Stroke);
    }

    public void FillRectangle(float x, float y, float width, float height) {
      DrawRectangle(x, y, width, height, PaintMode.Fill);
    }

    public void ClipRectangle(float x, float y, float width, float height) {
      DrawRectangle(x, y, width, height, PaintMode.Clip);
    }

    /// <summary>
    /// With no shape open, this call creates the path, records its mode and emits it at once.
    /// Inside StartShape and EndShape it only appends a closed rectangle, and the mode here gives
    /// way to the StartShape mode. Zero or negative sizes draw nothing. The other shape methods
    /// follow the same pattern.
    /// </summary>
    public void DrawRectangle(float x, float y, float width, float height, PaintMode mode) {
      if(width <= 0 || height <= 0) { return; }
      FlushText();
      bool graphicsPath = false;
      if(_path == null) {
        _path = new Obmevel.Graphics.Path();
        _paintMode = mode;
        graphicsPath = true;
      }
      float X1 = x;
      float Y1 = y;
      float X2 = X1 + width;
      float Y2 = Y1 + height;
      _path.MoveTo(X1, Y1);
      _path.LineTo(X2, Y1);
      _path.LineTo(X2, Y2);
      _path.LineTo(X1, Y2);
      _path.ClosePath();
      if(graphicsPath) {
        // Alternate is even-odd filling and Winding is nonzero; the choice matters only where
        // subpaths overlap.
        if(_alternateFill) {
          _path.Mode = Obmevel.Graphics.Path.FillMode.Alternate;
        } else {
          _path.Mode = Obmevel.Graphics.Path.FillMode.Winding;
        }
        switch(_paintMode) {
          case PaintMode.Fill:
            DrawPath(true, false);
            break;
          case PaintMode.Stroke:
            DrawPath(false, true);
            break;
          case PaintMode.FillStroke:
            DrawPath(true, true);
            break;
          case PaintMode.Clip:
            ClipPath();
            break;
        }
        // Clearing _path returns to the no-shape-open state that the next call checks for.
        _path = null;
      }
    }

    #endregion

    #region Rounded rectangles

    public void DrawRoundRect(float x, float y, float width, float height, float ew, float eh) {
      DrawRoundRect(x, y, width, height, ew, eh, PaintMode.Stroke);
    }

    public void FillRoundRect(float x, float y, float width, float height, float ew, float eh) {
      DrawRoundRect(x, y, width, height, ew, eh, PaintMode.Fill);
    }

    public void ClipRoundRect(float x, float y, float width, float height, float ew, float eh) {
      DrawRoundRect(x, y, width, height, ew, eh, PaintMode.Clip);
    }

    /// <summary>
    /// ew and eh are the full width and height of the corner ellipse, so their halves act as corner
    /// radii. Points b and c lie on the top edge, d and e on the right, f and g on the bottom, and
    /// h and a on the left. The outline runs through them in that order with a curve at each
    /// corner.
    /// </summary>
    public void DrawRoundRect(float x, float y, float width, float height, float ew, float eh, PaintMode mode) {
      if(width <= 0 || height <= 0 || ew < 0 || eh < 0) { return; }
      FlushText();
      bool graphicsPath = false;
      if(_path == null) {
        _path = new Obmevel.Graphics.Path();
        _paintMode = mode;
        graphicsPath = true;
      }
      float halfWidth = ew / 2;
      float halfHeight = eh / 2;
      float Pb_ABSX = x + halfWidth;
      float Pb_ABSY = y;
      float Pc_ABSX = x + width - halfWidth;
      float Pc_ABSY = y;
      float Pd_ABSX = x + width;
      float Pd_ABSY = y + halfHeight;
      float Pe_ABSX = x + width;
      float Pe_ABSY = y + height - halfHeight;
      float Pf_ABSX = x + width - halfWidth;
      float Pf_ABSY = y + height;
      float Pg_ABSX = x + halfWidth;
      float Pg_ABSY = y + height;
      float Ph_ABSX = x;
      float Ph_ABSY = y + height - halfHeight;
      float Pa_ABSX = x;
      float Pa_ABSY = y + halfHeight;
      // top right line
      float S = 0, E = (float)(Math.PI / 2);
      float sinAngle = (float)Math.Sin(S);
      float cosAngle = (float)Math.Cos(S);
      float sinAngle2 = (float)Math.Sin(E); 
      float cosAngle2 = (float)Math.Cos(E);
      // R is the Bézier control distance, as a fraction of the radius, for an arc of E − S. For a
      // quarter turn it is 4 × (1 − cos 45°) / sin 45° / 3 ≈ 0.5523.
      float R = 4 * (float)(1 - Math.Cos((E - S) / 2)) / (float)Math.Sin((E - S) / 2) / 3;
      // Control points are first computed as offsets from the corner ellipse's centre, with y
      // negated, then shifted onto that centre. For this corner the centre is (Pc x, Pd y).
      float CurveCPDFromB_ABSX = halfWidth * (cosAngle2 + R * sinAngle2);
      float CurveCPDFromB_ABSY = (halfHeight) * -(sinAngle2 - R * cosAngle2);
      float CurveCPDFromC_ABSX = halfWidth * (cosAngle - R * sinAngle);
      float CurveCPDFromC_ABSY = (halfHeight) * -(sinAngle + R * cosAngle);
      CurveCPDFromC_ABSX += Pc_ABSX;
      CurveCPDFromC_ABSY += Pd_ABSY;
      CurveCPDFromB_ABSX += Pc_ABSX;
      CurveCPDFromB_ABSY += Pd_ABSY;

      // bottom right line
      S = (float)(3 * (Math.PI / 2));
      E = (float)(2 * Math.PI);
      sinAngle = (float)Math.Sin(S);
      cosAngle = (float)Math.Cos(S);
      sinAngle2 = (float)Math.Sin(E); 
      cosAngle2 = (float)Math.Cos(E);
      R = 4 * (float)(1 - Math.Cos((E - S) / 2)) / (float)Math.Sin((E - S) / 2) / 3;
      float CurveCPEFromF_ABSX = halfWidth * (cosAngle2 + R * sinAngle2);
      float CurveCPEFromF_ABSY = (halfHeight) * -(sinAngle2 - R * cosAngle2);
      float CurveCPEFromE_ABSX = halfWidth * (cosAngle - R * sinAngle);
      float CurveCPEFromE_ABSY = (halfHeight) * -(sinAngle + R * cosAngle);
      CurveCPEFromF_ABSX += Pf_ABSX;
      CurveCPEFromF_ABSY += Pe_ABSY;
      CurveCPEFromE_ABSX += Pf_ABSX;
      CurveCPEFromE_ABSY += Pe_ABSY;

      // bottom left line 
      S = (float)(Math.PI);
      E = (float)(3 * (Math.PI / 2));
      sinAngle = (float)Math.Sin(S);
      cosAngle = (float)Math.Cos(S);
      sinAngle2 = (float)Math.Sin(E); 
      cosAngle2 = (float)Math.Cos(E);
      R = 4 * (float)(1 - Math.Cos((E - S) / 2)) / (float)Math.Sin((E - S) / 2) / 3;
      float CurveCPHFromG_ABSX = halfWidth * (cosAngle2 + R * sinAngle2);
      float CurveCPHFromG_ABSY = (halfHeight) * -(sinAngle2 - R * cosAngle2);
      float CurveCPHFromH_ABSX = halfWidth * (cosAngle - R * sinAngle);
      float CurveCPHFromH_ABSY = (halfHeight) * -(sinAngle + R * cosAngle);
      CurveCPHFromH_ABSX += Pg_ABSX;
      CurveCPHFromH_ABSY += Ph_ABSY;
      CurveCPHFromG_ABSX += Pg_ABSX;
      CurveCPHFromG_ABSY += Ph_ABSY;

      // top left line
      S = (float)(Math.PI / 2);
      E = (float)(Math.PI);
      sinAngle = (float)Math.Sin(S);
      cosAngle = (float)Math.Cos(S);
      sinAngle2 = (float)Math.Sin(E); 
      cosAngle2 = (float)Math.Cos(E);
      R = 4 * (float)(1 - Math.Cos((E - S) / 2)) / (float)Math.Sin((E - S) / 2) / 3;
      float CurveCPAFromH_ABSX = halfWidth * (cosAngle2 + R * sinAngle2);
      float CurveCPAFromH_ABSY = (halfHeight) * -(sinAngle2 - R * cosAngle2);
      float CurveCPAFromA_ABSX = halfWidth * (cosAngle - R * sinAngle);
      float CurveCPAFromA_ABSY = (halfHeight) * -(sinAngle + R * cosAngle);
      CurveCPAFromH_ABSX += Pb_ABSX;
      CurveCPAFromH_ABSY += Pa_ABSY;
      CurveCPAFromA_ABSX += Pb_ABSX;
      CurveCPAFromA_ABSY += Pa_ABSY;
      // The outline starts at b on the top edge and returns there through the last corner curve
      // before ClosePath.
      _path.MoveTo(Pb_ABSX, Pb_ABSY);
      _path.LineTo(Pc_ABSX, Pc_ABSY);
      _path.CurveTo(CurveCPDFromB_ABSX, CurveCPDFromB_ABSY, CurveCPDFromC_ABSX, CurveCPDFromC_ABSY, Pd_ABSX, Pd_ABSY);
      _path.LineTo(Pe_ABSX, Pe_ABSY);
      _path.CurveTo(CurveCPEFromF_ABSX, CurveCPEFromF_ABSY, CurveCPEFromE_ABSX, CurveCPEFromE_ABSY, Pf_ABSX, Pf_ABSY);
      _path.LineTo(Pg_ABSX, Pg_ABSY);
      _path.CurveTo(CurveCPHFromG_ABSX, CurveCPHFromG_ABSY, CurveCPHFromH_ABSX, CurveCPHFromH_ABSY, Ph_ABSX, Ph_ABSY);
      _path.LineTo(Pa_ABSX, Pa_ABSY);
      _path.CurveTo(CurveCPAFromH_ABSX, CurveCPAFromH_ABSY, CurveCPAFromA_ABSX, CurveCPAFromA_ABSY, Pb_ABSX, Pb_ABSY);
      _path.ClosePath();
      if(graphicsPath) {
        if(_alternateFill) {
          _path.Mode = Obmevel.Graphics.Path.FillMode.Alternate;
        } else {
          _path.Mode = Obmevel.Graphics.Path.FillMode.Winding;
        }
        switch(_paintMode) {
          case PaintMode.Fill:
            DrawPath(true, false);
            break;
          case PaintMode.Stroke:
            DrawPath(false, true);
            break;
          case PaintMode.FillStroke:
            DrawPath(true, true);
            break;
          case PaintMode.Clip:
            ClipPath();
            break;
        }
        _path = null;
      }
    }

    #endregion

    #region Lines

    /// <summary>
    /// Always a stroke. Inside an open shape it adds an open subpath.
    /// </summary>
    public void DrawLine(float x1, float y1, float x2, float y2) {
      FlushText();
      bool graphicsPath = false;
      if(_path == null) {
        _path = new Obmevel.Graphics.Path();
        _paintMode = PaintMode.Stroke;
        graphicsPath = true;
      }
      _path.MoveTo(x1, y1);
      _path.LineTo(x2, y2);
      if(graphicsPath) {
        DrawPath(false, true);
        _path = null;
      }
    }

    /// <summary>
    /// Needs at least one point. The first starts a new subpath and each later point adds a
    /// straight segment.
    /// </summary>
    public void DrawLines(Obmevel.Graphics.PointCollection points) {
      FlushText();
      bool graphicsPath = false;
      if(_path == null) {
        _path = new Obmevel.Graphics.Path();
        _paintMode = PaintMode.Stroke;
        graphicsPath = true;
      }
      _path.MoveTo(points[0].X, points[0].Y);
      for(int i = 1, n = points.Count; i < n; i++) {
        _path.LineTo(points[i].X, points[i].Y);
      }
      if(graphicsPath) {
        DrawPath(false, true);
        _path = null;
      }
    }

    #endregion

    #region Polygons

    public void DrawPolygon(Obmevel.Graphics.PointCollection points) {
      DrawPolygon(points, PaintMode.Stroke);
    }

    public void FillPolygon(Obmevel.Graphics.PointCollection points) {
      DrawPolygon(points, PaintMode.Fill);
    }

    public void ClipPolygon(Obmevel.Graphics.PointCollection points) {
      DrawPolygon(points, PaintMode.Clip);
    }

    /// <summary>
    /// Same point handling as DrawLines, but closed, so the last point joins back to the first.
    /// </summary>
    public void DrawPolygon(Obmevel.Graphics.PointCollection points, PaintMode mode) {
      FlushText();
      bool graphicsPath = false;
      if(_path == null) {
        _path = new Obmevel.Graphics.Path();
        _paintMode = mode;
        graphicsPath = true;
      }
      _path.MoveTo(points[0].X, points[0].Y);
      for(int i = 1, n = points.Count; i < n; i++) {
        _path.LineTo(points[i].X, points[i].Y);
      }
      _path.ClosePath();
      if(graphicsPath) {
        if(_alternateFill) {
          _path.Mode = Obmevel.Graphics.Path.FillMode.Alternate;
        } else {
          _path.Mode = Obmevel.Graphics.Path.FillMode.Winding;
        }
        switch(_paintMode) {
          case PaintMode.Fill:
            DrawPath(true, false);
            break;
          case PaintMode.Stroke:
            DrawPath(false, true);
            break;
          case PaintMode.FillStroke:
            DrawPath(true, true);
            break;
          case PaintMode.Clip:
            ClipPath();
            break;
        }
        _path = null;
      }
    }

    #endregion

    #region Ellipses

    public void DrawEllipse(float x, float y, float width, float height) {
      DrawEllipse(x, y, width, height, PaintMode.Stroke);
    }

    public void FillEllipse(float x, float y, float width, float height) {
      DrawEllipse(x, y, width, height, PaintMode.Fill);
    }

    public void ClipEllipse(float x, float y, float width, float height) {
      DrawEllipse(x, y, width, height, PaintMode.Clip);
    }

    /// <summary>
    /// Built from four quarter-turn Bézier segments around the centre. It starts at the point at
    /// angle 0, (x + width, centre y), and each segment uses the ≈0.5523 control factor computed as
    /// n.
    /// </summary>
    public void DrawEllipse(float x, float y, float width, float height, PaintMode mode) {
      if(width <= 0 || height <= 0) { return; }
      FlushText();
      bool graphicsPath = false;
      if(_path == null) {
        _path = new Obmevel.Graphics.Path();
        _paintMode = mode;
        graphicsPath = true;
      }
      float halfWidth = width / 2;
      float halfHeight = height / 2;
      float centerX = x + halfWidth;
      float centerY = y + halfHeight;
      bool first = true;
      // Angles step through 0, 90, 180 and 270, giving four segments that end back at 360.
      for(float angle = 0; angle < 360; angle += 90) { 
        float angle1 = angle;
        float angle2;
        if(360 - angle < 90) {
          angle2 = 360;
        } else {
          angle2 = angle1 + 90;
        }
        angle1 = (float)((angle1 * Math.PI) / 180);
        angle2 = (float)((angle2 * Math.PI) / 180);
        float sinAngle = (float)Math.Sin(angle1);
        float cosAngle = (float)Math.Cos(angle1);
        float sinAngle2 = (float)Math.Sin(angle2);
        float cosAngle2 = (float)Math.Cos(angle2);
        float n = 4 * (float)(1 - Math.Cos((angle2 - angle1) / 2)) / (float)Math.Sin((angle2 - angle1) / 2) / 3;
        float point1X = halfWidth * cosAngle + centerX;
        float point1Y = halfHeight * sinAngle + centerY;
        float point2X = halfWidth * (cosAngle - n * sinAngle) + centerX;
        float point2Y = halfHeight * (sinAngle + n * cosAngle) + centerY;
        float point3X = halfWidth * (cosAngle2 + n * sinAngle2) + centerX;
        float point3Y = halfHeight * (sinAngle2 - n * cosAngle2) + centerY;
        float point4X = halfWidth * cosAngle2 + centerX;
        float point4Y = halfHeight * sinAngle2 + centerY;
        if(first) {
          first = false;
          _path.MoveTo(point1X, point1Y);
        }
        _path.CurveTo(point2X, point2Y, point3X, point3Y, point4X, point4Y);
      }
      _path.ClosePath();
      if(graphicsPath) {
        if(_alternateFill) {
          _path.Mode = Obmevel.Graphics.Path.FillMode.Alternate;
        } else {
          _path.Mode = Obmevel.Graphics.Path.FillMode.Winding;
        }
        switch(_paintMode) {
          case PaintMode.Fill:
            DrawPath(true, false);
            break;
          case PaintMode.Stroke:
            DrawPath(false, true);
            break;
          case PaintMode.FillStroke:
            DrawPath(true, true);
            break;
          case PaintMode.Clip:
            ClipPath();
            break;
        }
        _path = null;
      }
    }

    #endregion

    #region Arcs

    public void DrawArc(float x, float y, float width, float height, float startAngle, float endAngle) {
      DrawArc(x, y, width, height, startAngle, endAngle, PaintMode.Stroke);
    }

    public void FillArc(float x, float y, float width, float height, float startAngle, float endAngle) {
      DrawArc(x, y, width, height, startAngle, endAngle, PaintMode.Fill);
    }

    public void ClipArc(float x, float y, float width, float height, float startAngle, float endAngle) {
      DrawArc(x, y, width, height, startAngle, endAngle, PaintMode.Clip);
    }

    /// <summary>
    /// Angles are in degrees, measured from the positive x axis toward positive y. The end is
    /// raised by whole turns until it is not below the start, and equal angles draw nothing.
    /// Example: 300 to 30 becomes 300 to 390, a single 90 degree segment.
    /// </summary>
    public void DrawArc(float x, float y, float width, float height, float startAngle, float endAngle, PaintMode mode) {
      if(width <= 0 || height <= 0) { return; }
      FlushText();
      while(endAngle < startAngle) { endAngle += 360; }
      if(startAngle == endAngle) { return; }
      bool graphicsPath = false;
      if(_path == null) {
        _path = new Obmevel.Graphics.Path();
        _paintMode = mode;
        graphicsPath = true;
      }
      float halfWidth = width / 2;
      float halfHeight = height / 2;
      float centerX = x + halfWidth;
      float centerY = y + halfHeight;
      // For fills and clips the path starts at the centre and a line runs to the arc, so the
      // closed result is a wedge. Strokes start on the arc itself.
      if(mode != PaintMode.Stroke) {
        _path.MoveTo(centerX, centerY);
      }
      bool first = true;
      // The sweep is split into 90 degree pieces plus a shorter remainder, each with its own
      // control factor n; e.g. 0 to 135 gives 0–90 and 90–135.
      for(; startAngle < endAngle; startAngle += 90) {
        float angle1, angle2;
        if(endAngle - startAngle < 90) {
          angle1 = startAngle;
          angle2 = endAngle;
        } else {
          angle1 = startAngle;
          angle2 = angle1 + 90;
        }
        angle1 = (float)((angle1 * Math.PI) / 180);
        angle2 = (float)((angle2 * Math.PI) / 180);
        float sinAngle = (float)Math.Sin(angle1);
        float cosAngle = (float)Math.Cos(angle1);
        float sinAngle2 = (float)Math.Sin(angle2);
        float cosAngle2 = (float)Math.Cos(angle2);
        float n = 4 * (float)(1 - Math.Cos((angle2 - angle1) / 2)) / (float)Math.Sin((angle2 - angle1) / 2) / 3;
        float point1X = halfWidth * cosAngle + centerX;
        float point1Y = halfHeight * sinAngle + centerY;
        float point2X = halfWidth * (cosAngle - n * sinAngle) + centerX;
        float point2Y = halfHeight * (sinAngle + n * cosAngle) + centerY;
        float point3X = halfWidth * (cosAngle2 + n * sinAngle2) + centerX;
        float point3Y = halfHeight * (sinAngle2 - n * cosAngle2) + centerY;
        float point4X = halfWidth * cosAngle2 + centerX;
        float point4Y = halfHeight * sinAngle2 + centerY;
        if(first) {
          first = false;
          if(mode == PaintMode.Stroke) {
            _path.MoveTo(point1X, point1Y);
          } else {
            _path.LineTo(point1X, point1Y);
          }
        }
        _path.CurveTo(point2X, point2Y, point3X, point3Y, point4X, point4Y);
      }
      if(graphicsPath) {
        // Only a path created by this call is closed, and only when it is not a stroke.
        if(_paintMode != PaintMode.Stroke) { _path.ClosePath(); }
        if(_alternateFill) {
          _path.Mode = Obmevel.Graphics.Path.FillMode.Alternate;
        } else {
          _path.Mode = Obmevel.Graphics.Path.FillMode.Winding;
        }
        switch(_paintMode) {
          case PaintMode.Fill:
            DrawPath(true, false);
            break;
          case PaintMode.Stroke:
            DrawPath(false, true);
            break;
          case PaintMode.FillStroke:
            DrawPath(true, true);
            break;
          case PaintMode.Clip:
            ClipPath();
            break;
        }
        _path = null;
      }
    }

    #endregion

    #region Pies

    public void DrawPie(float x, float y, float width, float height, float startAngle, float endAngle) {
      DrawPie(x, y, width, height, startAngle, endAngle, PaintMode.Stroke);
    }

    public void FillPie(float x, float y, float width, float height, float startAngle, float endAngle) {
      DrawPie(x, y, width, height, startAngle, endAngle, PaintMode.Fill);
    }

    public void ClipPie(float x, float y, float width, float height, float startAngle, float endAngle) {
      DrawPie(x, y, width, height, startAngle, endAngle, PaintMode.Clip);
    }

    /// <summary>
    /// Unlike DrawArc, the path starts at the centre in every mode, so a stroked pie also draws
    /// both radii.
    /// </summary>
    public void DrawPie(float x, float y, float width, float height, float startAngle, float endAngle, PaintMode mode) {
      if(width <= 0 || height <= 0) { return; }
      FlushText();
      while(endAngle < startAngle) { endAngle += 360; }
      if(startAngle == endAngle) { return; }
      bool graphicsPath = false;
      if(_path == null) {
        _path = new Obmevel.Graphics.Path();
        _paintMode = mode;
        graphicsPath = true;
      }
      float halfWidth = width / 2;
      float halfHeight = height / 2;
      float centerX = x + halfWidth;
      float centerY = y + halfHeight;
      _path.MoveTo(centerX, centerY);
      bool first = true;
      for(; startAngle < endAngle; startAngle += 90) {
        float angle1, angle2;
        if(endAngle - startAngle < 90) {
          angle1 = startAngle;
          angle2 = endAngle;
        } else {
          angle1 = startAngle;
          angle2 = angle1 + 90;
        }
        angle1 = (float)((angle1 * Math.PI) / 180);
        angle2 = (float)((angle2 * Math.PI) / 180);
        float sinAngle = (float)Math.Sin(angle1);
        float cosAngle = (float)Math.Cos(angle1);
        float sinAngle2 = (float)Math.Sin(angle2);
        float cosAngle2 = (float)Math.Cos(angle2);
        float n = 4 * (float)(1 - Math.Cos((angle2 - angle1) / 2)) / (float)Math.Sin((angle2 - angle1) / 2) / 3;
        float point1X = halfWidth * cosAngle + centerX;
        float point1Y = halfHeight * sinAngle + centerY;
        float point2X = halfWidth * (cosAngle - n * sinAngle) + centerX;
        float point2Y = halfHeight * (sinAngle + n * cosAngle) + centerY;
        float point3X = halfWidth * (cosAngle2 + n * sinAngle2) + centerX;
        float point3Y = halfHeight * (sinAngle2 - n * cosAngle2) + centerY;
        float point4X = halfWidth * cosAngle2 + centerX;
        float point4Y = halfHeight * sinAngle2 + centerY;
        if(first) {
          first = false;
          _path.LineTo(point1X, point1Y);
        }
        _path.CurveTo(point2X, point2Y, point3X, point3Y, point4X, point4Y);
      }
      _path.ClosePath();
      if(graphicsPath) {
        if(_alternateFill) {
          _path.Mode = Obmevel.Graphics.Path.FillMode.Alternate;
        } else {
          _path.Mode = Obmevel.Graphics.Path.FillMode.Winding;
        }
        switch(_paintMode) {
          case PaintMode.Fill:
            DrawPath(true, false);
            break;
          case PaintMode.Stroke:
            DrawPath(false, true);
            break;
          case PaintMode.FillStroke:
            DrawPath(true, true);
            break;
          case PaintMode.Clip:
            ClipPath();
            break;
        }
        _path = null;
      }
    }

    #endregion

    #region Chords

    public void DrawChord(float x, float y, float width, float height, float startAngle, float endAngle) {
      DrawChord(x, y, width, height, startAngle, endAngle, PaintMode.Stroke);
    }

    public void FillChord(float x, float y, float width, float height, float startAngle, float endAngle) {
      DrawChord(x, y, width, height, startAngle, endAngle, PaintMode.Fill);
    }

    public void ClipChord(float x, float y, float width, float height, float startAngle, float endAngle) {
      DrawChord(x, y, width, height, startAngle, endAngle, PaintMode.Clip);
    }

    /// <summary>
    /// Starts on the arc itself, and ClosePath joins the arc's two ends with a straight chord.
    /// </summary>
    public void DrawChord(float x, float y, float width, float height, float startAngle, float endAngle, PaintMode mode) {
      if(width <= 0 || height <= 0) { return; }
      FlushText();
      while(endAngle < startAngle) { endAngle += 360; }
      if(startAngle == endAngle) { return; }
      bool graphicsPath = false;
      if(_path == null) {
        _path = new Obmevel.Graphics.Path();
        _paintMode = mode;
        graphicsPath = true;
      }
      float halfWidth = width / 2;
      float halfHeight = height / 2;
      float centerX = x + halfWidth;
      float centerY = y + halfHeight;
      bool first = true;
      for(; startAngle < endAngle; startAngle += 90) {
        float angle1, angle2;
        if(endAngle - startAngle < 90) {
          angle1 = startAngle;
          angle2 = endAngle;
        } else {
          angle1 = startAngle;
          angle2 = angle1 + 90;
        }
        angle1 = (float)((angle1 * Math.PI) / 180);
        angle2 = (float)((angle2 * Math.PI) / 180);
        float sinAngle = (float)Math.Sin(angle1);
        float cosAngle = (float)Math.Cos(angle1);
        float sinAngle2 = (float)Math.Sin(angle2);
        float cosAngle2 = (float)Math.Cos(angle2);
        float n = 4 * (float)(1 - Math.Cos((angle2 - angle1) / 2)) / (float)Math.Sin((angle2 - angle1) / 2) / 3;
        float point1X = halfWidth * cosAngle + centerX;
        float point1Y = halfHeight * sinAngle + centerY;
        float point2X = halfWidth * (cosAngle - n * sinAngle) + centerX;
        float point2Y = halfHeight * (sinAngle + n * cosAngle) + centerY;
        float point3X = halfWidth * (cosAngle2 + n * sinAngle2) + centerX;
        float point3Y = halfHeight * (sinAngle2 - n * cosAngle2) + centerY;
        float point4X = halfWidth * cosAngle2 + centerX;
        float point4Y = halfHeight * sinAngle2 + centerY;
        if(first) {
          first = false;
          _path.MoveTo(point1X, point1Y);
        }
        _path.CurveTo(point2X, point2Y, point3X, point3Y, point4X, point4Y);
      }
      _path.ClosePath();
      if(graphicsPath) {
        if(_alternateFill) {
          _path.Mode = Obmevel.Graphics.Path.FillMode.Alternate;
        } else {
          _path.Mode = Obmevel.Graphics.Path.FillMode.Winding;
        }
        switch(_paintMode) {
          case PaintMode.Fill:
            DrawPath(true, false);
            break;
          case PaintMode.Stroke:
            DrawPath(false, true);
            break;
          case PaintMode.FillStroke:
            DrawPath(true, true);
            break;
          case PaintMode.Clip:
            ClipPath();
            break;
        }
        _path = null;
      }
    }

    #endregion

    #region Curve

    /// <summary>
    /// Draws an open cardinal spline with one cubic segment between each pair of neighbouring
    /// points, and needs at least three points. Control points sit tension × half the vector
    /// between a point's neighbours. The first and last segments use the end point itself in place
    /// of the missing neighbour.
    /// </summary>
    public void DrawCurve(Obmevel.Graphics.PointCollection points, float tension) {
      FlushText();
      bool graphicsPath = false;
      if(_path == null) {
        _path = new Obmevel.Graphics.Path();
        _paintMode = PaintMode.Stroke;
        graphicsPath = true;
      }
      float X1, Y1, X2, Y2, X3, Y3, X3_, Y3_;
      X1 = points[0].X; Y1 = points[0].Y;
      X2 = points[1].X; Y2 = points[1].Y;
      X3 = points[2].X; Y3 = points[2].Y;
      float _X2 = X1 + tension * ((X2 - X1) / 2);
      float _Y2 = Y1 + tension * ((Y2 - Y1) / 2);
      float _X1 = X2 - tension * ((X3 - X1) / 2);
      float _Y1 = Y2 - tension * ((Y3 - Y1) / 2);
      _path.MoveTo(X1, Y1);
      _path.CurveTo(_X2, _Y2, _X1, _Y1, X2, Y2);
      // Interior segments only: with 3 points the loop runs zero times, and the first and last
      // segments cover both gaps. With 4 points it draws just P1 to P2.
      for(int i = 1, n = points.Count - 2; i < n; i++) {
        X1 = points[i - 1].X; Y1 = points[i - 1].Y;
        X2 = points[i].X; Y2 = points[i].Y;
        X3 = points[i + 1].X; Y3 = points[i + 1].Y;
        X3_ = points[i + 2].X; Y3_ = points[i + 2].Y;
        _X2 = X2 + tension * ((X3 - X1) / 2);
        _Y2 = Y2 + tension * ((Y3 - Y1) / 2);
        _X1 = X3 - tension * ((X3_ - X2) / 2);
        _Y1 = Y3 - tension * ((Y3_ - Y2) / 2);
        _path.CurveTo(_X2, _Y2, _X1, _Y1, X3, Y3);
      }
      int k = points.Count;
      X1 = points[k - 3].X; Y1 = points[k - 3].Y;
      X2 = points[k - 2].X; Y2 = points[k - 2].Y;
      X3 = points[k - 1].X; Y3 = points[k - 1].Y;
      _X2 = X2 + tension * ((X3 - X1) / 2);
      _Y2 = Y2 + tension * ((Y3 - Y1) / 2);
      _X1 = X3 - tension * ((X3 - X2) / 2);
      _Y1 = Y3 - tension * ((Y3 - Y2) / 2);
      _path.CurveTo(_X2, _Y2, _X1, _Y1, X3, Y3);
      if(graphicsPath) {
        DrawPath(false, true);
        _path = null;
      }
    }

    #endregion

    #region Closed curve

    public void DrawClosedCurve(Obmevel.Graphics.PointCollection points, float tension) {
      DrawClosedCurve(points, tension, PaintMode.Stroke);
    }

    public void FillClosedCurve(Obmevel.Graphics.PointCollection points, float tension) {
      DrawClosedCurve(points, tension, PaintMode.Fill);
    }

    public void ClipClosedCurve(Obmevel.Graphics.PointCollection points, float tension) {
      DrawClosedCurve(points, tension, PaintMode.Clip);
    }

    /// <summary>
    /// Draws a closed cardinal spline with one segment from each point to the next, wrapping
    /// indices past the end. With 3 points, i = 1 uses P0, P1, P2, P0, and i = 2 uses P1, P2, P0,
    /// P1, ending on P0. No ClosePath is needed because the last segment already ends at the start
    /// point.
    /// </summary>
    public void DrawClosedCurve(Obmevel.Graphics.PointCollection points, float tension, PaintMode mode) {
      FlushText();
      bool graphicsPath = false;
      if(_path == null) {
        _path = new Obmevel.Graphics.Path();
        _paintMode = mode;
        graphicsPath = true;
      }
      float x0, y0, x1, y1, x2, y2, x3, y3, _x1, _y1, _x2, _y2;
      int n = points.Count;
      for(int i = 0; i < n; i++) {
        if(i == 0) {
          x0 = points[n - 1].X;
          y0 = points[n - 1].Y;
        } else {
          x0 = points[i - 1].X;
          y0 = points[i - 1].Y;
        }
        x1 = points[i].X;
        y1 = points[i].Y;
        int j = i + 1, k = i + 2;
        if(k >= n) {
          k = 0;
        }
        if(j >= n) {
          j = 0;
          k = 1;
        }
        x2 = points[j].X;
        y2 = points[j].Y;
        x3 = points[k].X;
        y3 = points[k].Y;
        _x1 = x1 + tension * ((x2 - x0) / 2);
        _y1 = y1 + tension * ((y2 - y0) / 2);
        _x2 = x2 - tension * ((x3 - x1) / 2);
        _y2 = y2 - tension * ((y3 - y1) / 2);
        if(i == 0) {
          _path.MoveTo(x1, y1);
        }
        _path.CurveTo(_x1, _y1, _x2, _y2, x2, y2);
      }
      if(graphicsPath) {
        if(_alternateFill) {
          _path.Mode = Obmevel.Graphics.Path.FillMode.Alternate;
        } else {
          _path.Mode = Obmevel.Graphics.Path.FillMode.Winding;
        }
        switch(_paintMode) {
          case PaintMode.Fill:
            DrawPath(true, false);
            break;
          case PaintMode.Stroke:
            DrawPath(false, true);
            break;
          case PaintMode.FillStroke:
            DrawPath(true, true);
            break;
          case PaintMode.Clip:
            ClipPath();
            break;
        }
        _path = null;
      }
    }

    #endregion

    #region Beziers

    public void DrawBezier(float x1, float y1, float x2, float y2, float x3, float y3, float x4, float y4) {
      FlushText();
      bool graphicsPath = false;
      if(_path == null) {
        _path = new Obmevel.Graphics.Path();
        _paintMode = PaintMode.Stroke;
        graphicsPath = true;
      }
      _path.MoveTo(x1, y1);
      _path.CurveTo(x2, y2, x3, y3, x4, y4);
      if(graphicsPath) {
        DrawPath(false, true);
        _path = null;
      }
    }

    public void DrawBeziers(Obmevel.Graphics.PointCollection points) {
      DrawBeziers(points, PaintMode.Stroke);
    }

    public void FillBeziers(Obmevel.Graphics.PointCollection points) {
      DrawBeziers(points, PaintMode.Fill);
    }

    public void ClipBeziers(Obmevel.Graphics.PointCollection points) {
      DrawBeziers(points, PaintMode.Clip);
    }

    /// <summary>
    /// The first point starts the path, and each following group of three points adds one cubic
    /// segment. Leftover points that don't fill a group are ignored: 7 points give two segments,
    /// and 6 points give one and skip the last two.
    /// </summary>
    public void DrawBeziers(Obmevel.Graphics.PointCollection points, PaintMode mode) {
      FlushText();
      int n = points.Count;
      bool graphicsPath = false;
      if(_path == null) {
        _path = new Obmevel.Graphics.Path();
        _paintMode = mode;
        graphicsPath = true;
      }
      float X0 = points[0].X;
      float Y0 = points[0].Y;
      _path.MoveTo(X0, Y0);
      n -= 2;
      for(int i = 1; i < n; i += 3) {
        float X1 = points[i].X;
        float Y1 = points[i].Y;
        float X2 = points[i + 1].X;
        float Y2 = points[i + 1].Y;
        float X3 = points[i + 2].X;
        float Y3 = points[i + 2].Y;
        _path.CurveTo(X1, Y1, X2, Y2, X3, Y3);
      }
      if(graphicsPath) {
        if(_alternateFill) {
          _path.Mode = Obmevel.Graphics.Path.FillMode.Alternate;
        } else {
          _path.Mode = Obmevel.Graphics.Path.FillMode.Winding;
        }
        switch(_paintMode) {
          case PaintMode.Fill:
            DrawPath(true, false);
            break;
          case PaintMode.Stroke:
            DrawPath(false, true);
            break;
          case PaintMode.FillStroke:
            DrawPath(true, true);
            break;
          case PaintMode.Clip:
            ClipPath();
            break;
        }
        _path = null;
      }
    }

    #endregion

    #region Path construction

    /// <summary>
    /// Opens a shape only if none is open, so a second StartShape keeps the first shape and its
    /// mode. Until EndShape, the drawing methods above append into this path instead of emitting.
    /// </summary>
    public void StartShape(PaintMode mode) {
      if(_path == null) {
        FlushText();
        _path = new Obmevel.Graphics.Path();
        _paintMode = mode;
      }
    }

    /// <summary>
    /// This and the other builder calls below are ignored when no shape has been started.
    /// </summary>
    public void MoveTo(float x, float y) {
      if(_path != null) {
        _path.MoveTo(x, y);
      }
    }

    public void LineTo(float x, float y) {
      if(_path != null) {
        _path.LineTo(x, y);
      }
    }

    public void CurveTo(float x1, float y1, float x2, float y2, float x3, float y3) {
      if(_path != null) {
        _path.CurveTo(x1, y1, x2, y2, x3, y3);
      }
    }

    public void ClosePath() {
      if(_path != null) {
        _path.ClosePath();
      }
    }

    /// <summary>
    /// Emits the collected path using the StartShape mode and the AlternateFill value current at
    /// this moment. Without an open shape it does nothing.
    /// </summary>
    public void EndShape() {
      if(_path != null) {
        if(_alternateFill) {
          _path.Mode = Obmevel.Graphics.Path.FillMode.Alternate;
        } else {
          _path.Mode = Obmevel.Graphics.Path.FillMode.Winding;
        }
        switch(_paintMode) {
          case PaintMode.Fill:
            DrawPath(true, false);
            break;
          case PaintMode.Stroke:
            DrawPath(false, true);
            break;
          case PaintMode.FillStroke:
            DrawPath(true, true);
            break;
          case PaintMode.Clip:
            ClipPath();
            break;
        }
        _path = null;
      }
    }

    #endregion

    #region Image drawing

    /// <summary>
    /// Draws the image as a rectangle Path filled by a non-tiling ImageBrush. Sizes below 0.5 are
    /// raised to 0.5 so the rectangle never collapses. The Transform scales the image's 96-based
    /// size to the target box: a 300 pixel image at resolution 150 is 192 wide, and a width of 96
    /// gives scale 0.5.
    /// </summary>
    public void DrawImage(Obmevel.Graphics.Image image, float x, float y, float width, float height) {
      FlushText();
      Image xpsImage = _page.GetImage(image);
      _writer.StartElement("Path");
      _freshState = false;
      Obmevel.Graphics.Path clipRect = new Obmevel.Graphics.Path();
      if(width < 0.5f) { width = 0.5f; }
      if(height < 0.5f) { height = 0.5f; }
      clipRect.MoveTo(x, y);
      clipRect.LineTo(x + width, y);
      clipRect.LineTo(x + width, y + height);
      clipRect.LineTo(x, y + height);
      clipRect.ClosePath();
      float sizeX = (int)((((float)image.Width) / image.HorizontalResolution) * 96);
      float sizeY = (int)((((float)image.Height) / image.VerticalResolution) * 96);
      _writer.SetAttribute("Data", clipRect.ToString());
      _writer.StartElement("Path.Fill");
      _writer.StartElement("ImageBrush");
      _writer.SetAttribute("ImageSource", xpsImage.ResourceName(true));
      _writer.SetAttribute("TileMode", "None");
      _writer.SetAttribute("Viewbox", "0, 0, " + Converter.ToString(sizeX, 3) + ", " + Converter.ToString(sizeY, 3));
      _writer.SetAttribute("ViewboxUnits", "Absolute");
      _writer.SetAttribute("Viewport", "0, 0, " + Converter.ToString(sizeX, 3) + ", " + Converter.ToString(sizeY, 3));
      _writer.SetAttribute("ViewportUnits", "Absolute");
      _writer.SetAttribute("Transform", new Obmevel.Graphics.Matrix(width / sizeX, 0.0f, 0.0f, height / sizeY, x, y).ToString());
      _writer.EndElement();
      _writer.EndElement();
      _writer.EndElement();
    }

    #endregion

    #region Disposal

    /// <summary>
    /// Final call on an instance. It writes pending text, clears the settings, and closes canvases
    /// back to the most recent saved state, or all of them if none is saved. It then ends FixedPage
    /// and flushes the writer.
    /// </summary>
    public void Flush() {
      FlushText();
      Font = null;
      Brush = null;
      Pen = null;
      PopState();

      // Closing the "FixedPage" tag
      _writer.EndElement();

      // Flush the writer
      _writer.Flush();
    }

    #endregion

    #region Coefficients

    /// <summary>
    /// Scale applied once in the constructor so that callers give coordinates in points.
    /// </summary>
    private const float FROM_POINTS = 1.333F;

    #endregion

  }

}
