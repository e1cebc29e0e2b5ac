''' <summary>
''' The configuration dialog and its pages.
''' </summary>
Public Class FormsConfigTests

    ''' <summary>
    ''' A setting changed on a page of the dialog is saved, on OK, in the user's .amvcfg and read
    ''' back from it.
    ''' </summary>
    <Fact>
    Public Sub Setting_ChangedOnPage_SavedInUserFile()
        Dim objApp As AMApplication = TestApplication.Create("Ann")
        Config.User(0).ShapeSequence = {CStr(Shape.Shapes.Line)}
        Dim eResult As DialogResult = FormsDriver.WhileShown(Of frmEditConfig)(
            Function() frmEditConfig.EditConfig(Config.Levels.User, Nothing, Config.User(0), False, frmEditConfig.Sections.Speech),
            Sub(frm)
                ' A change on a page that is then left for another is kept too
                Dim pnlSections As SelectionPanel = FormsDriver.Field(Of SelectionPanel)(frm, "pnlSections")
                FormsDriver.Click(pnlSections.Controls(frmEditConfig.Sections.ShapeSequence))
                FormsDriver.Find(Of CheckBox)(frm, Function(X) X.Name = "chkEnable").Checked = False
                FormsDriver.Click(pnlSections.Controls(frmEditConfig.Sections.Speech))
                Dim trkVolume As TrackBar = FormsDriver.Find(Of TrackBar)(frm, Function(X) CStr(X.Tag) = Config.Speech_Volume)
                Assert.True(trkVolume.Visible)
                trkVolume.Value = 40
                ' On the Saving page, the path box of the place chosen is the one enabled
                frm.Section = frmEditConfig.Sections.Save
                Dim pnlSave As cfgSaving = FormsDriver.Find(Of cfgSaving)(frm)
                FormsDriver.Field(Of CheckBox)(pnlSave, "chkSaveSimplified").Checked = True
                FormsDriver.Field(Of RadioButton)(pnlSave, "rdoSaveFolder").Checked = True
                Assert.True(FormsDriver.Field(Of TextBox)(pnlSave, "txtSaveFolder").Enabled)
                FormsDriver.Field(Of RadioButton)(pnlSave, "rdoSaveWindows").Checked = True
                Assert.False(FormsDriver.Field(Of TextBox)(pnlSave, "txtSaveFolder").Enabled)
                FormsDriver.Click(FormsDriver.Field(Of Button)(frm, "btnOK"))
            End Sub)
        Assert.Equal(DialogResult.OK, eResult)
        Dim objRead As Config = Config.FromFile(Path.Combine(objApp.ConfigFolder, objApp.UserConfigFile("Ann")), Config.Levels.User)
        Assert.Equal(40, objRead.ReadInteger(Config.Speech_Volume))
        Assert.Null(objRead.ShapeSequence)
    End Sub

    ''' <summary>
    ''' A page shows, for each setting, the value of its own level, the value a level with
    ''' priority sets over it, and the value it falls back to; changing the level changes all three.
    ''' </summary>
    <Fact>
    Public Sub Levels_OwnValueOverrideAndFallback()
        TestApplication.Create("Ann")
        Config.SystemConfig.Write(Config.Tooltips, True)
        Dim objDocument As New Document(False)
        objDocument.GetCreateUserSettings(New Transaction).Write(Config.Tooltips, False)
        FormsDriver.WhileShown(Of frmEditConfig)(
            Function() frmEditConfig.EditConfig(Config.Levels.User, objDocument, Config.User(0), False, frmEditConfig.Sections.Display),
            Sub(frm)
                Dim chkTooltips As ThreeCheck = FormsDriver.Find(Of ThreeCheck)(frm, Function(X) CStr(X.Tag) = Config.Tooltips)
                ' At the user's level: the document's setting has priority, the user sets nothing
                Assert.Equal(TriState.UseDefault, chkTooltips.State)
                Assert.Equal(False, chkTooltips.OverrideState)
                Assert.False(chkTooltips.DefaultState)
                FormsDriver.Click(FormsDriver.Field(Of IconRadio)(frm, "rdoSystem"))
                ' At the system's level its own value shows, still under the document's
                Assert.Equal(TriState.True, chkTooltips.State)
                Assert.Equal(False, chkTooltips.OverrideState)
                FormsDriver.Click(FormsDriver.Field(Of IconRadio)(frm, "rdoDocumentUser"))
                ' At the document's level nothing has priority; without its value the user's and
                ' then the system's would apply
                Assert.Equal(TriState.False, chkTooltips.State)
                Assert.Null(chkTooltips.OverrideState)
                Assert.True(chkTooltips.DefaultState)
                frm.DialogResult = DialogResult.Cancel
            End Sub)
    End Sub

    ''' <summary>
    ''' An update's delta file changes the settings it names, once: the version applied is recorded
    ''' and an older delta is not applied again.
    ''' </summary>
    <Fact>
    Public Sub Delta_AppliedOnceToTheSettingsItNames()
        Dim objApp As AMApplication = TestApplication.Create("Ann")
        Config.User(1).Write(Config.Tooltips, True)
        Config.User(1).Write(Config.Angle_45, True)
        Dim objAfter As New Config
        objAfter.Write(Config.Tooltips, False)
        objAfter.Write(Config.Smaller_Tools, True)
        Dim strFolder As String = Path.Combine(objApp.SharedFolder, "deltas")
        Directory.CreateDirectory(strFolder)
        WriteDelta(Path.Combine(strFolder, "205.1.amvdelta"), "Teacher", objAfter.CalculateDelta(Config.User(1)))
        Config.Delta.ApplyDeltas(strFolder)
        Assert.Equal(TriState.False, Config.User(1).ReadBoolean(Config.Tooltips))
        Assert.Equal(TriState.True, Config.User(1).ReadBoolean(Config.Smaller_Tools))
        Assert.False(Config.User(1).HasValue(Config.Angle_45))
        Assert.Equal(SoftwareVersion.Version, Config.SystemConfig.ReadSingle(Config.Delta_Applied))

        Dim objOlder As New Config
        objOlder.Write(Config.Tooltips, True)
        WriteDelta(Path.Combine(strFolder, "205.0.amvdelta"), "Teacher", objOlder)
        Config.Delta.ApplyDeltas(strFolder)
        Assert.Equal(TriState.False, Config.User(1).ReadBoolean(Config.Tooltips))
    End Sub

    Private Shared Sub WriteDelta(ByVal strFile As String, ByVal strID As String, ByVal objDelta As Config)
        Using writer As New DataWriter(strFile, FileMarkers.DeltaFile)
            writer.Write(strID)
            writer.Write("Update")
            writer.Write(objDelta)
            writer.Write("")
        End Using
    End Sub

End Class
