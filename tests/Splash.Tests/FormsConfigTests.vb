''' <summary>
''' Issue 12, job 1: the configuration dialog and its pages.
''' </summary>
Public Class FormsConfigTests

    ''' <summary>
    ''' A setting changed on a page of the dialog is saved, on OK, in the user's .amvcfg and read
    ''' back from it.
    ''' </summary>
    <Fact>
    Public Sub Setting_ChangedOnPage_SavedInUserFile()
        Dim objApp As AMApplication = TestApplication.Create("Ann")
        Config.User(1).Picture = New MemoryImage(New Bitmap(8, 8))
        Dim eResult As DialogResult = FormsDriver.WhileShown(Of frmEditConfig)(
            Function() frmEditConfig.EditConfig(Config.Levels.User, Nothing, Config.User(0), False, frmEditConfig.Sections.Speech),
            Sub(frm)
                Dim trkVolume As TrackBar = FormsDriver.Find(Of TrackBar)(frm, Function(X) CStr(X.Tag) = Config.Speech_Volume)
                Assert.True(trkVolume.Visible)
                trkVolume.Value = 40
                FormsDriver.Click(FormsDriver.Field(Of Button)(frm, "btnOK"))
            End Sub)
        Assert.Equal(DialogResult.OK, eResult)
        Dim objRead As Config = Config.FromFile(Path.Combine(objApp.ConfigFolder, objApp.UserConfigFile("Ann")), Config.Levels.User)
        Assert.Equal(40, objRead.ReadInteger(Config.Speech_Volume))
    End Sub

End Class
