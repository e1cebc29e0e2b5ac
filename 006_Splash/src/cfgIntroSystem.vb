''' <summary>
''' Introduction page shown at the system level: settings here apply to every user of this computer
''' </summary>
Public Class cfgIntroSystem
    Inherits ConfigPage

    Public Sub New()
        Dim tbl As New TableLayoutPanel With {.Dock = DockStyle.Fill, .ColumnCount = 1, .RowCount = 3}
        tbl.Controls.Add(New Label With {.Text = "[Config_Introduction]", .AutoSize = True, .Font = New Font(Font.FontFamily, 11, FontStyle.Bold), .Margin = New Padding(3, 3, 3, 12)}, 0, 0)
        tbl.Controls.Add(New Label With {.Text = "[Config_Intro_System]", .AutoSize = True, .Dock = DockStyle.Fill, .Margin = New Padding(3, 3, 3, 12)}, 0, 1)
        tbl.Controls.Add(New Label With {.Text = "[Config_Intro_System2]", .AutoSize = True, .Dock = DockStyle.Fill}, 0, 2)
        Controls.Add(tbl)
    End Sub

End Class
