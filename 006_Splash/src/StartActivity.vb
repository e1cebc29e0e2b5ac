Public Class StartActivity
    Inherits StartItem

    ' A start activity provides a link to a single activity as configured by the teacher

    ' Constructor
    Public Sub New(ByVal idActivity As System.Guid, ByVal objParent As StartPage)
        ' Activity items are drawn from a background image only, with no paper backing.
        MyBase.New(Representations.Button_New, objParent)
        ActivityID = idActivity
    End Sub

    ' Exposed values
    Public ActivityID As System.Guid


#Region "Text for End Users"

    Private m_strText As String = "" ' Base class handles everything if this is unset
    Public Overrides Property Text() As String
        Get
            ' An empty custom text means the activity's own text is shown, so setting ""
            ' reverts to it.
            If m_strText <> "" Then Return m_strText
            Return Activities.GetActivityText(ActivityID, True, True)
        End Get
        Set(ByVal value As String)
            m_strText = value
        End Set
    End Property

#End Region

    ''' <summary>
    ''' An empty file name clears the custom image. A load failure is logged and also clears it
    ''' rather than throwing.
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

    Public Overrides ReadOnly Property HoverSelectionEqual() As Boolean
        Get
            Return False
        End Get
    End Property

    ''' <summary>
    ''' Nothing is opened here. The caller's document is filled in, so objDocument must already
    ''' exist.
    ''' </summary>
    Public Overrides Function Start(ByRef objDocument As Document, ByVal frm As frmMenu) As Boolean

        ' Activities are handled differently from other StartItems because they are true DocumentFunctions (logic objects)
        ' Therefore, we don't start anything from here; we just return a document which should then be opened

        objDocument.ActivityID = ActivityID
        objDocument.SetDefaultGridAndSnapFromActivity()

        Return True

    End Function

    ''' <summary>
    ''' The icon is always requested at 128, whatever intSize is.
    ''' </summary>
    Public Overrides Function GetContentDefaultImage(intSize As Integer) As System.Drawing.Image
        ' Activities' images are calculated automatically (and dynamically)
        Return Activities.GetActivityIcon(128, ActivityID)
    End Function

    Public Overrides ReadOnly Property IsLicensed() As Boolean
        Get
            Return Activities.ActivityLicensed(ActivityID)
        End Get
    End Property

#Region "Loading and Saving"

    ' For restoring from a file
    Public Sub New(ByVal reader As DataReader, ByVal objParent As StartPage)
        ' Fields are read in the order Save writes them: base data, activity ID, custom text.
        MyBase.New(reader, objParent)
        ActivityID = reader.ReadGuid()
        m_strText = reader.ReadString()
    End Sub

    ' For writing to a file
    Public Overrides Sub Save(ByVal writer As DataWriter)
        MyBase.Save(writer)
        writer.Write(ActivityID)
        ' The raw custom text is written, so "" survives a reload and still means the
        ' activity's own text.
        writer.Write(m_strText)
    End Sub

    Public Overrides ReadOnly Property Type() As Types
        Get
            Return Types.Activity
        End Get
    End Property

#End Region

End Class
