''' <summary>
''' Serves as the abstract base for start-menu entries that hold other entries in Items, forming a
''' tree. The reading constructor and Save use the same order: base item data, then the Auto flag,
''' then, only when Auto is False, a child count followed by each child through ReadFrom. Pages with
''' Auto True store no children, so those children must be rebuilt after loading. Start skips
''' straight into the only child when a page in user mode holds exactly one child page; otherwise it
''' asks the form to display this page. ListExternalFiles, RemapExternalFiles and Iterate all
''' recurse depth-first through Items.
''' </summary>
Public MustInherit Class StartPage
  Inherits StartItem
  Public Items As New List(Of StartItem)
  Protected m_strText As String = "?"

  Public MustOverride Property Auto() As Boolean

  Protected Sub New(ByVal eRepresentation As Representations, ByVal objParent As StartPage)
    MyBase.New(eRepresentation, objParent)
  End Sub

  Public Sub New(ByVal reader As DataReader, ByVal objParent As StartPage)
    MyBase.New(reader, objParent)

    Auto = reader.ReadBoolean
    If Not Auto Then
      Dim numItems As Integer = reader.ReadInt32 - 1
      For i As Integer = 0 To numItems
        Items.Add(ReadFrom(reader, Me))
      Next
    End If
  End Sub

  Public Overrides Sub Save(ByVal writer As DataWriter)
    MyBase.Save(writer)

    writer.Write(Auto)
    If Not Auto Then
      writer.Write(Items.Count)
      For Each StartItem In Items
        StartItem.Save(writer)
      Next
    End If
  End Sub

  Public Overrides Property Text() As String
    Get
      Return m_strText
    End Get
    Set(ByVal value As String)
      m_strText = value
    End Set
  End Property

  Public Overridable Function GetOpenImage() As Image
    Select Case Representation
      Case Representations.Folder, Representations.NotePad, Representations.Box, Representations.NotePadBlue, Representations.NotePadGreen
        Return DirectCast(GUIUtilities.RM.GetObject(Representation.ToString & "Open_256"), Image)
      Case Representations.Button_New
        Return My.Resources.AM.logo200
      Case Else
        Return Nothing
    End Select
  End Function

  Public Overrides Function Start(ByRef objDocument As Document, ByVal frm As frmMenu) As Boolean
    If AM.User = Users.User AndAlso Items.Count = 1 AndAlso TypeOf Items(0) Is StartPage Then
      Return Items(0).Start(objDocument, frm)
    Else
      frm.DisplayPage(Me)
      Return False
    End If
  End Function

  Public Sub ChangeImage(ByVal strFilename As String)
    If strFilename = "" Then
      m_imgCustom = Nothing
    Else
      Try
        m_imgCustom = New MemoryImage(strFilename)
      Catch ex As Exception
        LogSubError(ex)
        m_imgCustom = Nothing
      End Try
    End If
  End Sub

  Overrides Sub ListExternalFiles(ByVal colExternal As Dictionary(Of String, String), ByVal colMenu As List(Of String))
    MyBase.ListExternalFiles(colExternal, colMenu)
    For Each StartItem In Items
      StartItem.ListExternalFiles(colExternal, colMenu)
    Next
  End Sub

  Overrides Sub RemapExternalFiles(ByVal strFolder As String)
    MyBase.RemapExternalFiles(strFolder)
    For Each StartItem In Items
      StartItem.RemapExternalFiles(strFolder)
    Next
  End Sub

  Public Sub Iterate(ByVal fn As Action(Of StartItem))
    For Each StartItem In Items
      fn(StartItem)
      If TypeOf StartItem Is StartPage Then
        DirectCast(StartItem, StartPage).Iterate(fn)
      End If
    Next
  End Sub
End Class
