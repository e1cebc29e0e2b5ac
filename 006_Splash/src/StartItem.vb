#Region " --- RevisionHistory --- "
' --- RevisionHistory ---
' 04Aug09   keep external references and run a special method to reorganise them so they properly refer to the new folder structure
#End Region

Imports System.IO
Imports System.Drawing.Drawing2D
Imports System.Drawing.Text

''' <summary>
''' Base of the items in the start page tree. Each item knows its Parent, how it is drawn (a
''' representation plus an optional custom image) and how it is saved, and ReadFrom picks the
''' concrete subclass from a leading type byte.
''' </summary>
Public MustInherit Class StartItem
    Implements IComparable(Of StartItem)

#Region " --- Definitions --- "

    Public Interface IAutomatic

        Sub EnsurePopulated()

    End Interface

#End Region

#Region " --- Properties --- "

    ''' <summary>
    ''' Nothing marks the top of the tree; FindUserRoot and Path stop climbing there.
    ''' </summary>
    Public Parent As StartPage

    Protected m_eRepresentation As Representations = Representations.Button_New
    ''' <summary>
    ''' Optional custom content image, saved and loaded with the item. When set, it is tried before
    ''' GetContentDefaultImage, and it shrinks the Folder text band.
    ''' </summary>
    Protected m_imgCustom As MemoryImage = Nothing

#End Region

#Region " --- Constructor and MustOverride methods --- "

    Protected Sub New(ByVal eRepresentation As Representations, ByVal objParent As StartPage)
        m_eRepresentation = eRepresentation
        Parent = objParent
    End Sub

    ''' <summary>
    ''' Climbs the Parent links and returns the first item that has no Parent, converted to
    ''' StartPage.
    ''' </summary>
    Public Function FindUserRoot() As StartPage
        If Parent Is Nothing Then
            Return Me
        End If

        Return Parent.FindUserRoot()
    End Function
    ''' <summary>
    ''' Builds the path from the root down. The root contributes an empty string, and each lower
    ''' level adds a separator plus its Text with any separators replaced by dashes; on Windows,
    ''' root &gt; "Maths" &gt; "A\B" gives "\Maths\A-B".
    ''' </summary>
    Public Function Path() As String
        If Parent Is Nothing Then
            Return ""
        End If

        Return Parent.Path() & IO.Path.DirectorySeparatorChar &
            Text.Replace(IO.Path.DirectorySeparatorChar, "-"c)
    End Function

    ''' <summary>
    ''' ByRef lets an implementation hand a different Document back to the caller.
    ''' </summary>
    Public MustOverride Function Start(ByRef objDocument As Document, ByVal frm As frmMenu) As Boolean

    Public MustOverride Property Text() As String

#End Region

#Region " --- Representation, overlay and opacity --- "

    Public Overridable Property Representation() As Representations
        Get
            Return m_eRepresentation
        End Get
        Set(ByVal eRep As Representations)
            m_eRepresentation = eRep
        End Set
    End Property

    ''' <summary>
    ''' The text band is given as fractions of the outer rectangle, rounded to Integer. For a Box
    ''' item in (0, 0, 200, 100) the result is (15, 40, 120, 33).
    ''' </summary>
    Public Overridable Function TextArea(ByVal rctOuter As Rectangle) As Rectangle
        Select Case Representation
            Case StartItem.Representations.Folder
                ' A Folder with a custom image keeps only a thin band from 25% to 40% of the
                ' height, which leaves clear the content area that ContentImageArea starts at 40%.
                If m_imgCustom IsNot Nothing Then
                    Return New Rectangle(rctOuter.X + rctOuter.Width * 0.17,
                        rctOuter.Y + rctOuter.Height * 0.25,
                        rctOuter.Width * 0.67,
                        rctOuter.Height * 0.15)
                Else
                    Return New Rectangle(rctOuter.X + rctOuter.Width * 0.17,
                        rctOuter.Y + rctOuter.Height * 0.25,
                        rctOuter.Width * 0.67,
                        rctOuter.Height * 0.5)
                End If

            Case StartItem.Representations.Box
                Return New Rectangle(rctOuter.X + rctOuter.Width * 0.075,
                    rctOuter.Y + rctOuter.Height * 0.4,
                    rctOuter.Width * 0.6,
                    rctOuter.Height * 0.33)

            Case StartItem.Representations.NotePad, StartItem.Representations.NotePadBlue, StartItem.Representations.NotePadGreen
                Return New Rectangle(rctOuter.X + rctOuter.Width * 0.285,
                                    rctOuter.Y + rctOuter.Height * 0.155,
                                    rctOuter.Width * 0.47,
                                    rctOuter.Height * 0.31)

            Case Else
                Return New Rectangle(rctOuter.X + rctOuter.Width * 0.1,
                                    rctOuter.Y + rctOuter.Height * 0.64,
                                    rctOuter.Width * 0.8,
                                    rctOuter.Height * 0.27)
        End Select

    End Function
    Public Overridable ReadOnly Property OpenText() As String
        Get
            Return Text
        End Get
    End Property

    Public Enum ImageStates
        Standard
        Hover
        Selected
    End Enum
    ''' <summary>
    ''' Builds a resource name from Representation plus a state suffix. For example, a Folder in the
    ''' Hover state loads "FolderClosedHover_256".
    ''' </summary>
    Public Overridable Function GetBackImage(ByVal eState As ImageStates, ByVal intSize As Integer) As Image
        Dim strEnding As String

        Select Case Representation
            Case StartItem.Representations.NotePad
                strEnding = "NotePad"
            Case StartItem.Representations.NotePadBlue
                strEnding = "NotePadBlue"
            Case StartItem.Representations.NotePadGreen
                strEnding = "NotePadGreen"

            Case StartItem.Representations.Folder
                strEnding = "FolderClosed"

            Case StartItem.Representations.Box
                strEnding = "Box"

            Case StartItem.Representations.Button_New
                strEnding = "RoundButton"

            ' Paper, Button_Old and Invalid reach this branch; the problem is logged and the
            ' NotePad artwork is used instead.
            Case Else
                LogSubError("Unexpected StartPage representation: " & Representation.ToString(), _
                    False, False)
                strEnding = "NotePad"
        End Select

        Select Case eState
            Case ImageStates.Hover
                Return CType(RM.GetObject(strEnding & "Hover_256"), Image)
            Case ImageStates.Selected
                ' Blue and green notepads share the plain NotePad selection image.
                If Representation = Representations.NotePadBlue OrElse Representation = Representations.NotePadGreen Then
                    strEnding = "NotePad"
                End If
                Return CType(RM.GetObject(strEnding & "Select_256"), Image)
            Case Else
                Return CType(RM.GetObject(strEnding & "_256"), Image)
        End Select

    End Function
    Public Overridable Function GetOverlayImage(ByVal eState As ImageStates, ByVal intSize As Integer) As Image
        Return Nothing
    End Function

    ''' <summary>
    ''' A custom image whose GetImage throws is logged, and the code falls through to
    ''' GetContentDefaultImage, as it does when there is no custom image.
    ''' </summary>
    Public Function GetContentImage(ByVal intSize As Integer) As Image
        If m_imgCustom IsNot Nothing Then
            Try
                Return m_imgCustom.GetImage
            Catch ex As Exception
                LogSubError(ex, False, False, False)
            End Try
        End If

        Return GetContentDefaultImage(intSize)
    End Function
    Public Overridable Function GetContentDefaultImage(ByVal intSize As Integer) As Image
        Return Nothing
    End Function

    ''' <summary>
    ''' Returns three points (top-left, top-right and bottom-left), the destination form that
    ''' Graphics.DrawImage takes for a parallelogram. It reads the field, so overriding the
    ''' Representation property does not change the result.
    ''' </summary>
    Public Overridable Function ContentImageArea(ByVal rctOuter As Rectangle) As Point()
        Select Case m_eRepresentation
            Case StartItem.Representations.NotePad, Representations.NotePadBlue, Representations.NotePadGreen
                Return GetImageParallelogramFromRectangle(rctOuter.X + rctOuter.Width * 0.285,
                                                          rctOuter.Y + rctOuter.Height * 0.5,
                                                          rctOuter.Width * 0.47,
                                                          rctOuter.Height * 0.4)

            Case StartItem.Representations.Box
                ' The Box uses a skewed parallelogram whose top edge climbs from (0.73, 0.42) to
                ' (0.955, 0.29) of the outer size.
                Return New Point() {New Point(rctOuter.X + rctOuter.Width * 0.73,
                                              rctOuter.Y + rctOuter.Height * 0.42),
                                    New Point(rctOuter.X + rctOuter.Width * 0.955,
                                              rctOuter.Y + rctOuter.Height * 0.29),
                                    New Point(rctOuter.X + rctOuter.Width * 0.73,
                                              rctOuter.Y + rctOuter.Height * 0.77)}
            Case StartItem.Representations.Folder
                Return GetImageParallelogramFromRectangle(rctOuter.X + rctOuter.Width * 0.17,
                                                          rctOuter.Y + rctOuter.Height * 0.4,
                                                          rctOuter.Width * 0.67,
                                                          rctOuter.Height * 0.35)

            Case Else
                Return GetImageParallelogramFromRectangle(rctOuter.X + rctOuter.Width * 0.1,
                                                          rctOuter.Y + rctOuter.Height * 0.1,
                                                          rctOuter.Width * 0.8,
                                                          rctOuter.Height * 0.59)

        End Select

    End Function

    ''' <summary>
    ''' Fits the area to the aspect ratio of the content image via CalcDestRect. For Paper the saved
    ''' original top is put back, so the image hangs from the top of the area.
    ''' </summary>
    Protected Function GetImageParallelogramFromRectangle(ByVal rct As Rectangle) As Point()
        ' get existing image
        Dim img As Image = GetContentImage(rct.Width)
        If img IsNot Nothing Then
            Dim rctOriginal As Rectangle = New Rectangle(rct.X, rct.Y, rct.Width, rct.Height)
            CalcDestRect(img.Width, img.Height, rct, 1)

            If m_eRepresentation = StartItem.Representations.Paper Then ' keep top same
                rct.Y = rctOriginal.Y
            End If
        End If

        Return New Point() {New Point(rct.X, rct.Y),
                            New Point(rct.Right, rct.Y),
                            New Point(rct.X, rct.Bottom)}
    End Function
    ''' <summary>
    ''' Same as the Rectangle overload, except that Paper keeps the original top only when the image
    ''' is taller than half the requested height; for example, a 60 pixel image in an area 100 high
    ''' keeps it.
    ''' </summary>
    Protected Function GetImageParallelogramFromRectangle(ByVal X As Integer, ByVal Y As Integer, ByVal Width As Integer, ByVal Height As Integer) As Point()

        Dim rctOuter As New Rectangle(X, Y, Width, Height)

        ' get existing image
        Dim img As Image = GetContentImage(rctOuter.Width)
        If img IsNot Nothing Then
            Dim rctOriginal As New Rectangle(rctOuter.X, rctOuter.Y, rctOuter.Width, rctOuter.Height)
            CalcDestRect(img.Width, img.Height, rctOuter, 1)

            ' if range is tall then keep top same
            If m_eRepresentation = StartItem.Representations.Paper _
                And img.Height > Height / 2 Then
                rctOuter.Y = rctOriginal.Y
            End If
        End If

        Return New Point() {New Point(rctOuter.X, rctOuter.Y),
                            New Point(rctOuter.Right, rctOuter.Y),
                            New Point(rctOuter.X, rctOuter.Bottom)}

    End Function

    Public Overridable ReadOnly Property HoverSelectionEqual() As Boolean
        Get
            Return True
        End Get
    End Property

#End Region

#Region " --- Document manipulation --- "

    Public Overridable Function GetDocument() As Document
        Return Nothing
    End Function

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Allows the subitem to paint itself without inheriting the default style
    ''' used by most start items
    ''' </summary>
    ''' <param name="gr">Graphics object to draw on</param>
    ''' <param name="rctDrawWithin">Bounds to draw the item within</param>
    ''' <param name="intAlpha">Alpha transparency to draw with (0-255)</param>
    ''' <remarks>Incremental alpha levels required when drawing overlapping stuff, e.g. search highlighting</remarks>
    ''' -----------------------------------------------------------------------------
    Public Overridable Sub CustomPaint(ByVal gr As System.Drawing.Graphics, _
                                       ByVal rctDrawWithin As System.Drawing.Rectangle, _
                                       ByVal intAlpha As Integer)
    End Sub

#End Region

#Region " --- IComparable --- "

    ''' <summary>
    ''' StartPage items sort before all other items; otherwise, including two StartPages, the order
    ''' comes from String.CompareTo on Text, which is culture-sensitive.
    ''' </summary>
    Public Function CompareTo(ByVal other As StartItem) As Integer Implements System.IComparable(Of StartItem).CompareTo

        ' Start pages go first
        If TypeOf Me Is StartPage AndAlso Not TypeOf other Is StartPage Then
            Return -1
        ElseIf Not TypeOf Me Is StartPage AndAlso TypeOf other Is StartPage Then
            Return 1
        End If

        ' else, compare by String
        Return Text.CompareTo(other.Text)

    End Function

#End Region

#Region " --- External files --- "

    Public Overridable ReadOnly Property IsLicensed() As Boolean
        Get
            Return True
        End Get
    End Property
    ''' <summary>
    ''' The default adds nothing to either collection.
    ''' </summary>
    Public Overridable Sub ListExternalFiles(ByVal colExternal As Generic.Dictionary(Of String, String), _
                                             ByVal colMenu As Generic.List(Of String))
    End Sub
    Public Overridable Sub RemapExternalFiles(ByVal strFolder As String)
    End Sub

#End Region

#Region " --- Load and save --- "

    ''' <summary>
    ''' Writes the type byte first, which ReadFrom consumes to choose the subclass. The
    ''' representation and the optional image follow, and the reader constructor reads them back in
    ''' the same order.
    ''' </summary>
    Public Overridable Sub Save(ByVal writer As DataWriter)
        writer.WriteByte(Me.Type)

        ' representation
        writer.WriteByte(m_eRepresentation)

        ' custom image
        writer.WriteOptionalMemoryImage(m_imgCustom)
    End Sub

    ''' <summary>
    ''' Null yields Nothing rather than an item; Dummy and any unknown byte throw
    ''' InvalidDataException.
    ''' </summary>
    Public Shared Function ReadFrom(ByVal reader As DataReader, ByVal objParent As StartPage) As StartItem
        Dim eType As Types = reader.ReadByte()
        Select Case eType
            Case Types.Resource
                Return New StartResource(reader, objParent)
            Case Types.UserFile
                Return New StartUserFile(reader, objParent)
            Case Types.Root
                Return New StartRoot(reader, objParent)
            Case Types.ResourceFolder
                Return New StartResourceFolder(reader, objParent)
            Case Types.Activity
                Return New StartActivity(reader, objParent)
            Case Types.CustomFolder
                Return New StartCustomFolder(reader, objParent)
            Case Types.UserFolder
                Return New StartUserFolder(reader, objParent)

            Case Types.Null
                Return Nothing

            Case Else
                Throw New InvalidDataException("Unexpected StartItem type: " & eType.ToString)
        End Select

    End Function
    ''' <summary>
    ''' Does not read the type byte, because ReadFrom has already consumed it.
    ''' </summary>
    Protected Sub New(ByVal reader As DataReader, ByVal objParent As StartPage)

        Parent = objParent

        m_eRepresentation = reader.ReadByte
        ' Files holding Button_Old are upgraded on load, so the item is later saved as Button_New.
        If m_eRepresentation = Representations.Button_Old Then m_eRepresentation = Representations.Button_New

        m_imgCustom = reader.ReadOptionalMemoryImage()
    End Sub

#End Region

#Region " --- Types and representations --- "

    ''' <summary>
    ''' These values are stored in files as bytes, so existing numbers must not change.
    ''' </summary>
    Public Enum Types As Byte
        Null = 0
        Root = 1
        Resource = 2
        ResourceFolder = 3
        UserFile = 4
        Activity = 5
        CustomFolder = 6
        Dummy = 7

        UserFolder = 8
    End Enum
    ''' <summary>
    ''' Stored in files as a byte; Button_Old is replaced by Button_New when an item is loaded.
    ''' </summary>
    Public Enum Representations As Byte
        NotePad = 0
        Folder = 1
        Box = 2
        NotePadBlue = 3
        NotePadGreen = 4
        Button_New = 5

        Button_Old = 253
        Paper = 254
        Invalid = 255
    End Enum

    ''' <summary>
    ''' Save writes it first, and ReadFrom matches it to pick the subclass.
    ''' </summary>
    Public MustOverride ReadOnly Property Type() As Types
#End Region

End Class
