' Lets the user choose what the program does at start-up (show a user chooser, open a user's menu,
' or open a specific document) and saves that choice to the system config. The constructor loads
' the saved Start_Type, Start_User and Start_Document values into the radio buttons and user
' combo. One shared handler keeps the OK button and dependent controls consistent. m_strDocument
' holds the chosen document, either a GUID naming an activity or worksheet, or a file path, and
' ReflectStartDocument turns it into the item button's caption and image through SetItemImage.
Imports Splash.ReflectionUI
Imports System.IO

Public Class frmConfigureStart

    ''' <summary>
    ''' Empty means no document chosen; it is written to Start_Document only when the document
    ''' option is selected on OK.
    ''' </summary>
    Private m_strDocument As String = ""
    ''' <summary>
    ''' The source bitmap last shown on btnItem, not the scaled copy, kept so SetItemImage can skip
    ''' redrawing the same object.
    ''' </summary>
    Private m_imgDisplayedOnItemButton As Bitmap

#Region "Form"
    Public Sub New()
        InitializeComponent()

        For Each strUser As String In Misc.AM.Usernames
            cmbUser.Items.Add(strUser)
        Next
        ' This extra last entry stands for the previous user; its index equals Usernames.Count
        ' (for example 3 with three users), which both the constructor and btnOK_Click rely on.
        cmbUser.Items.Add(Strings.Item("Start_PreviousUser", False))

        Select Case CType(Config.SystemConfig.ReadInteger("Start_Type", Config.StartTypes.ChooseUser), Config.StartTypes)
            Case Config.StartTypes.ChooseUser
                rdoChooseUser.Checked = True
            Case Config.StartTypes.UserMenu
                rdoUserMenu.Checked = True
            Case Config.StartTypes.Document
                rdoDocument.Checked = True
                m_strDocument = Config.SystemConfig.ReadString("Start_Document")
                ReflectStartDocument()
        End Select

        ' Workout which user to display
        If Config.SystemConfig.HasValue("Start_User") Then
            ' An empty saved user means the previous-user option, so the last combo entry is
            ' selected.
            If Config.SystemConfig.ReadString("Start_User") = "" Then
                ' The user option was saved as "Previous user"
                cmbUser.SelectedIndex = Misc.AM.Usernames.Count
            Else
                ' Any exception from assigning the saved name is swallowed so the dialog still
                ' opens.
                Try
                    cmbUser.SelectedItem = Config.SystemConfig.ReadString("Start_User")
                Catch ex As Exception
                End Try
            End If
        End If

        ' Run once directly so the enabled states match the loaded settings even when no control
        ' event fired, as when the stored start type matched no case.
        rdoChooseUser_CheckedChanged(Me, Nothing)
    End Sub

    Private Sub frmConfigureStart_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        Translate(Me, Nothing)
        GUIUtilities.ScaleDPI(Me)
    End Sub
