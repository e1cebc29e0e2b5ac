''' <summary>
''' Introduction page shown at the two document levels: settings here are saved in the document
''' </summary>
Public Class cfgIntroDocument
    Inherits ConfigPage

    Private ReadOnly lblIntro As Label

    Public Sub New()
        Dim tbl As New TableLayoutPanel With {.Dock = DockStyle.Fill, .ColumnCount = 1, .RowCount = 2}
        tbl.Controls.Add(New Label With {.Text = "[Config_Introduction]", .AutoSize = True, .Font = New Font(Font.FontFamily, 11, FontStyle.Bold), .Margin = New Padding(3, 3, 3, 12)}, 0, 0)
        lblIntro = New Label With {.AutoSize = True, .Dock = DockStyle.Fill}
        tbl.Controls.Add(lblIntro, 0, 1)
        Controls.Add(tbl)
    End Sub

    Public Overrides Sub OnDisplay()
        MyBase.OnDisplay()
        ' User settings of a document apply only to pupils; Both applies to pupils and teachers
        lblIntro.Text = Strings.Item(If(m_eLevel = Config.Levels.DocumentUser, "Config_Intro_DocumentUser", "Config_Intro_DocumentBoth"), False)
    End Sub

End Class
