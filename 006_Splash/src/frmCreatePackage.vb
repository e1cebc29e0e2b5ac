''' <summary>
''' Builds a resources package from a folder of files: the user picks a source folder and an output
''' file, sets the name, language, licence product, feature flags, version and resource type, and
''' Create passes these to WorksheetList.ScanFolder. The package ID lives in m_idCreate alongside
''' m_bolIDIsNew. Load generates a fresh GUID, and choosing an existing output file whose header can
''' be read replaces the ID and the other fields with that file's values, so a rebuilt package keeps
''' its identity. Feature flags go through LicenceFlagsDisplayed, which maps each check box's hex
''' Tag to a bit.
''' </summary>
Public Class frmCreatePackage
    Dim m_idCreate As Guid
    ''' <summary>
    ''' False only after the ID was copied from an existing output file; btnOutputBrowse_Click then
    ''' regenerates the ID if a non-existent file is chosen next.
    ''' </summary>
    Dim m_bolIDIsNew As Boolean = True
    ''' <summary>
    ''' Check boxes whose Tag holds a hexadecimal flag value; Load fills it with the single entry
    ''' chkInclusive.
    ''' </summary>
    Dim m_aFlags() As CheckBox


    Private Sub frmCreatePackage_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            Translate(Me, Nothing)
            ScaleDPI(Me)

            'Default stuff
            cmbLanguage.SelectedIndex = 0
            CreateRandomID()

            'Initialise import location
            dlgSave.InitialDirectory = Misc.AM.SharedFolder & System.IO.Path.DirectorySeparatorChar & "packages"

            'Initialise licence combo box
            Dim li As New List(Of LicenceItem)
            li.Add(New LicenceItem(LicenceBlock.Products.NotRequired, "None required"))
            li.Add(New LicenceItem(LicenceBlock.Products.SplashCombined, "Any Splash"))
            li.Add(New LicenceItem(LicenceBlock.Products.SplashInfantJunior, "Infant OR Junior"))
            li.Add(New LicenceItem(LicenceBlock.Products.SplashInfant, ""))
            li.Add(New LicenceItem(LicenceBlock.Products.SplashJunior, ""))
            li.Add(New LicenceItem(LicenceBlock.Products.SplashSenior, ""))
            'Add all other products
            For i As LicenceBlock.Products = LicenceBlock.Products.NonSplashStart + 1 To LicenceBlock.Products.LastProduct
                If Exists("Pack_" & i.ToString) Then
                    li.Add(New LicenceItem(i, ""))
                End If
            Next
            ' With ValueMember "Value", SelectedValue reads and sets the LicenceItem value, which
            ' is how the header's product is selected later and how Create reads it back.
            cmbLicence.ValueMember = "Value"
            cmbLicence.DisplayMember = "Text"
            cmbLicence.DataSource = li
            cmbLicence.SelectedIndex = 0
            cmbLicence.SelectedValue = LicenceBlock.Products.NotRequired

            'Flags initialisation
            ReDim m_aFlags(0)
            m_aFlags(0) = chkInclusive


            cmbLanguage.Text = Server.Language2
        Catch ex As Exception
            ' Any failure during setup shows the exception and closes the dialog.
            MsgBox(ex.ToString)
            Close()
        End Try
    End Sub

    Private Sub CreateRandomID()
        m_idCreate = System.Guid.NewGuid
        txtID.Text = m_idCreate.ToString
        m_bolIDIsNew = True
    End Sub


    Private Sub EnableOK()
        ' Re-evaluated after each change to the name, source or output shown here; one of the two
        ' resource-type radio buttons must also be checked.
        btnCreate.Enabled = txtName.Text <> "" AndAlso txtSource.Text <> "" AndAlso txtOutput.Text <> "" AndAlso (rdoImages.Checked Or rdoWorksheets.Checked)
    End Sub


    Private Sub txtName_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtName.TextChanged
        EnableOK()
    End Sub

    Private Sub btnSourceBrowse_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSourceBrowse.Click
        If dlgFolder.ShowDialog() = DialogResult.OK Then
            txtSource.Text = dlgFolder.SelectedPath

            If txtName.Text = "" Then
                ' For a folder path this takes the last folder name; for example "C:\Res\Maths"
                ' gives "Maths".
                txtName.Text = System.IO.Path.GetFileNameWithoutExtension(txtSource.Text)
            End If
            EnableOK()
        End If
    End Sub

    Private Sub btnOutputBrowse_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOutputBrowse.Click
        If dlgSave.ShowDialog() = DialogResult.OK Then
            txtOutput.Text = dlgSave.FileName

            'If exists and we can read it, then allow
            If System.IO.File.Exists(txtOutput.Text) Then
                Try
                    ' Reusing an existing package copies its ID and settings, so the rebuilt file
                    ' keeps the same identity.
                    Dim ws As WorksheetList = WorksheetList.LoadHeader(txtOutput.Text)
                    m_idCreate = ws.ID
                    txtID.Text = m_idCreate.ToString
                    m_bolIDIsNew = False
                    cmbLicence.SelectedValue = ws.LicenceProduct
                    LicenceFlagsDisplayed = ws.LicenceFlags
                    txtVersion.Text = SoftwareVersion.VersionStringFromNumber(ws.Version)
                    If ws.ResourceType = WorksheetList.ResourceTypes.Worksheet Then rdoWorksheets.Checked = True Else rdoImages.Checked = True
                    cmbLanguage.Text = ws.Language

                Catch ex As Exception
                    ' On a header that cannot be read, the output is cleared and a fresh ID
                    ' replaces any ID copied before the failure.
                    txtOutput.Text = ""
                    MsgBox("Could not read data from existing file.  Please select a different file, or create a new file")
                    CreateRandomID()
                End Try

            Else
                'If not and ID is new, then don't allow them to change it
                If m_bolIDIsNew = False Then CreateRandomID()
            End If


            EnableOK()
        End If
    End Sub


    Private Sub btnCreate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCreate.Click
        'Firstly, check version number is OK
        If Not System.Text.RegularExpressions.Regex.IsMatch(txtVersion.Text, "^\d?\d\.\d\d\.\d$", System.Text.RegularExpressions.RegexOptions.Singleline) Then
            MsgBox("Version number is not in correct format")
            Exit Sub
        End If

        Try
            'Create worksheet list
            Dim ws As New WorksheetList
            ws.Name = txtName.Text
            ws.Language = cmbLanguage.Text
            ws.ID = m_idCreate
            ws.LicenceProduct = CType(cmbLicence.SelectedValue, LicenceBlock.Products)
            ws.LicenceFlags = LicenceFlagsDisplayed
            ws.Version = SoftwareVersion.VersionNumberFromString(txtVersion.Text)
            If rdoWorksheets.Checked Then ws.ResourceType = WorksheetList.ResourceTypes.Worksheet Else ws.ResourceType = WorksheetList.ResourceTypes.Stamps

            'Set age range
            Dim strRange As String = ""
            ' Only the three single-age Splash products get a range; every other product passes an
            ' empty string to ScanFolder.
            Select Case ws.LicenceProduct
                Case LicenceBlock.Products.SplashInfant
                    strRange = "4-7"
                Case LicenceBlock.Products.SplashJunior
                    strRange = "7-11"
                Case LicenceBlock.Products.SplashSenior
                    strRange = "11-18"
            End Select

            ws.ScanFolder(txtSource.Text, txtOutput.Text, chkChangeIDsExternal.Checked, chkIncludeName.Checked, strRange)
            ' ExternalIDClash is read from the WorksheetList type, not from this instance.
            If WorksheetList.ExternalIDClash = True Then
                MsgBox("Resources package and index files created." & vbCrLf & "WARNING - The IDs of some of the documents in this package clash with other standard packages")
            Else
                MsgBox("Resources package and index files created")
            End If
            ' Setting DialogResult closes the form when it was shown with ShowDialog; on an
            ' exception it stays open so the user can correct the inputs.
            DialogResult = Windows.Forms.DialogResult.OK
        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try
    End Sub

    Private Property LicenceFlagsDisplayed() As LicenceBlock.FeatureFlags
        Get
            Dim f As LicenceBlock.FeatureFlags = 0

            For Each chk As CheckBox In m_aFlags
                If chk.Checked Then
                    ' The Tag is parsed as hexadecimal, so Tag "10" gives 16; the bits of all
                    ' checked boxes are ORed together. A non-hex Tag makes Integer.Parse throw.
                    Dim i As LicenceBlock.FeatureFlags = CType(Integer.Parse(CStr(chk.Tag), Globalization.NumberStyles.HexNumber), LicenceBlock.FeatureFlags)
                    f = f Or i
                End If
            Next

            Return f
        End Get
        Set(ByVal value As LicenceBlock.FeatureFlags)
            For Each chk As CheckBox In m_aFlags
                Dim i As LicenceBlock.FeatureFlags = CType(Integer.Parse(CStr(chk.Tag), Globalization.NumberStyles.HexNumber), LicenceBlock.FeatureFlags)
                ' A box is checked when any bit of its Tag value is set; for example, value &H14
                ' with Tag "4" gives 4 > 0, so it is checked.
                chk.Checked = (value And i) > 0
            Next
        End Set

    End Property
End Class
