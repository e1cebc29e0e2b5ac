Imports System.IO
Imports System.Windows.Forms
Imports System.Drawing

''' <summary>
''' A menu link to any file. Splash documents open inside the application and other files open
''' in their associated program.
''' </summary>
Public Class StartUserFile
    Inherits StartItemUsingPaperBackground

    ' A start user file provides a link to any user file

    Private m_strFile As String
    Private m_bolPreviewFailed As Boolean = False
    Private m_strCustomText As String = "" ' Null string in this variable signifies no custom text
    ''' <summary>
    ''' A stored path exactly equal to this marker is treated as a file kept in the menu folder,
    ''' never as a real path.
    ''' </summary>
    Private Const InMenu As String = "InMenu" ' Special value for m_strFile which signifies that this user file should be stored within the user menu's folder

    ' Constructor
    Public Sub New(ByVal strFile As String, objParent As StartPage, Optional imgPreview As Image = Nothing)
        MyBase.New(objParent)
        ' An empty file name is stored as the InMenu marker.
        m_strFile = If(strFile = "", InMenu, strFile)
        If imgPreview Is Nothing Then
            m_imgCustom = Nothing
        Else
            m_imgCustom = New MemoryImage(imgPreview)
        End If
    End Sub

    ' Exposed values
    Public ReadOnly Property [File]() As String
        Get
            If m_strFile = InMenu Then
                ' The in-menu path is worked out on every read, so it follows wherever the
                ' item sits in the menu.
                Return AM.StartItemPath(Me)
            End If
            Return m_strFile
        End Get
    End Property
    Public ReadOnly Property IsInMenu() As Boolean
        Get
            Return (m_strFile = InMenu)
        End Get
    End Property

    Public Overrides Property Text() As String
        Get
            If m_strCustomText <> "" Then Return m_strCustomText
            ' Without custom text, "C:\Work\Sums.txt" shows as "Sums".
            Return IO.Path.GetFileNameWithoutExtension([File])
        End Get
        Set(ByVal value As String)
            m_strCustomText = value
        End Set
    End Property

    Public Overrides Function Start(ByRef objDocument As Document, ByVal frm As frmMenu) As Boolean
        Try
            ' A non-Splash file is handed to the shell, and objDocument is set to Nothing so
            ' the caller opens no worksheet.
            If IsSplash Then
                objDocument = Document.FromFile([File], True)
            Else
                AM.ShellOpen([File], frm)
                objDocument = Nothing ' Done - don't open any new worksheet
            End If

        Catch e As FileNotFoundException
            ' This Catch must stay before the general one, because the first matching Catch
            ' wins. A missing file reports its path, other failures report the exception
            ' message, and False means nothing was opened.
            MsgBox(Strings.Item("File_Missing").Replace("%0", [File]))
            Return False

        Catch ex As Exception
            LogSubError(ex)
            MsgBox(Strings.Item("File_Cannot_Load").Replace("%0", ex.Message))
            Return False

        End Try

        Return True
    End Function

    Public Overrides Function GetDocument() As Document
        ' Only Splash files can supply a document. For other files, Nothing is returned
        ' without a message.
        If Not IsSplash Then Return Nothing
        Try
            Return Document.FromFile([File], True)
        Catch e As FileNotFoundException
            MsgBox(Strings.Item("File_Missing").Replace("%0", [File]))
        Catch ex As Exception
            LogSubError(ex)
            MsgBox(Strings.Item("File_Cannot_Load").Replace("%0", ex.Message))
        End Try
        Return Nothing
    End Function

    Public Overrides Function GetContentDefaultImage(intSize As Integer) As System.Drawing.Image
        ' m_bolPreviewFailed stops a failed preview being retried on every paint. ChangeFile
        ' clears it.
        If m_imgCustom Is Nothing AndAlso Not m_bolPreviewFailed Then
            ' Attempt to load the appropriate image
            Try
                If IsSplash Then
                    m_imgCustom = New MemoryImage(Document.GetFilePreview([File]))
                Else
                    m_imgCustom = New MemoryImage(GetFileIcon([File]))
                End If
                ' A null result, such as from GetFileIcon after a failure, is replaced by the
                ' shared no-preview image.
                If m_imgCustom.IsNull Then
                    m_bolPreviewFailed = True
                    m_imgCustom = New MemoryImage(GetNoPreviewImage)
                End If

            Catch ex As Exception
                LogSubError(ex)
                m_bolPreviewFailed = True
                m_imgCustom = New MemoryImage(GetNoPreviewImage)

            End Try

        End If
        ' m_imgCustom may already be set by the constructor's preview, in which case no load
        ' is attempted.
        Return m_imgCustom.GetImage()
    End Function

