' Shows a round button that previews a marker glyph from two engine parameters, marker type and
' marker size. Attaching either one makes the button also track the other, caching its value and
' repainting when it changes. Painting rebuilds the sample marker's style only when type or size
' differ, then draws it anti-aliased unless low-graphics mode is on.
Imports System.Drawing.Drawing2D
Public Class MarkerButton
  Inherits RoundButton
  Private m_eOtherParameter As Parameters
  Private m_intOtherCurrentValue As Integer = 0
  Private m_objMarker As New Marker()
  Public Sub New()
    MyBase.New()
    m_objMarker.InitialiseGUISample()
    m_objMarker.LineStyle.Width = 2
  End Sub
  ''' <summary>
  ''' Only MarkerType or MarkerSize may be attached, and any other parameter throws. The companion
  ''' value is read at once so the first paint has both values.
  ''' </summary>
  Public Overrides Sub AttachParameter(ByVal eParameter As Parameters, ByVal intValue As Integer)
    MyBase.AttachParameter(eParameter, intValue)
    Select Case eParameter
      Case Parameters.MarkerType
        m_eOtherParameter = Parameters.MarkerSize
      Case Parameters.MarkerSize
        m_eOtherParameter = Parameters.MarkerType
      Case Else
        Throw New ArgumentException("MarkerButton can only be attached to parameters relevant to a Marker")
    End Select
    m_intOtherCurrentValue = Engine.ParameterValue(m_eOtherParameter)
  End Sub
  Protected Overrides Sub ParameterChanged(ByVal eParameter As Parameters)
    MyBase.ParameterChanged(eParameter)
    If eParameter = m_eOtherParameter Then
      m_intOtherCurrentValue = Engine.ParameterValue(eParameter)
      Invalidate()
    End If
  End Sub
  Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
    DrawInternalBackground(e, False)
    ' Width is three times the size, scaled by DPI. For example, size 4 at relative DPI 1.5 gives
    ' 18. CByte below throws if this exceeds 255.
    Dim intMarkerWidth As Integer = CInt(MarkerSize * 3 * GUIUtilities.SystemDPIRelative)
    If (m_objMarker.MarkerStyle.MarkerType <> MarkerType OrElse m_objMarker.MarkerStyle.Size <> intMarkerWidth) Then
      m_objMarker.MarkerStyle.MarkerType = MarkerType
      m_objMarker.MarkerStyle.Size = CByte(intMarkerWidth)
      m_objMarker.NotifyStyleChanged(Parameters.MarkerSize, -1, intMarkerWidth)
    End If
    ' Saved and restored so anti-aliasing applies only to the marker and not to the highlight and
    ' key drawn afterwards.
    Dim eExistingSmoothingMode As SmoothingMode = e.Graphics.SmoothingMode
    If Not Misc.Low_Graphics_Safe() Then e.Graphics.SmoothingMode = SmoothingMode.AntiAlias
    m_objMarker.Draw(New NetCanvas(e.Graphics, False), 1, 1, Nothing, StaticView.InvalidationBuffer.Base, 255, 255)
    e.Graphics.SmoothingMode = eExistingSmoothingMode
    DrawHighlightAndKey(e)
  End Sub
  ''' <summary>
  ''' Takes the cached companion value or the attached value, whichever belongs to MarkerSize.
  ''' </summary>
  Private ReadOnly Property MarkerSize() As Byte
    Get
      If m_eOtherParameter = Parameters.MarkerSize Then
        Return CByte(m_intOtherCurrentValue)
      Else
        Return CByte(m_intParameterValue)
      End If
    End Get
  End Property
  Private ReadOnly Property MarkerType() As w.MarkerStyleC.Types
    Get
      If m_eOtherParameter = Parameters.MarkerSize Then
        Return CType(CByte(m_intParameterValue), w.MarkerStyleC.Types)
      Else
        Return CType(CByte(m_intOtherCurrentValue), w.MarkerStyleC.Types)
      End If
    End Get
  End Property
End Class
