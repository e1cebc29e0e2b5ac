' Places a picture from a stamp library as a shape, sizing it and following the cursor until a
' drag completes it. Shared state has three parts: a folder map built once from the user and
' internal Stamps folders, the selected MemoryImage, and that image's copy added to the current
' document. Callers list FolderNames, load a folder's pictures with GetImages and pick one with
' SetImage. Start then takes CurrentImage, Float recentres the shape on each move, and Complete or
' Choose finishes it. Increment and Decrement resize it while it floats.
Imports w = Splash.Shape

Public Class Stamp : Inherits ImportedImage


    ''' <summary>
    ''' Set only by Complete and CompleteRetrospective, and read by Flags to add
    ''' AlwaysResetToolAfterCreation.
    ''' </summary>
    Private m_bolMustResetTool As Boolean ' if we dragged it, reset tool after creation

    ''' <summary>
    ''' Start sets this to 1 on each use, and Float passes it to SetDefaultSize.
    ''' </summary>
    Private Shared g_sngRatio As Single = 1 ' picture width:height ratio
    Private Shared g_aFolders As Dictionary(Of String, String) ' key=fname relative to internal/shared folder, data=folder or "##"+list file name
    Public Shared CurrentFolder As String = "" ' name of last folder selected
    ''' <summary>
    ''' The current document's copy of g_objMemoryImage, kept until DocumentChanged clears it.
    ''' </summary>
    Private Shared g_objCurrentSharedImage As SharedImage = Nothing ' last item selected
    Private Shared g_objMemoryImage As MemoryImage = Nothing
    Public Overrides ReadOnly Property Shape() As w.Shapes
        Get
            Return w.Shapes.Stamp
        End Get
    End Property

    Public Overrides ReadOnly Property Allows() As w.AllowedActions
        Get
            ' Not binds tighter than And, and And tighter than Or, so ResetBounds is removed from
            ' the base actions and Typing is added.
            Return MyBase.Allows And Not AllowedActions.ResetBounds Or AllowedActions.Typing
        End Get
    End Property
    Public Overrides ReadOnly Property Flags As w.GeneralFlags
        Get
            If m_bolMustResetTool Then
                Return MyBase.Flags Or GeneralFlags.AlwaysResetToolAfterCreation
            Else
                Return MyBase.Flags
            End If
        End Get
    End Property

    Public Overrides Function SnapNext(eRequested As w.SnapModes) As w.SnapModes
        ' Socket, Angle and Grid requests become Off, so requesting Grid returns Off; Shape and
        ' other modes pass through.
        Select Case eRequested
            Case w.SnapModes.Socket, w.SnapModes.Angle
                Return w.SnapModes.Off
            Case w.SnapModes.Grid
                Return w.SnapModes.Off
            Case Else
                Return eRequested
        End Select
    End Function


    Protected Overrides ReadOnly Property AutoTargets As Boolean
        Get
            Return True
        End Get
    End Property
    Public Overrides Function Start(ByVal objPosition As EditableView.ClickPosition) As w.VerbResult
        ' Gives the shape a small non-empty rectangle away from the origin before any image is
        ' known.
        m_rctBounds = New RectangleF(-10, 0, 1, 1) ' horrible but I'm afraid to set it to Empty
        If CurrentImage Is Nothing Then Return VerbResult.Rejected

        m_objData = CurrentImage
        m_objImage = m_objData.GetImage(32) ' no point in sharing the cache with everything at full size
        m_idData = m_objData.ID

        g_sngRatio = 1
        ' Package-backed folders are stored with a "##" prefix, so this test picks them out; they
        ' get CARETLEFTOFFSET as the ratio.
        If g_aFolders.ContainsKey(CurrentFolder) Then
            If g_aFolders(CurrentFolder).StartsWith("#") Then g_sngRatio = CARETLEFTOFFSET
        End If
        Return VerbResult.Continuing
    End Function

    Public Overrides Function Float(objPosition As EditableView.ClickPosition) As w.VerbResult
        SetDefaultSize(g_sngRatio)
        Dim sz As SizeF = GetSize()
        ' Centres the picture on the cursor, e.g. a 40x30 size at (100,100) gives a top-left of
        ' (80,85). With shape snapping the exact point is used first, and any shift
        ' TransformMove.Snap returns is added to Vertices(0).
        If objPosition.SnapMode = w.SnapModes.Shape Then
            Dim pt As PointF = objPosition.Exact - Geometry.MultiplyBy(sz, 0.5)
            SetRectangle(New RectangleF(pt, sz))
            Dim sng As Single
            Dim sizShift As SizeF
            If TransformMove.Snap(GetPointsWhichSnapWhenMoving, objPosition.Zoom, objPosition.Page, Me, Middle, False, sizShift, sng) Then
                SetRectangle(New RectangleF(Vertices(0) + sizShift, sz))
            End If
        Else ' background or other snappables
            Dim pt As PointF = objPosition.Snapped - Geometry.MultiplyBy(sz, 0.5)
            SetRectangle(New RectangleF(pt, sz))
        End If

        Return VerbResult.Continuing
    End Function

    Public Overrides Function Complete(objPosition As EditableView.ClickPosition) As w.VerbResult
        ' Unusually, this tool is completed only when dragging the cursor (complete)
        ' A simple click neither creates the stamp nor terminates the tool - not even Cancel works!
        m_bolMustResetTool = True
        ' Shares Choose's ending, so a drag can either complete the shape or be drawn into pixels.
        Return Choose(objPosition)
    End Function

    Public Overrides Function Choose(objPosition As EditableView.ClickPosition) As w.VerbResult
        ' Both conditions are always evaluated. On a pixel page, unless the Always_Pixels setting
        ' is on, the stamp is painted into the page's pixels inside the click's transaction.
        ' Substitute is returned instead of keeping a shape.
        If objPosition.Page.HasPixels And Not Misc.AM.CurrentConfig.ReadBoolean("Always_Pixels", False) Then
            objPosition.Page.DrawShapesInPixels({Me}, objPosition.Transaction)
            Return VerbResult.Substitute
        End If
        Return VerbResult.Completed
    End Function

    Public Overrides Function CompleteRetrospective() As w.VerbResult
        m_bolMustResetTool = True ' a bit pointless but true
        Return VerbResult.Completed
    End Function
    Public Overrides Function Cancel(objPosition As EditableView.ClickPosition) As w.VerbResult
        Return VerbResult.Destroyed
    End Function
    Public Overrides Function OtherVerb(objPosition As EditableView.ClickPosition, eVerb As frmMain.Verbs) As w.VerbResult
        Select Case eVerb
            Case frmMain.Verbs.Increment
                ' Each vertex moves outward by 1/8 of both edge vectors, so width and height grow
                ' by a quarter, e.g. 80 becomes 100. The 1000 limit stops repeated growth from
                ' overflowing.
                If m_rctBounds.Width > 1000 Or m_rctBounds.Height > 1000 Then Return VerbResult.Rejected
                ' Unlike most others, the shape's bounds can go to extremes that cause overflow
                Dim sizRight As SizeF = Geometry.MultiplyBy(Geometry.VectorTo(Vertices(0), Vertices(1)), 0.125)
                Dim sizDown As SizeF = Geometry.MultiplyBy(Geometry.VectorTo(Vertices(0), Vertices(3)), 0.125)
                Vertices(0) -= sizRight + sizDown
                Vertices(1) += sizRight - sizDown
                Vertices(2) += sizRight + sizDown
                Vertices(3) -= sizRight - sizDown
                ' Cleared because the cached bounds no longer match the moved vertices.
                m_rctBounds = RectangleF.Empty
                Return VerbResult.Continuing

            Case frmMain.Verbs.Decrement
                ' Below 5 units the step is refused. Each vertex moves inward by 1/10 of the edge
                ' vectors, so each side shrinks by 20%, e.g. 100 becomes 80. That exactly undoes
                ' one Increment.
                If m_rctBounds.Width < 5 Or m_rctBounds.Height < 5 Then Return VerbResult.Rejected
                ' The parent is told before the vertices move, so repaint and bounds handling
                ' cover the old extent.
                Parent.NotifyIndirectChange(Me, IShapeParent.ChangeAffects.RepaintNeeded Or IShapeParent.ChangeAffects.Bounds)
                Dim sizRight As SizeF = Geometry.MultiplyBy(Geometry.VectorTo(Vertices(0), Vertices(1)), -0.1)
                Dim sizDown As SizeF = Geometry.MultiplyBy(Geometry.VectorTo(Vertices(0), Vertices(3)), -0.1)
                Vertices(0) -= sizRight + sizDown
                Vertices(1) += sizRight - sizDown
                Vertices(2) += sizRight + sizDown
                Vertices(3) -= sizRight - sizDown
                m_rctBounds = RectangleF.Empty
                Return VerbResult.Continuing
            Case Else
                Return MyBase.OtherVerb(objPosition, eVerb)
        End Select

    End Function
    ''' <summary>
    ''' Stamps come only from the tool's Start with a selected image.
    ''' </summary>
    Public Overrides Function Spawn() As w
        Return Nothing ' can't create this way
    End Function

    Private Shared Function SystemFolder() As String
        Return Misc.AM.InternalFolder & IO.Path.DirectorySeparatorChar & "Stamps"
    End Function
    Private Shared Function UserFolder() As String
        Return Misc.AM.SharedFolder & IO.Path.DirectorySeparatorChar & "Stamps"
    End Function
    ''' <summary>
    ''' Runs once. The user folder is scanned before the internal one, and only the first entry for
    ''' a name is kept, so a user folder hides an internal folder of the same name.
    ''' </summary>
    Private Shared Sub EnsureFolders()
        If g_aFolders IsNot Nothing Then Exit Sub ' done it
        g_aFolders = New Dictionary(Of String, String)
        ScanStampFolder(UserFolder)
        ScanStampFolder(SystemFolder)
    End Sub
    Private Shared Sub ScanStampFolder(strRoot As String)
        ' Root folders from licensed .splix index files are added before plain subdirectories, so
        ' in the same root a package entry wins over a directory with the same name. Unlicensed
        ' packages are only logged.
        For Each strIndex As String In IO.Directory.GetFiles(strRoot, "*.splix")
            Dim objList As WorksheetList = WorksheetList.FromIndexFile(strIndex)
            If objList.Available Then
                For Each strRootFolderName In objList.GetRootFolders
                    If Not g_aFolders.ContainsKey(strRootFolderName) Then
                        g_aFolders.Add(strRootFolderName, "##" & strIndex)
                    End If
                Next
            Else
                Misc.AM.Log.WriteLine("Stamps package unlicenced: " & IO.Path.GetFileName(strIndex))
            End If

        Next
        For Each strFolder In IO.Directory.GetDirectories(strRoot)
            Dim strName = IO.Path.GetFileName(strFolder)
            If Not g_aFolders.ContainsKey(strName) Then g_aFolders.Add(strName, strFolder)
        Next
    End Sub

    Public Shared ReadOnly Property FolderNames As IEnumerable(Of String)
        Get
            EnsureFolders()
            Return g_aFolders.Keys
        End Get
    End Property

    ''' <summary>
    ''' The name must be a key from FolderNames, or the dictionary lookup throws. Plain entries hold
    ''' a directory path whose image files are loaded directly. "##" entries hold an index file
    ''' path, reopened after stripping the prefix.
    ''' </summary>
    Public Shared Function GetImages(strFolderName As String) As List(Of MemoryImage)
        Dim aImages As New List(Of MemoryImage)
        Dim strFolder As String = g_aFolders(strFolderName)
        If Not strFolder.StartsWith("##") Then
            For Each strImage In IO.Directory.GetFiles(strFolder)
                If Misc.IsImageFile(strImage) Then aImages.Add(New MemoryImage(strImage))
            Next
        Else
            Dim objList As WorksheetList = WorksheetList.FromIndexFile(strFolder.Substring(2))
            For Each objIndex In objList.GetFilesWithin(strFolderName, Nothing)
                ' Entries without a list or with no positive offset are skipped. Each remaining
                ' picture is read from its package file at the entry's offset plus 4, for the
                ' entry's length.
                If objIndex.FromList Is Nothing OrElse objIndex.Offset <= 0 Then Continue For
                Dim strList As String = objIndex.FromList.PackageFile
                If strList Is Nothing Then Continue For
                Dim stmList As New IO.FileStream(strList, IO.FileMode.Open, IO.FileAccess.Read)

                aImages.Add(New MemoryImage(stmList, objIndex.Offset + 4, objIndex.Length))
            Next
        End If
        Return aImages
    End Function


    Public Shared Event CurrentImageChanged()

    ''' <summary>
    ''' Hooks document changes so the document-specific copy is dropped and rebuilt for the new
    ''' document.
    ''' </summary>
    Shared Sub New()
        AddHandler Misc.AM.CurrentDocumentChanged, AddressOf DocumentChanged
    End Sub

    Public Shared ReadOnly Property CurrentImage() As SharedImage
        Get
            ' Recreates the shared copy on demand after DocumentChanged cleared it, as long as a
            ' memory image is still selected.
            If g_objCurrentSharedImage Is Nothing AndAlso g_objMemoryImage IsNot Nothing Then
                g_objCurrentSharedImage = Misc.AM.CurrentDocument.AddSharedBitmapFromMemoryImage(g_objMemoryImage, Nothing)
            End If

            Return g_objCurrentSharedImage
        End Get
    End Property


    ''' <summary>
    ''' Passing Nothing clears both the image and its copy. Passing the same object again skips
    ''' adding it to the document again. CurrentImageChanged is raised in every case.
    ''' </summary>
    Public Shared Sub SetImage(objImage As MemoryImage)
        If objImage Is Nothing Then
            g_objMemoryImage = Nothing
            g_objCurrentSharedImage = Nothing
        ElseIf objImage IsNot g_objMemoryImage Then
            g_objMemoryImage = objImage
            g_objCurrentSharedImage = Misc.AM.CurrentDocument.AddSharedBitmapFromMemoryImage(g_objMemoryImage, Nothing)
        End If

        RaiseEvent CurrentImageChanged()
    End Sub

    Private Shared Sub DocumentChanged()
        g_objCurrentSharedImage = Nothing
    End Sub
End Class