#Region "Loading and Saving"

    ' For writing to a file
    Public Overrides Sub Save(ByVal writer As DataWriter)

        ' Write the start item's information
        MyBase.Save(writer)
        ' The raw value is written, so the InMenu marker is saved rather than a resolved path.
        ' The reading constructor expects this order.
        writer.Write(Me.m_strFile)
        writer.Write(Me.m_strCustomText)

    End Sub

    ' For restoring from a file
    Public Sub New(ByVal reader As DataReader, ByVal objParent As StartPage)
        MyBase.New(reader, objParent)
        m_strFile = reader.ReadString()
        m_strCustomText = reader.ReadString()
    End Sub

    Public Overrides ReadOnly Property Type() As Types
        Get
            Return Types.UserFile
        End Get
    End Property

#End Region

#Region "Importing and Exporting"

    Protected Overrides ReadOnly Property IsLandscape() As Boolean
        Get
            If GetContentImage(128) Is Nothing Then Return False
            ' Only a strictly wider image is landscape. A square image, or no image, gives
            ' portrait.
            Return m_imgCustom.Size.Width > m_imgCustom.Size.Height
        End Get
    End Property

    Public Overrides Sub ListExternalFiles(ByVal colExternal As System.Collections.Generic.Dictionary(Of String, String), ByVal colMenu As System.Collections.Generic.List(Of String))
        ' List user files with the external and menu file collections (depending on where they are stored)

        MyBase.ListExternalFiles(colExternal, colMenu)

        ' Files missing on disk are not listed at all.
        If Not System.IO.File.Exists([File]) Then Return
        ' Add this file to the list
        If IsInMenu Then
            ' In-menu files are listed under the parent page's path using the item text, with
            ' invalid path characters replaced by '-'.
            colMenu.Add(Me.Parent.Path & IO.Path.DirectorySeparatorChar & ReplaceCharacters(Text, IO.Path.GetInvalidPathChars, "-"c))
        Else
            Dim strFilename As String = IO.Path.GetFileName([File])
            ' Entries are keyed by bare file name. "A\x.txt" and "B\x.txt" both give "x.txt",
            ' so only the first is listed.
            If Not colExternal.ContainsKey(strFilename) Then colExternal.Add(strFilename, [File])
        End If
    End Sub

    Public Overrides Sub RemapExternalFiles(ByVal strFolder As String)
        ' Remap the user file to the given folder

        MyBase.RemapExternalFiles(strFolder)
        ' Only external files are remapped, and only by file name into strFolder.
        If IsInMenu Then Return ' Is already present in the menu folder structure

        ' Is stored externally and has been remapped
        Dim strNewFile As String = strFolder & IO.Path.DirectorySeparatorChar & IO.Path.GetFileName([File])
        If System.IO.File.Exists(strNewFile) Then
            Me.m_strFile = strNewFile
        Else
            ' If the remapped file is absent, the old path is kept and the miss is logged.
            AM.LogPermanent.WriteLine("Failed to remap user file on user import.  Expected: " & strNewFile)
        End If

    End Sub

#End Region

    Public ReadOnly Property IsSplash As Boolean
        ' Whether or not this file refers to an actual Splash document which should be loaded using Splash rather than an external application
        Get
            ' The extension alone decides this. The file's content is not checked.
            Return Document.IsSplashExtension(IO.Path.GetExtension([File]))
        End Get
    End Property
    Public Shared Function GetFileIcon(ByVal strFile As String) As Bitmap
        ' Load the icon for the provided file; Returns nothing upon failure
        Try
            ' ExtractAssociatedIcon throws for a missing file. That is caught, and Nothing is
            ' returned.
            Using icoFile As Icon = Icon.ExtractAssociatedIcon(strFile)
                Return icoFile.ToBitmap
            End Using
        Catch ex As Exception
            AM.Log.WriteLine("Could not load icon for user file: " & strFile)
            Return Nothing
        End Try
    End Function

    Public Sub ChangeFile(strNew As String)
        If m_strCustomText = "" Then m_strCustomText = Text ' Preserve text
        m_strFile = strNew
        ' Force refresh of image
        m_imgCustom = Nothing
        m_bolPreviewFailed = False
    End Sub

End Class
