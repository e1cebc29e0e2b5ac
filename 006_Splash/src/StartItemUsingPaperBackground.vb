' Gives start items a paper or tape backing in place of an underlying image. When the
' representation is Paper, it loads back and overlay images from resources and moves the text and
' content image areas into the gap in that backing. It picks landscape or portrait layouts from
' the subclass's IsLandscape. In every other representation each override defers to StartItem.
' CustomPaint paints the base item first and may then draw a small colour graphic on top.
Imports System.Drawing
Imports System.Drawing.Drawing2D

Public MustInherit Class StartItemUsingPaperBackground
    Inherits StartItem

    ' A special sub-class for classes which use the paper or tapes backing for their items' background rather than an underlying image

    ' Constructors
    Protected Sub New(objParent As StartPage)
        MyBase.New(Representations.Paper, objParent)
    End Sub

#Region "File Serialisation (should be implemented by sub-classes)"

    Public Sub New(ByVal reader As DataReader, ByVal objParent As StartPage)
        MyBase.New(reader, objParent)
    End Sub

#End Region

#Region "Alter text area and image location to fit gap in paper backing (only applied if using paper background)"

    Public Overrides Function TextArea(rctOuter As Rectangle) As Rectangle
        If m_eRepresentation <> Representations.Paper Then Return MyBase.TextArea(rctOuter)

        If IsLandscape Then
            ' Each value is a fraction of rctOuter rounded to whole pixels; for a landscape
            ' 200x100 item at (0,0) this gives X 16, Y 60, width 172 and height 22.
            Return New Rectangle(rctOuter.X + rctOuter.Width * 0.08, rctOuter.Y + rctOuter.Height * 0.6, rctOuter.Width * 0.86, rctOuter.Height * 0.22)
        Else
            Return New Rectangle(rctOuter.X + rctOuter.Width * 0.176, rctOuter.Y + rctOuter.Height * 0.63, rctOuter.Width * 0.62, rctOuter.Height * 0.3)
        End If
    End Function

    Public Overrides Function ContentImageArea(rctOuter As Rectangle) As Point()
        If m_eRepresentation <> Representations.Paper Then Return MyBase.ContentImageArea(rctOuter)

        If IsLandscape Then
            ' The fractions mark the image band in the paper gap, and
            ' GetImageParallelogramFromRectangle turns that band into the point array the base
            ' class draws into.
            Return GetImageParallelogramFromRectangle(rctOuter.X + rctOuter.Width * 0.065, rctOuter.Y + rctOuter.Height * 0.2, rctOuter.Width * 0.86, rctOuter.Height * 0.5)
        Else
            Return GetImageParallelogramFromRectangle(rctOuter.X + rctOuter.Width * 0.176, rctOuter.Y + rctOuter.Height * 0.065, rctOuter.Width * 0.62, rctOuter.Height * 0.76)
        End If
    End Function

#End Region

#Region "Paper or Tapes background (Landscape varieties have partial tapes on left and right wherease Portrait ones have partial tapes top and bottom); otherwise fallback to normal"

    Public Overrides Function GetBackImage(eState As ImageStates, intSize As Integer) As Image
        If m_eRepresentation <> Representations.Paper Then Return MyBase.GetBackImage(eState, intSize) ' Will return no image

        ' Neither eState nor intSize is used, so the same 256-size resource, such as
        ' "LandscapeBack_256", is returned for every state and size.
        Dim strImageBase As String = If(IsLandscape, "Landscape", "Portrait") & "Back_256"
        Return GUIUtilities.RM.GetObject(strImageBase)
    End Function

    Public Overrides Function GetOverlayImage(eState As ImageStates, intSize As Integer) As Image
        If m_eRepresentation <> Representations.Paper Then Return MyBase.GetOverlayImage(eState, intSize) ' Will return no image

        Dim strImageBase As String = If(IsLandscape, "Landscape", "Portrait") & "Overlay_"
        ' Hover maps to "…Overlay_Hover_256" and Selected to "…Overlay_Select_256"; any other
        ' state gets the plain "…Overlay_256".
        Select Case eState
            Case ImageStates.Hover
                Return GUIUtilities.RM.GetObject(strImageBase & "Hover_256")
            Case ImageStates.Selected
                Return GUIUtilities.RM.GetObject(strImageBase & "Select_256")
            Case Else
                Return GUIUtilities.RM.GetObject(strImageBase & "256")
        End Select
    End Function

