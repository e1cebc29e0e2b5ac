Imports System.IO

''' <summary>
''' Links to a worksheet index. A user's own saved copy, the shadow file, takes priority over
''' the shared worksheet.
''' </summary>
Public Class StartResource
    Inherits StartItemUsingPaperBackground

    ' A start resource provides a link to a resources available to the user (e.g. a worksheet)

    ' Constructor
    Public Sub New(ByVal objIndex As WorksheetIndex, ByVal objParent As StartPage)
        MyBase.New(objParent)
        ' ID and ListID are copied so they can be saved and matched on reload even if the
        ' index is later missing.
        ID = objIndex.ID
        ListID = objIndex.FromList.ID
        Index = objIndex
        ' "Maths\Fractions.ext" gives the name "Fractions".
        Name = IO.Path.GetFileNameWithoutExtension(Index.RelativeFilename)
    End Sub

    ' Exposed values
    Public ID As System.Guid
    Public ListID As System.Guid
    ''' <summary>
    ''' WithEvents keeps ShadowFileChanged wired. Assigning a new index moves the handler to it.
    ''' </summary>
    Public WithEvents Index As WorksheetIndex
    Public Name As String


    Public Overrides Property Text() As String
        Get
            Return Name
        End Get
        Set(ByVal value As String)
            Name = value
        End Set
    End Property

    ' Extended version generates the image for the requested file as a memory image and stores it in the base class's field
    Public Overrides Function GetContentDefaultImage(intSize As Integer) As System.Drawing.Image
        ' A worksheet missing after reload shows the Missing image.
        If Index Is Nothing Then Return My.Resources.AM.Missing_128

        CheckForShadowFile()
        ' The user's saved copy supplies the preview. If reading it fails, the shared index
        ' preview is used instead.
        If m_bolShadowFile Then
            Dim strShadowFile As String = AM.CurrentUserShadowWorksheetFile(Index.ID)
            Try
                Dim imgPreview As Image = Document.GetFilePreview(strShadowFile)
                m_imgCustom = New MemoryImage(imgPreview)
                Return imgPreview
            Catch ex As Exception
                LogSubError(ex)
            End Try
        End If


        If Index.Preview Is Nothing Then
            Return GetNoPreviewImage()
        Else
            Return Index.Preview
        End If
    End Function

    Public Overrides Function GetDocument() As Document
        ' The item opens if its list is available or the current user has a saved copy on
        ' disk.
        If Index Is Nothing OrElse (Not Index.Available AndAlso Not File.Exists(AM.CurrentUserShadowWorksheetFile(Index.ID))) Then
            MsgBox(Strings.Item("Intro_Resource_Not_Available"))
            Return Nothing
        End If

        ' Check for shadow file first
        Dim strShadowFile As String = AM.CurrentUserShadowWorksheetFile(Index.ID)
        ' The saved copy wins over the shared worksheet.
        If File.Exists(strShadowFile) Then
            Return Document.FromFile(strShadowFile, False) ' From User Configuration
        Else
            Return Document.FromWorksheetIndex(Index)
        End If

    End Function

    Public Overrides Function Start(ByRef objDocument As Document, ByVal frm As frmMenu) As Boolean

        If Index Is Nothing OrElse (Not Index.Available AndAlso Not File.Exists(AM.CurrentUserShadowWorksheetFile(Index.ID))) Then
            ' Check for shadow file on disk as well as the User Configuration before vetoing open
            MsgBox(Strings.Item("Intro_Resource_Not_Available"))
            Return False
        End If

        ' Load the worksheet
        If AM.User = Users.Teacher Then
            ' Display a worksheet-editing form
            Dim eResult As frmTeacherWorksheet.Results = frmTeacherWorksheet.Display(Me, frm)
            ' Teachers get the editing form. Every branch returns, so only other users reach
            ' the shadow-file code below.
            Select Case eResult
                Case frmTeacherWorksheet.Results.Cancel
                    ' Don't do anything
                    Return False

                Case frmTeacherWorksheet.Results.TryWorksheet
                    ' Open the worksheet and change to student view
                    objDocument = Document.FromWorksheetIndex(Index)
                    ' Trying a worksheet switches to student view. Modify keeps teacher view.
                    AM.User = Users.User
                    Return True

                Case frmTeacherWorksheet.Results.Modify
                    ' Open the worksheet
                    objDocument = Document.FromWorksheetIndex(Index)
                    AM.User = Users.Teacher
                    Return True

                Case Else ' Set as shortcut
                    ' Any result outside the named values is taken as a user index. With 3
                    ' usernames, only 0, 1 and 2 are accepted.
                    If Not (0 <= CType(eResult, Integer)) OrElse Not (CType(eResult, Integer) < AM.Usernames.Count) Then
                        LogSubError("StartResource.Start, use index out of bounds")
                        Return False
                    End If

                    frm.AddItemToUser(CType(eResult, Integer), Me)
                    Return False ' Don't reload the menu after saving as this method is inherently re-entrant upon completing its task

            End Select
        End If

        Dim strShadowFile As String = AM.CurrentUserShadowWorksheetFile(Index.ID)
        If File.Exists(strShadowFile) Then
            objDocument = Document.FromFile(strShadowFile, False) ' From User Configuration
        Else
            objDocument = Document.FromWorksheetIndex(Index)
        End If

        ' False if the document could not be built.
        Return (objDocument IsNot Nothing)

    End Function

    Public ReadOnly Property Available As Boolean
        Get
            If Index Is Nothing Then
                Return False ' Index not found
            Else
                ' This reflects the list only. Start and GetDocument also accept a saved copy
                ' when the list is unavailable.
                Return Index.FromList.Available
            End If

        End Get
    End Property

#Region "Shadow Files"

    ''' <summary>
    ''' Nothing means not yet checked. ShadowFileChanged resets it to Nothing.
    ''' </summary>
    Private m_bolShadowFile As Boolean? = Nothing
    ''' <summary>
    ''' Requires Index to be non-null.
    ''' </summary>
    Private Sub CheckForShadowFile()
        If m_bolShadowFile Is Nothing Then
            Dim strShadowFile As String = AM.CurrentUserShadowWorksheetFile(Index.ID)
            m_bolShadowFile = File.Exists(strShadowFile)
        End If
    End Sub

#End Region

#Region "Loading and Saving"

    Public Overrides ReadOnly Property Type() As Types
        Get
            Return Types.Resource
        End Get
    End Property

    ' For writing to a file
    Public Overrides Sub Save(ByVal writer As DataWriter)

        ' Write base class start item information
        MyBase.Save(writer)
        ' The reading constructor expects this order: base data, ID, ListID, Name.
        writer.Write(Me.ID)
        writer.Write(Me.ListID)
        writer.Write(Me.Name)

    End Sub

    ' For restoring from a file
    Public Sub New(ByVal reader As DataReader, ByVal objParent As StartPage)

        MyBase.New(reader, objParent)
        ID = reader.ReadGuid()
        ListID = reader.ReadGuid()
        Name = reader.ReadString()
        ' An unknown ID leaves Index as Nothing. ListID and Name are still kept, so saving
        ' writes them back unchanged.
        If AM.CombinedResources.Worksheets.ContainsKey(ID) Then
            Me.Index = AM.CombinedResources.Worksheets(ID)
        Else
            Me.Index = Nothing
        End If
    End Sub

#End Region

#Region "Importing and Exporting"

    Protected Overrides ReadOnly Property IsLandscape() As Boolean
        Get
            ' Only a strictly wider preview is landscape. A missing index or preview gives
            ' portrait.
            Return (Index IsNot Nothing AndAlso Index.Preview IsNot Nothing AndAlso Index.Preview.Width > Index.Preview.Height)
        End Get
    End Property

#End Region

#Region "Custom Painting"

    Public Overrides Sub CustomPaint(ByVal gr As System.Drawing.Graphics, ByVal rctDrawWithin As System.Drawing.Rectangle, ByVal intAlpha As Integer)

        ' Always call the base class first to paint the background, border and image (consistency)
        MyBase.CustomPaint(gr, rctDrawWithin, intAlpha)

        ' Now draw the shadow file indicator if present for the user
        If Index Is Nothing OrElse Not AM.User = Users.User Then Return ' Only display visual for standard user
        ' The indicator is drawn only for standard users who have a saved copy.
        CheckForShadowFile()
        If Not m_bolShadowFile Then Return

        ' Attempt to draw the user's shortcut image
        Dim rctImage As New Rectangle(Geometry.Centre(rctDrawWithin).X, Geometry.Centre(rctDrawWithin).Y, rctDrawWithin.Width \ 2, rctDrawWithin.Height \ 2)
        ' The picture goes in the bottom-right quarter. For a 200x200 item at 0,0 that is
        ' 100,100,100,100.
        Try
            Dim imgShortcut As Image = AM.Userconfigs(AM.UserIndex).GetPicture(False)
            GUIUtilities.CalcDestRect(imgShortcut.Size, rctImage)
            gr.DrawImage(imgShortcut, rctImage)
        Catch ex As Exception
            LogSubError(ex)
            ' Suppress error and don't display the shortcut image
        End Try

    End Sub

#End Region

    ''' <summary>
    ''' Clears both caches so the next paint re-checks the disk and reloads the preview.
    ''' </summary>
    Public Sub ShadowFileChanged() Handles Index.ShadowFileChanged
        ' Ensure that the shadow file presence check is repeated for this indd
        m_bolShadowFile = Nothing
        ' Remove the cached version of the shortcut image
        m_imgCustom = Nothing
    End Sub

    Public ReadOnly Property HasShadowFile As Boolean
        Get
            CheckForShadowFile()
            Return m_bolShadowFile
        End Get
    End Property
End Class
