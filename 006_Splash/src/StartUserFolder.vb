Imports System.IO
''' <summary>
''' A menu page filled from a folder on disk, with subfolders becoming nested pages.
''' </summary>
Public Class StartUserFolder
    ' A custom start folder created by the user

    Inherits StartPage
    Implements StartItem.IAutomatic

    ' Constructor
    Public Sub New(ByVal strFolder As String, bolAllFiles As Boolean, ByVal objParent As StartPage)
        ' New folders start in automatic mode with no custom text.
        MyBase.New(Representations.Folder, objParent)
        m_strText = ""
        Folder = strFolder
        m_bolAuto = True
        m_bolAllFiles = bolAllFiles
    End Sub

    ' Exposed values
    Public Const MAXIMUMENTRIES As Integer = 50 ' For automatic file listings - will be raised in future versions as performance improves with Lazy Loading

    ' Public variables
    Public ReadOnly Folder As String

    ' Custom content types
    Private m_bolAuto As Boolean = True
    ''' <summary>
    ''' When False, only Splash documents are listed. Subfolders are always listed, and the flag
    ''' is passed down to them.
    ''' </summary>
    Private m_bolAllFiles As Boolean

    Public Overrides Property Auto() As Boolean
        Get
            Return m_bolAuto
        End Get
        Set(ByVal value As Boolean)
            m_bolAuto = value
        End Set
    End Property

#Region "Loading and Saving"

    Public Overrides ReadOnly Property Type() As Types
        Get
            Return Types.UserFolder
        End Get
    End Property

    ' For writing to a file
    Public Overrides Sub Save(ByVal writer As DataWriter)

        MyBase.Save(writer)
        ' The reading constructor expects this order: text, auto flag, all-files flag, folder.
        writer.Write(Me.m_strText)
        writer.Write(Me.m_bolAuto)
        writer.Write(Me.m_bolAllFiles)
        writer.Write(Me.Folder)
    End Sub

    ' For restoring from a file
    Public Sub New(ByVal reader As DataReader, ByVal objParent As StartPage)
        MyBase.New(reader, objParent)
        m_strText = reader.ReadString()
        m_bolAuto = reader.ReadBoolean()
        m_bolAllFiles = reader.ReadBoolean()
        Me.Folder = reader.ReadString()
    End Sub

#End Region

    Public Sub EnsurePopulated() Implements StartItem.IAutomatic.EnsurePopulated
        ' Clear everything out if we are in automatic mode
        If m_bolAuto Then
            ' Automatic mode rebuilds from disk on every call, so manually added items are
            ' discarded.
            If Items.Count > 0 Then Items.Clear()
            Try
                ' Add each folder
                For Each strFolder As String In System.IO.Directory.GetDirectories(Folder)
                    ' Folders come first and count toward the cap. A folder with 50 subfolders
                    ' lists no files.
                    Dim objGroup As New StartUserFolder(strFolder, m_bolAllFiles, Me)
                    Items.Add(objGroup)
                    If Items.Count >= MAXIMUMENTRIES Then Return
                Next strFolder

                ' Add each file
                For Each strFile As String In System.IO.Directory.GetFiles(Folder)
                    If (m_bolAllFiles OrElse Document.IsSplashExtension(IO.Path.GetExtension(strFile))) Then
                        Dim objFile As New StartUserFile(strFile, Me)
                        Items.Add(objFile)
                        If Items.Count >= MAXIMUMENTRIES Then Return
                    End If
                Next strFile

            Catch ex As Exception
                ' An unreadable folder is logged, and whatever was added before the failure
                ' stays.
                LogSubError(ex)
            End Try
        End If
    End Sub

    Public Overrides Property Text() As String
        Get
            If m_strText <> "" Then Return m_strText
            ' This strips anything after a dot, so "C:\Class\Year.5" shows as "Year".
            Return IO.Path.GetFileNameWithoutExtension(Folder)
        End Get
        Set(ByVal value As String)
            m_strText = value
        End Set
    End Property

    ''' <summary>
    ''' Start repopulates so the listing is current every time the folder is opened.
    ''' </summary>
    Public Overrides Function Start(ByRef objDocument As Document, ByVal frm As frmMenu) As Boolean
        ' Ensure that the files are loaded before attempting to display them (ensuring completely up-to-date file listing)
        EnsurePopulated()
        Return MyBase.Start(objDocument, frm)
    End Function
End Class
