''' <summary>
''' Document settings: the page size of new documents and the zoom a document opens at
''' </summary>
Public Class cfgDocument
    Inherits ConfigPage

    Private WithEvents cmbPageSize As ComboBox
    Private WithEvents cmbZoom As ComboBox

    ''' <summary>
    ''' Zoom choices after the first (unset) entry, as stored in Default_Zoom: -100 fits the page,
    ''' -200 fits its width, others are percentages
    ''' </summary>
    Private Shared ReadOnly g_aZoom() As Single = {-100, -200, 50, 75, 100, 150, 200}

    Public Sub New()
        Dim tbl As New TableLayoutPanel With {.Dock = DockStyle.Fill, .ColumnCount = 2}
        tbl.ColumnStyles.Add(New ColumnStyle(SizeType.AutoSize))
        tbl.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100))
        ' Each combo's Tag holds the name of the setting it edits.
        cmbPageSize = New ComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList, .Width = 220, .Tag = "Page_Size"}
        cmbZoom = New ComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList, .Width = 220, .Tag = "Default_Zoom"}
        tbl.Controls.Add(New Label With {.Text = "[Config_Page_Size]", .AutoSize = True, .Anchor = AnchorStyles.Left}, 0, 0)
        tbl.Controls.Add(cmbPageSize, 1, 0)
        tbl.Controls.Add(New Label With {.Text = "[Config_Default_Zoom]", .AutoSize = True, .Anchor = AnchorStyles.Left}, 0, 1)
        tbl.Controls.Add(cmbZoom, 1, 1)
        tbl.RowCount = 3
        Controls.Add(tbl)
    End Sub

    Public Overrides Sub OnDisplay()
        MyBase.OnDisplay()
        m_bolFilling = True
        Try
            If cmbPageSize.Items.Count = 0 Then
                ' Entries are added only once, and their order fixes what each index means. For
                ' page size, 0 is unset, 1 is A4 portrait and 2 is A4 landscape. For zoom, 0 is
                ' unset, followed by one entry per g_aZoom element in the same order.
                cmbPageSize.Items.AddRange({Strings.Item("Config_Default", False), Strings.Item("Config_Page_A4Portrait", False), Strings.Item("Config_Page_A4Landscape", False)})
                cmbZoom.Items.Add(Strings.Item("Config_Default", False))
                cmbZoom.Items.AddRange({Strings.Item("Config_Zoom_Fit", False), Strings.Item("Config_Zoom_FitWidth", False)})
                ' Starts at 2 because the first two zoom values are shown by the fit texts just
                ' added; the rest become labels such as "75%".
                For intIndex As Integer = 2 To g_aZoom.Length - 1
                    cmbZoom.Items.Add(g_aZoom(intIndex).ToString & "%")
                Next
            End If
            ' Only this level's own value is shown; unset means the level below decides
            Dim szPage As SizeF = m_objConfig.ReadSize(Config.Page_Size)
            If szPage.IsEmpty Then
                cmbPageSize.SelectedIndex = 0
            Else
                ' Any stored size, not only A4, is matched by its shape: wider than tall shows
                ' landscape, otherwise portrait, so a square size shows portrait.
                cmbPageSize.SelectedIndex = If(szPage.Width > szPage.Height, 2, 1)
            End If
            ' The combo index is the g_aZoom index plus one, so a stored 150 is found at index 5
            ' and shown as entry 6. A stored value that is not in g_aZoom gives IndexOf -1, so
            ' entry 0 (unset) is shown.
            cmbZoom.SelectedIndex = If(m_objConfig.HasValue(Config.Default_Zoom), Array.IndexOf(g_aZoom, m_objConfig.ReadSingle(Config.Default_Zoom)) + 1, 0)
        Finally
            m_bolFilling = False
        End Try
    End Sub

    Private Sub cmbPageSize_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbPageSize.SelectedIndexChanged
        If m_bolFilling Then Exit Sub
        Select Case cmbPageSize.SelectedIndex
            ' Landscape is stored as A4 with Geometry.Flip applied. Index 0, or -1 with nothing
            ' selected, removes the value so that a level below decides.
            Case 1 : m_objConfig.Write(Config.Page_Size, Page.A4)
            Case 2 : m_objConfig.Write(Config.Page_Size, Geometry.Flip(Page.A4))
            Case Else : m_objConfig.RemoveValue(Config.Page_Size)
        End Select
        WrittenToCurrent()
    End Sub

    Private Sub cmbZoom_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbZoom.SelectedIndexChanged
        If m_bolFilling Then Exit Sub
        ' Index 0 and -1 remove the value. Any other entry maps back one place; for example, entry
        ' 2 stores -200 (fit width).
        If cmbZoom.SelectedIndex <= 0 Then
            m_objConfig.RemoveValue(Config.Default_Zoom)
        Else
            m_objConfig.Write(Config.Default_Zoom, g_aZoom(cmbZoom.SelectedIndex - 1))
        End If
        WrittenToCurrent()
    End Sub

End Class