#End Region

    ''' <summary>
    ''' Subclasses supply the orientation, which selects every layout rectangle and resource name in
    ''' this class.
    ''' </summary>
    Protected MustOverride ReadOnly Property IsLandscape() As Boolean

#Region "No Preview Image"

    ' Singleton object to use as the default image if no preview available
    Private Shared m_imgNoPreview As Image = Nothing
    ''' <summary>
    ''' The bitmap is built on the first call and kept in a shared field, so every instance of every
    ''' subclass gets the same Image object back.
    ''' </summary>
    Protected Function GetNoPreviewImage() As Image
        If m_imgNoPreview Is Nothing Then
            m_imgNoPreview = New Bitmap(256, 256)
            Using g As Graphics = Graphics.FromImage(m_imgNoPreview)
                Using smallfont As New Font(FontFamily.GenericSansSerif, 24, FontStyle.Regular, GraphicsUnit.Point)
                    ' A transparent clear leaves only the grey centred text visible over whatever
                    ' backing is drawn beneath.
                    g.Clear(Color.Transparent)
                    g.TextRenderingHint = System.Drawing.Text.TextRenderingHint.AntiAlias
                    g.DrawString(Strings.Item("No_Preview"), smallfont, Brushes.Gray, New Rectangle(0, 0, 256, 256), GUIUtilities.StringFormatCentreCentre)
                End Using
            End Using
        End If
        Return m_imgNoPreview
    End Function

#End Region

    ''' <summary>
    ''' An empty name clears the custom image; a load failure is logged and also clears it, so no
    ''' exception reaches the caller.
    ''' </summary>
    Public Sub ChangeImage(ByVal strFilename As String)
        ' Display the image from the given file
        If strFilename = "" Then
            m_imgCustom = Nothing
            Return
        End If
        Try
            m_imgCustom = New Splash.MemoryImage(strFilename)
        Catch ex As Exception
            LogSubError(ex)
            m_imgCustom = Nothing
        End Try
    End Sub

#Region "BR Image"

    Private Function BRImageArea(ByVal rctOuter As Rectangle) As Rectangle
        ' Returns the area of the item within which to display the BR graphic
        If IsLandscape Then
            ' The graphic box is a quarter of the item's width and height; for a portrait 100x100
            ' item it sits at (57, 72), sized 25x25.
            Return New Rectangle(rctOuter.X + rctOuter.Width * 0.725, rctOuter.Y + rctOuter.Height * 0.592, rctOuter.Width * 0.25, rctOuter.Height * 0.25) ' Centre-right
        Else
            Return New Rectangle(rctOuter.X + rctOuter.Width * 0.573, rctOuter.Y + rctOuter.Height * 0.715, rctOuter.Width * 0.25, rctOuter.Height * 0.25) ' Centre-right
        End If
    End Function

    Public Overrides Sub CustomPaint(ByVal gr As System.Drawing.Graphics, ByVal rctDrawWithin As System.Drawing.Rectangle, ByVal intAlpha As Integer)

        ' Always call the base class first to paint the background, border and image (consistency)
        MyBase.CustomPaint(gr, rctDrawWithin, intAlpha)

        ' Now draw the BR picture on top if specified so
        If Me.Representation <> Representations.Paper Then Return ' Was drawn as part of background
        Dim intBRIndex As Integer = Misc.AM.Menu.BackgroundColourIndex
        ' Zero or a negative index means no graphic; a positive index n selects the resource
        ' "BRColour" & n & "_64", such as "BRColour3_64".
        If intBRIndex <= 0 Then Return ' No design specified

        ' Paint the BR graphic
        Dim bmpBR As Bitmap = GUIUtilities.RM.GetObject("BRColour" & intBRIndex.ToString & "_64")
        Dim rctArea As Rectangle = BRImageArea(rctDrawWithin)
        ' The item's alpha is applied through image attributes so the graphic fades along with the
        ' rest of the item.
        GUIUtilities.DrawImage(gr, bmpBR, rctArea, GUIUtilities.GetImageAttrForAlpha(intAlpha))

    End Sub

#End Region

End Class
