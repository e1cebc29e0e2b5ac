' Builds a licence from the name, key letter, level, product, expiry and language entered on the
' form, submits it to the server's licence service and shows the accepted text. The constructor
' refuses a generic application licence, restores the saved language and binds the product list. A
' one-shot timer asks the server which key letters are allowed, and FillKeys offers only those
' with a matching private key file. Selecting a key rebuilds the level list. CreateInline runs the
' same form modally and returns the licence only when the server accepted it.
Imports Splash.Core, System.Web

Public Class frmCreateLicense
    Shared LevelNames() As String = {"Demo", "User", "PowerUser", "Distributor"}

    Public Sub New()
        InitializeComponent()

        ' The check is case-insensitive because of ToLower, so any capitalisation of the generic
        ' name is refused.
        If Licence.CurrentApplication IsNot Nothing Then
            If Licence.CurrentApplication.Name.ToLower = "consortium" Then
                Throw New UserException("The generic 'consortium' licence cannot be used to create licenses." &
                                        "  A named licence is required", False)
            End If
        End If

        ' A blank or unreadable saved language falls back to "en".
        Try
            cmbLanguage.Text = Misc.AM.CurrentConfig.ReadString("Create_License_Language")
            If cmbLanguage.Text = "" Then cmbLanguage.Text = "en"
        Catch ex As Exception
            cmbLanguage.Text = "en"
        End Try

        ' This default is only used when chkExpires is ticked.
        dtExpires.Value = Now.AddDays(30)
        ' Integer division by 100 with a floor of 1: version 250 shows 2, and 50 gives 0, which is
        ' raised to 1. Create stores the same value.
        lblVersion.Text += Math.Max(SoftwareVersion.Version \ 100, 1).ToString

        Dim lstAllProducts As New List(Of LicenceItem)

        ' The first five product values, 0 to 4, are listed without any check.
        For x As Integer = 0 To 4
            lstAllProducts.Add(New LicenceItem(CType(x, LicenceBlock.Products), ""))
        Next

        ' Steps through every enum value from 8448 to 9216 inclusive, adding only those for which
        ' a "Pack_" entry exists under the value's ToString name.
        For x As LicenceBlock.Products = CType(33 * 256, LicenceBlock.Products) To CType(36 * 256, LicenceBlock.Products)
            If Strings.Exists("Pack_" & x.ToString) Then
                lstAllProducts.Add(New LicenceItem(x, ""))
            End If
        Next

        cmbProduct.ValueMember = "Value"
        cmbProduct.DisplayMember = "Text"
        ' ValueMember and DisplayMember are set before DataSource, so binding uses LicenceItem's
        ' Value and Text.
        cmbProduct.DataSource = lstAllProducts
        cmbProduct.SelectedIndex = 0
        cmbProduct.SelectedValue = LicenceBlock.Products.SplashCombined

    End Sub

    Shared Sub Display()
        Dim f As New frmCreateLicense
        f.ShowDialog()
        ' Runs only after the dialog has closed.
        If Server.TechURL.ToLower.Contains("localhost") Then
            MsgBox("Warning - using localhost as server")
        End If
    End Sub

    ' In an inline version the resulting licence string is returned
    Dim m_bolInline As Boolean = False
    ''' <summary>
    ''' Returns "" unless the dialog ends with OK, which Create sets only in inline mode after the
    ''' server replies "OK".
    ''' </summary>
    Friend Shared Function CreateInline(strName As String, strEmail As String,
                                         eProduct As LicenceBlock.Products, eFlags As LicenceBlock.FeatureFlags) As String
        Dim frmIn As New frmCreateLicense
        With frmIn
            .m_bolInline = True
            .txtName.Text = strName
            .txtContact.Text = strEmail
            .chkInclusive.Checked = (eFlags And CType(65536, LicenceBlock.FeatureFlags)) > 0
            .cmbProduct.SelectedValue = eProduct
            .btnClose.Text = "Cancel"
            If .ShowDialog <> DialogResult.OK Then Return ""
            Return .txtLicense.Text
        End With
    End Function

