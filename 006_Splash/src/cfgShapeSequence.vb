Option Explicit On
Option Strict On
Imports System.Drawing
Imports System.Windows.Forms

''' <summary> Config Page for editing the shape sequence applied immediately after activity-subsequently applied </summary>
''' <remarks> </remarks>
Public Class cfgShapeSequence
    Inherits ConfigPage


    ''' <summary> To indicate that new shape sequence has to be committed to the config </summary>
    ''' <remarks> Slightly quicker than comparing all shapes in lstSequence and ShapeSequence</remarks>
    Private m_bolChanged As Boolean

    ''' <summary> Represents a shape in a shapesequence as a <see cref="TileList.Tile"/> </summary>
    ''' <remarks> Tiles represent shapes by their GUID for custom shapes and by their number for default shapes</remarks>
    Private Class ShapeTile
        Inherits TileList.Tile
        ''' <summary> The Guid or number as a string </summary>
        ''' <remarks> An existing string constant is required as ID to allow use of LINQ-distinct</remarks>
        Public ReadOnly ID As String
        ''' <summary> The shape number </summary>
        ''' <remarks> Default shapes have their enum value, custom shapes have index in palette + 1024 </remarks>
        Public ShapeNumber As w.Shapes
        ''' <summary> To be able to look up thumbnails or shapenumber </summary>
        ''' <remarks> </remarks>
        Private ReadOnly m_objConfig As AppliedConfig
        ''' <summary> Create tile for an existing shape ID </summary>
        ''' <param name="strID">Extant shape guid or number</param>
        ''' <remarks> FromPaletteShape is called</remarks>
        Public Sub New(ByVal strID As String, ByVal objConfig As AppliedConfig)
            ID = strID
            m_objConfig = objConfig
            ' IDs longer than five characters are taken as palette GUIDs and anything shorter as a
            ' default shape number. FromPaletteShape throws if the GUID is not in the palette.
            If strID.Length > 5 Then ' Custom shape
                FromPaletteShape()
            Else
                ' Default shape, id is number
                ShapeNumber = CType(ID, w.Shapes)
                Me.Image = CType(GUIUtilities.RM.GetObject(ShapeImageResourceID(ShapeNumber, 48)), Drawing.Image)
            End If
        End Sub
        ''' <summary> Create tile for shape </summary>
        ''' <param name="eShape">Valid shape number</param>
        ''' <remarks> For custom shapes, FromPaletteShape is called</remarks>
        Public Sub New(ByVal eShape As w.Shapes, ByVal objConfig As AppliedConfig)
            m_objConfig = objConfig
            ShapeNumber = eShape
            ' Numbers from 1024 up are custom shapes. Their ID is the palette GUID string, which
            ' matches the form stored in ShapeSequence.
            If eShape >= 1024 Then
                ' custom shape
                ID = m_objConfig.GetPaletteShape(eShape).ID.ToString
                FromPaletteShape()
            Else ' Default
                ID = CStr(eShape)
                Me.Image = CType(GUIUtilities.RM.GetObject(ShapeImageResourceID(eShape, 48)),  Drawing.Image)
            End If
        End Sub
        ''' <summary> Deals with the creation of custom shapes </summary>
        ''' <remarks> Gets Image and ShapeNumber from <see cref="ID"/> </remarks>
        Private Sub FromPaletteShape()
            Dim objPaletteShape As Config.PaletteShape = m_objConfig.FindPaletteShape(New Guid(ID))
            If objPaletteShape Is Nothing Then Throw New Exception("Cannot find PaletteShape: " & ID)
            Me.Image = objPaletteShape.Thumbnail48.GetImage
            ' Custom shape numbers are the palette index plus 1024, so index 3 gives 1027. This
            ' overwrites any number passed to the constructor.
            ShapeNumber = CType(m_objConfig.PaletteShapeIndex(New Guid(ID)) + 1024, w.Shapes)
        End Sub
    End Class

    ' Interface events
    ''' <summary> Change header to indicate current config level </summary>
    ''' <remarks> No link if we are currently dealing with an activity-only or document-only level </remarks>
    Public Overrides Sub OnLevelChanged()
        ' Both lists are rebuilt from the config, and the change flag is cleared so reloading
        ' alone never saves.
        lstSequence.Clear()
        lstUnused.Clear()
        m_bolChanged = False
        ' And binds tighter than OrElse, so this means teacher at User level, or either Both
        ' level. In these cases both lists stay empty and the box stays unchecked.
        If m_eLevel = Config.Levels.User AndAlso m_eUser = Users.Teacher _
        OrElse (m_eLevel = Config.Levels.DocumentBoth _
        OrElse m_eLevel = Config.Levels.ActivityBoth) Then
            ' Shape sequence is editable only for at most both user and when editing as a teacher
            lnkHeader.Text = "[Config_SequenceTeacher]"
            Translate(lnkHeader, Nothing)
            chkEnable.Checked = False
            chkEnable.Enabled = False
            Exit Sub
        End If
        lnkHeader.Text = Item("Config_SequenceTitle", False)
        ' Remove all link areas
        lnkHeader.LinkArea = New LinkArea(0, 0)
        chkEnable.Enabled = True
        ' Fix spot check box to reflect current shape sequence presence
        chkEnable.Checked = (m_objConfig.ShapeSequence IsNot Nothing)
        ' Add all shapes in the sequence and all unused shapes
        ' Use a set to keep track which shapes we already added
        Dim usedShapes As New HashSet(Of String)
        ' First, add all shapes in the sequence
        If m_objConfig.ShapeSequence IsNot Nothing Then
            For Each sShape As String In m_objConfig.ShapeSequence
                Try
                    ' Tiles resolve palette shapes against the subsequent applied config, not
                    ' m_objConfig.
                    Dim objTile As New ShapeTile(sShape, m_objSubsequentApplied)
                    ' Only add a shape if we use its subsequent config in the applied config
                    If m_objSubsequentApplied.ShapeEnabled(objTile.ShapeNumber) Then lstSequence.Add(objTile)
                Catch except As Exception
                    ' A bad entry is logged and skipped rather than aborting the whole page.
                    LogSubError("Could not interpret '" & sShape & " 'from shape sequence", False, False)
                End Try
                ' Add shape anyway to set
                usedShapes.Add(sShape)
            Next
        End If
        ' Add all shapes in the config which are not in usedShapes
        For Each objShapeFolder As Config.ShapeFolder In m_objSubsequentApplied.GetAllShapesInFolders(False)
            For Each eShape As w.Shapes In objShapeFolder.Shapes
                If m_objSubsequentApplied.ShapeEnabled(eShape) Then
                    Dim objTile As New ShapeTile(eShape, m_objSubsequentApplied)
                    ' Matching is by ID string, so a shape already in the sequence is never
                    ' offered again as unused.
                    If Not usedShapes.Contains(objTile.ID) Then lstUnused.Add(objTile)
                End If
            Next
        Next
    End Sub
    ''' <summary> Save if changed </summary>
    ''' <remarks> </remarks>
    Public Overrides Sub OnHide()
        MyBase.OnHide()
        ' Without a change the config is neither rewritten nor reported as written.
        If Not m_bolChanged Then Exit Sub
        ' Save lstSequence as shape sequence
        If Not chkEnable.Checked OrElse Not lstSequence.Any Then
            ' Shape sequence empty on purpose or because there were no shapes
            ' Uncheck can be caused when the user presses the reset button
            m_objConfig.ShapeSequence = Nothing
        Else
            ' The visual order of lstSequence becomes the saved order.
            m_objConfig.ShapeSequence = (From t As ShapeTile In lstSequence.Cast(Of ShapeTile)() Select t.ID).ToArray
        End If
        ' Reset m_bolChanged
        m_bolChanged = False
        ' Tell that it is saved
        WrittenToCurrent()
    End Sub

    ' User events
    ''' <summary> Change level to the same as current major level in the main form </summary>
    ''' <remarks> Invokes <see cref="Form.ConfigLevelChanged"/>, which in turn causes <see cref="OnLevelChanged"/> to be invoked </remarks>
    Private Sub lnkHeader_LinkClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lnkHeader.LinkClicked
        ' Avoid User-Both and Teacher-Both
        Select Case m_eLevel
            ' Each case leaves one of the three locked levels checked in OnLevelChanged for its
            ' editable counterpart. The level change then triggers OnLevelChanged.
            Case Config.Levels.User
                Form.SetUserTeacher(Users.User)
            Case Config.Levels.DocumentBoth
                Form.SetLevel(Config.Levels.DocumentUser, Nothing)
            Case Config.Levels.ActivityBoth
                Form.SetLevel(Config.Levels.ActivityUser, Nothing)
            Case Else
                LogSubError("Unexpected level in cfgShapeSequence.lnkHeader_LinkClicked", False, False)
        End Select
    End Sub
    ''' <summary> Enabling the check box enables any shapes in the shapesequence or jumbled away in lstunused </summary>
    ''' <remarks> </remarks>
    Private Sub chkEnable_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkEnable.CheckedChanged
        lstSequence.Enabled = chkEnable.Checked
        lstUnused.Enabled = chkEnable.Checked
        lblLeft.Enabled = chkEnable.Checked
        lblRight.Enabled = chkEnable.Checked
        lblFooter.Enabled = chkEnable.Checked
        ' Programmatic updates made while filling do not count as user changes.
        If Not m_bolFilling Then m_bolChanged = True
    End Sub
    ''' <summary> Tile added or removed from either list </summary>
    ''' <remarks> </remarks>
    Private Sub lstUnused_TileMoved(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstUnused.TileMoved, lstSequence.TileMoved
        ' Both lists share this handler, so a tile moved within or between them marks the page for
        ' saving.
        m_bolChanged = True
    End Sub
    ''' <summary> Double click in the sequence list moves the selected tile away to lstUnused </summary>
    ''' <remarks> </remarks>
    Private Sub lstSequence_MouseDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles lstSequence.MouseDoubleClick
        Dim objTile As ShapeTile = DirectCast(lstSequence.Selected, ShapeTile)
        ' Selected is Nothing when no tile is selected.
        If objTile Is Nothing Then Exit Sub
        lstSequence.Remove(objTile)
        lstUnused.Add(objTile)
    End Sub
    ''' <summary> Double click in the unused list moves the selected tile to lstSequence </summary>
    ''' <remarks> </remarks>
    Private Sub lstUnused_MouseDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles lstUnused.MouseDoubleClick
        Dim objTile As ShapeTile = DirectCast(lstUnused.Selected, ShapeTile)
        If objTile Is Nothing Then Exit Sub
        lstUnused.Remove(objTile)
        lstSequence.Add(objTile)
    End Sub
End Class