#End Region

    ''' <summary>
    ''' Shared by all three radios and the combo; OK is enabled only when a start type is chosen
    ''' and, for user menu or document, a user is selected.
    ''' </summary>
    Private Sub rdoChooseUser_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) _
     Handles rdoChooseUser.CheckedChanged, rdoUserMenu.CheckedChanged, rdoDocument.CheckedChanged, cmbUser.SelectedIndexChanged
        btnOK.Enabled = rdoChooseUser.Checked Or rdoDocument.Checked Or rdoUserMenu.Checked

        If rdoDocument.Checked Or rdoUserMenu.Checked Then
            cmbUser.Enabled = True
            lblSelectUser.Enabled = True

            ' With no saved Start_User the index stays -1, so OK remains disabled until a user is
            ' picked.
            If cmbUser.SelectedIndex < 0 Then btnOK.Enabled = False
        Else
            cmbUser.Enabled = False
            lblSelectUser.Enabled = False
        End If

        lblItem.Visible = rdoDocument.Checked
        btnItem.Visible = rdoDocument.Checked
    End Sub

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As EventArgs) Handles btnOK.Click
        Dim bytStartType As Config.StartTypes = Config.StartTypes.ChooseUser
        ' Cleared first so an old document is not left behind when another start type is chosen.
        Config.SystemConfig.RemoveValue("Start_Document")

        If rdoUserMenu.Checked Then
            bytStartType = Config.StartTypes.UserMenu
        ElseIf rdoDocument.Checked Then
            bytStartType = Config.StartTypes.Document

            Config.SystemConfig.Write("Start_Document", m_strDocument)
        End If

        Config.SystemConfig.Write("Start_Type", bytStartType)

        ' For the other types, an index below Usernames.Count stores that user's name, while the
        ' previous-user entry stores "".
        If bytStartType = Config.StartTypes.ChooseUser Then
            Config.SystemConfig.RemoveValue("Start_User")
        Else
            ' The default user could be ""; ie. the option to remember the user.
            Config.SystemConfig.Write("Start_User", If(cmbUser.SelectedIndex < Misc.AM.Usernames.Count, cmbUser.Text, ""))
        End If

        Misc.AM.SaveSystemConfig()
        DialogResult = System.Windows.Forms.DialogResult.OK
    End Sub

    Private Sub btnItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnItem.Click
        ' A real user entry in the combo is used for browsing; the previous-user entry or no
        ' selection falls back to Misc.AM.UserIndex.
        Dim intUserIndex As Integer

        ' Allow selection of a resource or activity
        If cmbUser.SelectedIndex >= 0 AndAlso cmbUser.SelectedIndex < cmbUser.Items.Count - 1 Then
            intUserIndex = cmbUser.SelectedIndex
        Else
            intUserIndex = Misc.AM.UserIndex
        End If

        ' The returned value replaces the current document outright.
        m_strDocument = frmChooseMenuFolder.Display(frmChooseMenuFolder.Modes.SelectContentItem, intUserIndex)
        ReflectStartDocument()
    End Sub

    Private Sub ReflectStartDocument()
        ' Reflect the current document visually
        If m_strDocument = "" Then
            btnItem.Text = ""
            ClearItemImage()
            Exit Sub
        End If

        Try
            ' Non-GUID strings make the Guid constructor throw FormatException, which routes file
            ' paths to the file branch below.
            Dim idStartup As New Guid(m_strDocument)
            Activities.EnsureAllActivitiesLoaded()

            If Config.ActivityExists(idStartup, True) Then
                ' Activity; use the activity text
                btnItem.Text = Activities.GetActivityText(idStartup, True, True)
                SetItemImage(Activities.GetActivityIcon(64, idStartup))
            ElseIf Misc.AM.CombinedResources.Worksheets.ContainsKey(idStartup) Then
                ' Resource; use the worksheet title
                Dim ws As WorksheetIndex = Misc.AM.CombinedResources.Worksheets(idStartup)
                SetItemImage(ws.Preview)

                Dim dcDoc As Document = Document.FromWorksheetIndex(ws)
                btnItem.Text = dcDoc.FileTitle
            Else
                ' An unknown ID clears the caption but leaves any current image.
                LogSubError("Start-up ID could not be found as activity or resource: " & m_strDocument, False, False)
                btnItem.Text = ""
            End If
        Catch ex As FormatException
            Try
                ' A missing file is only logged; the button keeps its current caption and image.
                If File.Exists(m_strDocument) Then
                    ' File
                    btnItem.Text = m_strDocument
                    SetItemImage(Document.GetFilePreview(m_strDocument))
                Else
                    LogSubError("Either start-up document could not be interpreted, or the file no longer exists: " & m_strDocument, False, False)
                End If
            Catch
                LogSubError("Start-up document could not be interpreted: " & m_strDocument, False, False)
            End Try
        Catch ex As Exception
            LogSubError("Start-up document could not be interpreted: " & m_strDocument, False, False)
        End Try
    End Sub

    Private Sub SetItemImage(ByVal objImage As Bitmap)
        ' We create a copy of the image in case the original image's DPI is resizing it... or something... can make it lower quality

        If objImage Is Nothing Then
            ClearItemImage()
            Exit Sub
        End If

        ' Compared by reference, so passing the same bitmap object again does nothing.
        If objImage IsNot m_imgDisplayedOnItemButton Then
            ' The target starts as a square of the button's height; CalcDestRect adjusts it from
            ' the image size, and the image is drawn at that size onto a new 32-bit ARGB bitmap.
            Dim rctDest As New Rectangle(0, 0, btnItem.Height, btnItem.Height)
            GUIUtilities.CalcDestRect(objImage.Size, rctDest, 1.0!)
            Dim bmp As New Bitmap(rctDest.Width, rctDest.Height, Imaging.PixelFormat.Format32bppArgb)

            Using g As Graphics = Graphics.FromImage(bmp)
                g.DrawImage(objImage, Misc.Bounds(bmp))
            End Using

            btnItem.Image = bmp
            m_imgDisplayedOnItemButton = objImage
        End If
    End Sub

    Private Sub ClearItemImage()
        ' Resetting the remembered source too ensures the next SetItemImage call redraws.
        btnItem.Image = Nothing
        m_imgDisplayedOnItemButton = Nothing
    End Sub
End Class