#Region "Licence creation"

    ''' <summary>
    ''' Keys come from files named with one character plus ".private". The letter must appear in the
    ''' server's allowed list, and Contains is case-sensitive. Setting SelectedIndex raises
    ''' SelectedIndexChanged, which fills the level list.
    ''' </summary>
    Private Sub FillKeys(strAllowedKeys As String)
        Dim astr As String() = System.IO.Directory.GetFiles(Misc.AM.SharedFolder)
        For Each str As String In astr
            str = System.IO.Path.GetFileName(str)
            If str.EndsWith(".private") Then
                str = System.IO.Path.GetFileNameWithoutExtension(str)
                If str.Length = 1 AndAlso strAllowedKeys.Contains(str) Then
                    cmbKey.Items.Add(str.ToUpper)
                End If
            End If
        Next
        ' With no usable key the form is disposed, so nothing can be created.
        If cmbKey.Items.Count = 0 Then
            MsgBox("Cannot create licences, no private keys available.  To create a licence a private key " &
                   "matching one of the public keys embedded in the software is required.  Contact Morgan to obtain one " &
                   "of these.  They must be stored in the folder: " & Misc.AM.SharedFolder)
            MyBase.Dispose()
            Exit Sub
        End If
        cmbKey.SelectedIndex = 0
    End Sub

    Private Sub chkExpires_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkExpires.CheckedChanged
        dtExpires.Enabled = chkExpires.Checked
        txtLicense.Text = ""
    End Sub

    Private Sub btnCreate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCreate.Click
        Create(False)
    End Sub

    ''' <summary>
    ''' The first attempt passes False. A "Licence exists" reply asks the user, then calls again
    ''' with True.
    ''' </summary>
    Private Sub Create(bolOverwrite As Boolean)
        If txtName.Text = "" Then
            MsgBox("A name must be provided")
            Exit Sub
        End If
        If txtName.Text.Contains("#") Or txtName.Text.Contains(vbCr) Or txtName.Text.Contains(" ") Or
                        txtName.Text.Contains("|") Or txtName.Text.Contains("/") Then
            MsgBox("The name cannot contain #|/ spaces or new lines")
            Exit Sub
        End If
        ' The code must come back unchanged from UrlEncode. "en-GB" passes, but "en GB" encodes as
        ' "en+GB" and is rejected.
        If cmbLanguage.Text = "" OrElse HttpUtility.UrlEncode(cmbLanguage.Text) <> cmbLanguage.Text Then
            MsgBox("The language cannot be blank or contain any strange characters")
            Exit Sub
        End If
        If cmbLanguage.Text.Length > 5 Then
            MsgBox("Language not a valid code")
            Exit Sub
        End If
        ' This rechecks the level limit against the selected key, even though KeyChanged already
        ' limits the list.
        If cmbLevel.SelectedIndex > LicenceBlock.MaximumLevel(CChar(cmbKey.Text)) Then
            MsgBox("License cannot be created: the Level exceeds the maximum permitted for this key")
            Exit Sub
        End If

        Dim lic As Licence = Licence.CreateNew(txtName.Text, CChar(cmbKey.Text))

        ' When the box is unticked, the expiry is whatever CreateNew set.
        If chkExpires.Checked Then lic.Data.ExpiryDate = dtExpires.Value
        lic.Data.Level = cmbLevel.SelectedIndex
        lic.Data.Version = Math.Max(SoftwareVersion.Version \ 100, 1)

        lic.Data.Product = CType(cmbProduct.SelectedValue, LicenceBlock.Products)
        lic.Data(LicenceBlock.FeatureFlags.Inclusive) = chkInclusive.Checked
        lic.Data(LicenceBlock.FeatureFlags.UnusedOn) = True

        ' This exact text is both stored on the server and shown to the user.
        Dim strLicence As String = lic.GetText(True)
        lblServer.BackColor = Color.Bisque
        lblServer.Text = "Submitting to server..."
        ' Refresh repaints the label before the blocking SOAP call.
        lblServer.Refresh()

        Using lsSoap As SplashServices.LicenceServiceSoapClient = Server.LicenceService()
            ' The licence is sent encrypted with a "New Licence:" prefix, along with the contact,
            ' application name, language and overwrite flag.
            Dim strResult As String = lsSoap.Store(txtContact.Text, Licence.CurrentApplication.Name, cmbLanguage.Text,
                                                   Licence.Encryption.Encrypt("New Licence:" & strLicence), bolOverwrite)
            lblServer.BackColor = Color.White
            Select Case strResult
                Case "OK"
                    txtLicense.Text = strLicence
                    Clipboard.SetText(txtLicense.Text)
                    lblServer.Text = "Licence created"
                    If m_bolInline Then
                        Me.DialogResult = DialogResult.OK
                    End If

                Case "Licence exists"
                    lblServer.Text = "Licence exists"
                    If MsgBox("A licence with this name already exists on the server.  Overwrite it?" &
                              "  (Please only select Yes if you are sure this licence replaces the old one)", MsgBoxStyle.YesNo) _
                                    <> MsgBoxResult.Yes Then
                        Exit Sub
                    End If

                    ' The retry opens its own client inside this Using block. Because it passes
                    ' True, it cannot reach this prompt again unless the server replies "Licence
                    ' exists" once more.
                    Create(True)

                ' Any other reply is shown as the error message.
                Case Else
                    MsgBox(strResult)
                    lblServer.Text = "Failed"
            End Select
        End Using
    End Sub

    ''' <summary>
    ''' Changing the key, name, expiry date or level clears the displayed licence, so stale text
    ''' cannot be copied.
    ''' </summary>
    Private Sub cmbKey_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles cmbKey.SelectedIndexChanged, txtName.TextChanged, dtExpires.ValueChanged, cmbLevel.SelectedIndexChanged
        txtLicense.Text = ""
    End Sub

    ''' <summary>
    ''' Offers level names 0 up to the key's maximum and defaults to index 1, or 0 when the maximum
    ''' is 0. A key text that is not a single character gives only the first level.
    ''' </summary>
    Private Sub KeyChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbKey.SelectedIndexChanged

        cmbLevel.Items.Clear()
        Dim lngMaximum As Integer = 0
        If cmbKey.Text.Length = 1 Then
            lngMaximum = LicenceBlock.MaximumLevel(CChar(cmbKey.Text))
        End If
        For lngLoop As Integer = 0 To lngMaximum
            cmbLevel.Items.Add(LevelNames(lngLoop))
        Next
        cmbLevel.SelectedIndex = Math.Min(1, lngMaximum)

    End Sub

    Private Sub tmrInitialise_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles tmrInitialise.Tick
        ' Disabled first so that initialisation runs once, after the form has been created.
        tmrInitialise.Enabled = False
        Cursor.Current = Cursors.WaitCursor
        Try
            Using svc As SplashServices.LicenceServiceSoapClient = Server.LicenceService()
                FillKeys(svc.Initialise())
            End Using
            Cursor.Current = Cursors.Default
            lblServer.BackColor = Color.White
            lblServer.Text = "Ready..."
        Catch ex As Exception
            Cursor.Current = Cursors.Default
            MsgBox(ex.Message)
            MyBase.Dispose()
        End Try
    End Sub


    Private Sub btnClose_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnClose.Click
        ' The language is written to the system config and saved only if it differs from the
        ' stored value. The dialog then closes as Cancel.
        If cmbLanguage.Text <> Misc.AM.CurrentConfig.ReadString("Create_License_Language") Then
            Config.SystemConfig.Write("Create_License_Language", cmbLanguage.Text)
            Misc.AM.SaveSystemConfig()
        End If
        Me.DialogResult = DialogResult.Cancel
    End Sub

#End Region

End Class
