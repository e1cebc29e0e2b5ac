' A placement tool that drags a semi-transparent copy of a palette shape under the pointer and
' drops a copy each time the user chooses. TransformMove produces each copy from the palette's
' original shape and tracks the pointer. Each Choose puts down the current copy in its own
' transaction and then asks TransformMove for a fresh one. Cancel undoes the most recent
' placement. When nothing has been placed, Cancel instead performs a tool action and ends the
' proxy.
Imports Splash.EditableView
Public Class PaletteShapeProxy
  Inherits Shape

  ''' <summary>
  ''' The copy currently following the pointer. Shape, bounds and drawing all read it, and Choose
  ''' replaces it after each placement.
  ''' </summary>
  Private m_shpCurrent As Shape

  Private ReadOnly m_objOriginal As Config.PaletteShape
  Private ReadOnly m_objMove As TransformMove
  ''' <summary>
  ''' Placed shapes in placement order. Cancel removes them from the end, and the count decides
  ''' which Cancel prompt is offered.
  ''' </summary>
  Private ReadOnly m_colCreated As New List(Of Shape)

  Public Sub New(objPaletteShape As Config.PaletteShape)
    m_objOriginal = objPaletteShape
    m_objMove = New TransformMove(m_objOriginal.Shape)
    ' The first copy is made here, so there is something to show and measure before any Float
    ' arrives.
    m_shpCurrent = m_objMove.Transformed(m_objOriginal.Shape)
  End Sub

  Public Overrides ReadOnly Property Shape() As Shapes
    Get
      Return m_shpCurrent.Shape
    End Get
  End Property

  ''' <summary>
  ''' Grid and angle snapping are refused outright; every other mode is left to TransformMove to
  ''' decide.
  ''' </summary>
  Public Overrides Function SnapNext(eRequested As SnapModes) As SnapModes
    If eRequested = SnapModes.Grid Or eRequested = SnapModes.Angle Then
      Return SnapModes.Off
    Else
      Return m_objMove.SnapNext(eRequested)
    End If
  End Function

  Public Overrides Function GetPrompts() As List(Of Prompt)
    Dim lst As New List(Of Prompt)
    lst.Add(New Prompt(ShapeVerbs.Choose, Strings.Item("Prompts_Custom_Start", False), m_objOriginal.Thumbnail64.GetImage, ""))
    lst.Add(New Prompt(ShapeVerbs.Complete, Strings.Item("Prompts_PaletteShape_Complete", False), m_objOriginal.Thumbnail64.GetImage, ""))
    If m_colCreated.Count > 0 Then
      lst.Add(New Prompt(ShapeVerbs.Cancel, "PaletteShape_Cancel2", "CancelAll", ""))
    Else
      lst.Add(New Prompt(ShapeVerbs.Cancel, Strings.Item("Prompts_PaletteShape_Cancel1", False), My.Resources.AM.TOOLIMG_64_SELECTOR, ""))
    End If
    Return lst
  End Function

  Public Overrides Function Start(objPosition As ClickPosition) As VerbResult
    Return Float(objPosition)
  End Function

  Public Overrides Function Float(objPosition As ClickPosition) As VerbResult
    ' Cleared so that CalculateBounds reads the copy's position after TransformMove has moved it.
    m_rctBounds = RectangleF.Empty
    Return m_objMove.Float(objPosition)
  End Function

  Public Overrides Function Cancel(objPosition As ClickPosition) As VerbResult

    If m_colCreated.Count > 0 Then
      Dim objTrans As New Transaction

      ' The repaint notice goes out while the shape is still on the page, before the Delete.
      Parent.NotifyIndirectChange(m_colCreated.Last, IShapeParent.ChangeAffects.RepaintNeeded)
      objPosition.Page.Delete(m_colCreated.Last, objTrans)
      ' Popping the list keeps it matching what remains on the page, so repeated Cancels walk back
      ' one placement at a time.
      m_colCreated.RemoveAt(m_colCreated.Count - 1)
      AM.StoreNewTransaction(objTrans, False)
      Return VerbResult.Continuing

    Else
      '  Pressing escape to get back to the original.. so really destroy this..
      AM.PerformAction(New Config.Action(Parameters.Tool, 2), ClickPosition.Sources.Irrelevant)
      m_objMove.Cancel(objPosition)
      Return VerbResult.Destroyed

    End If

  End Function

  Public Overrides Function Choose(objPosition As ClickPosition) As VerbResult
    ' Each placement gets its own transaction, stored below, so each can be undone separately.
    objPosition.Transaction = New Transaction

    ' When the page has pixels and the Always_Pixels setting is on, the copy is painted into
    ' pixels and not recorded. Cancel therefore never pops such a placement.
    If objPosition.Page.HasPixels And AM.CurrentConfig.ReadBoolean("Always_Pixels", False) Then
      objPosition.Page.DrawShapesInPixels({m_shpCurrent}, objPosition.Transaction)
    Else
      m_colCreated.Add(m_shpCurrent)
    End If

    m_objMove.Choose(objPosition)
    ' A new copy is taken from the original so the next placement does not reuse the shape just
    ' put down.
    m_shpCurrent = m_objMove.Transformed(m_objOriginal.Shape)

    AM.StoreNewTransaction(objPosition.Transaction, False)

    If AM.CurrentConfig.ReadBoolean("SelectorAfterCreate", False) Then
      AM.PerformAction(New Config.Action(Parameters.Tool, 1), ClickPosition.Sources.Irrelevant)
    End If

    Return VerbResult.Continuing
  End Function

  Public Overrides Function Complete(objPosition As ClickPosition) As VerbResult
    ' Complete places one last copy before switching tools. Returning Destroyed ends the proxy.
    Choose(objPosition)
    AM.PerformAction(New Config.Action(Parameters.Tool, 1), ClickPosition.Sources.Irrelevant)
    Return VerbResult.Destroyed
  End Function

  ''' <summary>
  ''' Nothing is placed here; this only switches tools and ends the proxy.
  ''' </summary>
  Public Overrides Function CompleteRetrospective() As VerbResult
    AM.PerformAction(New Config.Action(Parameters.Tool, 1), ClickPosition.Sources.Irrelevant)
    Return VerbResult.Destroyed
  End Function

  Protected Overrides Function CalculateBounds() As RectangleF
    Return m_shpCurrent.Bounds
  End Function

  ''' <summary>
  ''' Returning False means the floating preview can never be picked by a click.
  ''' </summary>
  Public Overrides Function HitTestDetailed(ptClick As PointF, sngScale As Single, bolTreatAsFilled As Boolean) As Boolean
    Return False
  End Function

  Public Overrides Sub Draw(gr As Canvas, sngScale As Single, sngCoordScale As Single, pnlView As StaticView, eBuffer As StaticView.InvalidationBuffer, Optional intFillAlpha As Int32 = 255, Optional intEdgeAlpha As Int32 = 255)
    ' The requested alphas are ignored, and the copy is always drawn at 128 fill and edge alpha to
    ' mark it as a preview.
    m_shpCurrent.Draw(gr, sngScale, sngCoordScale, pnlView, eBuffer, 128, 128)
  End Sub

  Public Overrides Sub DrawHighlight(gr As Canvas, sngScale As Single, sngCoordScale As Single)
    m_shpCurrent.DrawHighlight(gr, sngScale, sngCoordScale)
  End Sub

  Protected Overrides Sub InternalDraw(gr As Canvas, objResources As DrawResources)
    '  Do nothing
  End Sub


End Class
