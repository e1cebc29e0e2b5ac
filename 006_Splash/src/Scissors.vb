' A cutting line that splits the page shapes it crosses. While it floats, it gathers the shapes
' that the current line would cut and highlights them. It also flags labelled shapes, number grids
' and non-geometric shapes that are in range, so the prompts can say those cannot be cut. Choose
' replaces each gathered shape with its pieces in one transaction, selects the pieces on one side
' of the line, and always returns Destroyed, so one cut ends the tool. CutStart, CutEnd and
' DetachIntersections let the cut shapes read the line and take its intersections.
Imports Splash.EditableView
Imports System.Drawing.Drawing2D

Public Class Scissors
  Inherits Line

  ''' <summary>
  ''' Shapes the current line would split. Float rebuilds this list each time, and bounds, drawing
  ''' and Choose all use it.
  ''' </summary>
  Private m_colCutting As New List(Of Shape)
  ''' <summary>
  ''' Set when a labelled shape or number grid lies in range; it adds the not-text prompt.
  ''' </summary>
  Private m_bolText As Boolean = False
  ''' <summary>
  ''' Set when a non-geometric shape lies in range; it adds the not-complex prompt.
  ''' </summary>
  Private m_bolComplex As Boolean = False

  Public Overrides ReadOnly Property Shape() As Shapes
    Get
      Return Shapes.Scissors
    End Get
  End Property

  Public Overrides ReadOnly Property LabelMode As LabelModes
    Get
      Return LabelModes.NotSupported
    End Get
  End Property

  Public Overrides Function StatusInformation(bolOngoing As Boolean) As String
    Return ""   ' A rectangle describing the scissor cut will be shown instead!
  End Function


  ''' <summary>
  ''' Returning Nothing while defaults are being applied stops default styles from restyling the
  ''' cutting line.
  ''' </summary>
  Public Overrides Function StyleObjectForParameter(eParameter As Parameters, Optional bolApplyingDefault As Boolean = False) As StyleBase
    If bolApplyingDefault Then Return Nothing Else Return MyBase.StyleObjectForParameter(eParameter, bolApplyingDefault)
  End Function

  Public Overrides ReadOnly Property Allows As AllowedActions
    Get
      Return MyBase.Allows And (Not (AllowedActions.Fill))
    End Get
  End Property

  Public Overrides Function GetPrompts() As List(Of Prompt)
    Dim lst As New List(Of Prompt)

    lst.Add(New Prompt(ShapeVerbs.Complete, "Scissors_Complete", "Scissors_Complete", ""))
    lst.Add(New Prompt(ShapeVerbs.Cancel, "CancelAll", "CancelAll", ""))

    If m_bolText Then lst.Add(New Prompt(ShapeVerbs.Info, "Prompts_Scissors_NotText"))
    If m_bolComplex Then lst.Add(New Prompt(ShapeVerbs.Info, "Prompts_Scissors_NotComplex"))

    Return lst
  End Function

  Public Overrides Function SnapNext(eRequested As SnapModes) As SnapModes
    If eRequested = SnapModes.Shape Then
      Return SnapModes.Off
    Else
      Return MyBase.SnapNext(eRequested)
    End If
  End Function

  Public Overrides Function Start(objPosition As ClickPosition) As VerbResult

    MyBase.Start(objPosition)

    ' These settings come after the base Start so they override whatever style it applied. The
    ' line is drawn orange-red, dashed and one unit wide.
    LineStyle.Colour = Color.OrangeRed
    LineStyle.Pattern = DashStyle.Dash
    LineStyle.Width = 1

    Return VerbResult.Continuing

  End Function

  Public Overrides Function Float(pt As ClickPosition) As VerbResult
    Dim rct As RectangleF
    Dim lstCutting As List(Of Shape)
    Dim bolText As Boolean = False
    Dim bolComplex As Boolean = False

    MyBase.Float(pt)

    ' The base bounds are used, not this class's override. The override would fold in the shapes
    ' found by the previous Float and widen the search.
    rct = MyBase.CalculateBounds()
    lstCutting = New List(Of Shape)

    For Each shp As Shape In pt.Page
      ' The rectangle test is only a coarse filter; IsCut makes the final decision.
      If Geometry.Intersects(rct, shp.Bounds) Then

        ' The text test comes first, so a labelled shape counts as text even if it is also
        ' non-geometric, and it is never cut.
        If shp.LabelText <> "" Or shp.Shape = Shapes.NumberGrid Then
          '  Can't cut text or number grids
          bolText = True
        ElseIf (shp.Flags And GeneralFlags.NonGeometric) > 0 Then
          'Can't cut images/tip-ops/reports
          bolComplex = True
        ElseIf shp.IsCut(Me) Then
          '  This one will be split if we do the cut!
          lstCutting.Add(shp)
        End If

      End If
    Next

    ' Prompts are refreshed only when a flag changes, not on every pointer move.
    If bolText <> m_bolText Or bolComplex <> m_bolComplex Then
      m_bolText = bolText
      m_bolComplex = bolComplex
      Parent.NotifyIndirectChange(Me, IShapeParent.ChangeAffects.UpdatePrompts)
    End If

    m_colCutting = lstCutting
    ' Cleared so that bounds are recomputed from the new cutting list.
    m_rctBounds = RectangleF.Empty
    Return VerbResult.Continuing
  End Function
  Public Overrides Function Choose(objPosition As ClickPosition) As VerbResult

    ' If no shape is cut, nothing changes, but the tool still ends.
    If m_colCutting.Count > 0 Then

      '  Perform the cut!
      Dim objTrans As New Transaction
      Dim colNewShapes As New List(Of Shape)

      For Each shpCut As Shape In m_colCutting
        Dim lstResults As List(Of Shape)

        ' Cut may return Nothing or an empty list; in that case the original shape is kept.
        lstResults = shpCut.Cut(Me, objTrans)
        If Not lstResults Is Nothing AndAlso lstResults.Count > 0 Then
          ' The deletion and the additions share one transaction, so a single undo restores the
          ' original shape.
          objPosition.Page.Delete(shpCut, objTrans)
          For Each shpNew As Shape In lstResults
            objPosition.Page.AddNew(shpNew, objTrans)
          Next
          colNewShapes.AddRange(lstResults)
        End If

      Next

      ' An empty transaction is not stored, so a cut that produced no pieces leaves no undo step.
      If Not objTrans.Empty Then AM.StoreNewTransaction(objTrans, False)

      '  Reselect the new shapes which are to its' left
      If colNewShapes.Count > 0 Then
        Dim colSelects As New List(Of Shape)
        For Each shpNew As Shape In colNewShapes
          ' Only each piece's Middle is tested, so a piece is judged by where its middle falls
          ' relative to the line from the first vertex to the second.
          If TurnDirection(Vertices(0), Vertices(1), shpNew.Middle) < 1 Then
            colSelects.Add(shpNew)
          End If
        Next

        objPosition.Page.SelectOnly(colSelects)
      End If

    End If

    Return VerbResult.Destroyed

  End Function

  Public Overrides Function Complete(objPosition As ClickPosition) As VerbResult
    Return Choose(objPosition)
  End Function

  Public Overrides Function CompleteRetrospective() As VerbResult
    ' Without a page there is nothing to cut, so this logs the problem and ends the tool.
    LogSubError("Scissors cannot CompleteRetrospective - needs page reference", False, False)
    Return VerbResult.Destroyed
  End Function

  ''' <summary>
  ''' The highlighted shapes are part of the bounds so that they are repainted when the cutting list
  ''' changes.
  ''' </summary>
  Protected Overrides Function CalculateBounds() As RectangleF
    '  Start with line bounds
    Return UnionRectangles(m_colCutting.Select(Of RectangleF)(Function(shp) shp.Bounds), MyBase.CalculateBounds)

  End Function

  ''' <summary>
  ''' Each cut shape is refreshed with the same shadow flag as the line itself.
  ''' </summary>
  Public Overrides Function RefreshBounds(Optional bolWithShadow As Boolean = False) As RectangleF
    Return UnionRectangles(m_colCutting.Select(Of RectangleF)(Function(shp) shp.RefreshBounds(bolWithShadow)), MyBase.RefreshBounds(bolWithShadow))
  End Function

  Protected Overrides Sub InternalDraw(gr As Canvas, objResources As DrawResources)
    MyBase.InternalDraw(gr, objResources)
    For Each shp As Shape In m_colCutting
      shp.DrawHighlight(gr, objResources.Scale, objResources.CoordScale)
    Next

  End Sub

  Public ReadOnly Property CutStart As PointF
    <System.Diagnostics.DebuggerStepThrough()>
    Get
      Return Me.Vertices(0)
    End Get
  End Property

  Public ReadOnly Property CutEnd As PointF
    <System.Diagnostics.DebuggerStepThrough()>
    Get
      Return Me.Vertices(1)
    End Get
  End Property

  ''' <summary>
  ''' Hands the inherited intersection list to the caller and starts a new empty one, so later
  ''' intersections are not added to the returned list.
  ''' </summary>
  Public Function DetachIntersections() As List(Of Intersection)
    Dim lstReturn As List(Of Intersection) = m_colIntersections
    m_colIntersections = New List(Of Intersection)
    Return lstReturn
  End Function

End Class
