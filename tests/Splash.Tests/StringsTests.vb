''' <summary>
''' The string table that all user interface text comes from.
''' </summary>
Public Class StringsTests

    <Fact>
    Public Sub Lookup_AndFallbacks()
        Assert.Equal("Cancel", Strings.Item("Cancel"))
        Assert.True(Strings.Exists("cancel"))
        ' A missing key gives the key itself, or nothing where that is allowed
        Assert.False(Strings.Exists("No_Such_Key"))
        Assert.Equal("No_Such_Key", Strings.Item("No_Such_Key"))
        Assert.Equal("", Strings.Item("No_Such_Key", True))
        ' Text in brackets is a key; other text stays as it is
        Assert.Equal(Strings.Item("Config_Low_Graphics"), Strings.Translate("[Config_Low_Graphics]"))
        Assert.Equal("Plain [text]", Strings.Translate("Plain [text]"))
        Assert.Equal("", Strings.Translate(Nothing))
    End Sub

    <Fact>
    Public Sub EditorNames_HaveTheirText()
        ' The editor names its tools, verbs and palettes by key; a missing key shows the key itself
        For Each eShape As Shape.Shapes In Shape.UserShapes
            Assert.True(Strings.Exists("Shape_" & eShape.ToString), eShape.ToString)
        Next
        For Each eVerb As frmMain.Verbs In [Enum].GetValues(GetType(frmMain.Verbs))
            If eVerb <> frmMain.Verbs.None AndAlso eVerb <> frmMain.Verbs.UserMin AndAlso eVerb <> frmMain.Verbs.UserMax Then Assert.True(Strings.Exists("Verb_" & eVerb.ToString), eVerb.ToString)
        Next
        For Each objPurpose As Palette.Purpose In Palette.Purpose.PossiblePurposes
            Assert.False(objPurpose.Name.StartsWith("Palette_"), objPurpose.Name)
        Next
    End Sub

    <Fact>
    Public Sub Controls_AreTranslated()
        Using frm As New Form With {.Text = "[Cancel]"}
            Dim btn As New Button With {.Text = "[Quit]"}
            Dim mnu As New MenuStrip
            Dim itm As New ToolStripMenuItem("[Menu_Help]")
            itm.DropDownItems.Add("[Menu_Help_About]")
            mnu.Items.Add(itm)
            frm.Controls.AddRange(New Control() {btn, mnu})
            Dim tt As New ToolTip
            tt.SetToolTip(btn, "[Cancel]")
            Strings.Translate(frm, tt)
            Assert.Equal(Strings.Item("Cancel"), frm.Text)
            Assert.Equal(Strings.Item("Quit"), btn.Text)
            Assert.Equal(Strings.Item("Cancel"), tt.GetToolTip(btn))
            Assert.Equal(Strings.Item("Menu_Help_About"), itm.DropDownItems(0).Text)
        End Using
    End Sub

    <Fact>
    Public Sub AutoLink_MakesLinkOfBracedPart()
        Using lnk As New LinkLabel With {.Text = "Read {the manual} now"}
            Strings.AutoLink(lnk)
            Assert.Equal("Read the manual now", lnk.Text)
            Assert.Equal(New LinkArea(5, 10), lnk.LinkArea)
        End Using
    End Sub

End Class
