''' <summary>
''' A vertical list of labels, one of which may be selected. Item N is Controls(N); hidden items take
''' no space.
''' </summary>
Public Class SelectionPanel
    Inherits System.Windows.Forms.Panel

    ''' <summary>
    ''' -1 means that no item is selected.
    ''' </summary>
    Private m_intSelectedIndex As Integer = -1
    Private m_colSelected As Color = SystemColors.Highlight
    Private m_colSelectedText As Color = SystemColors.HighlightText
    Private m_intMinimumItemHeight As Integer = 0

    ''' <summary>
    ''' Raised whenever SelectedIndex changes, by the user or by code
    ''' </summary>
    Public Event SelectedIndexChanged(sender As Object, e As EventArgs)
    ''' <summary>
    ''' Raised when the user clicks an item
    ''' </summary>
    Public Event UserSelected(sender As Object, e As EventArgs)

    ''' <summary>
    ''' True if clicking the selected item deselects it
    ''' </summary>
    Public Property ToggleSelection As Boolean = False

#Region "Properties"
    Public Property SelectedIndex As Integer
        Get
            Return m_intSelectedIndex
        End Get
        Set(value As Integer)
            ' Out-of-range values deselect instead of throwing: with 3 items, setting 5 (or -4)
            ' gives -1.
            If value < -1 OrElse value >= Controls.Count Then value = -1
            If value = m_intSelectedIndex Then Exit Property
            m_intSelectedIndex = value
            UpdateColours()
            ' ScrollControlIntoView moves the new selection into sight, because the panel may
            ' scroll.
            If value >= 0 Then ScrollControlIntoView(Controls(value))
            RaiseEvent SelectedIndexChanged(Me, EventArgs.Empty)
        End Set
    End Property

    Public Property SelectedColour As Color
        Get
            Return m_colSelected
        End Get
        Set(value As Color)
            m_colSelected = value
            UpdateColours()
        End Set
    End Property

    Public Property SelectedTextColour As Color
        Get
            Return m_colSelectedText
        End Get
        Set(value As Color)
            m_colSelectedText = value
            UpdateColours()
        End Set
    End Property

    Public Property MinimumItemHeight As Integer
        Get
            Return m_intMinimumItemHeight
        End Get
        Set(value As Integer)
            m_intMinimumItemHeight = value
            ' Item heights depend on the minimum, so the items are stacked again.
            PerformLayout()
        End Set
    End Property
#End Region

#Region "Items"
    ''' <summary>
    ''' Adds a text item; returns its label
    ''' </summary>
    Public Function AddLabel(strText As String) As Label
        Return AddItem(strText, Nothing)
    End Function

    ''' <summary>
    ''' Adds an item with an image to the left of the text; returns its label
    ''' </summary>
    Public Function AddWithImage(strText As String, img As Image) As Label
        Return AddItem(strText, img)
    End Function

    Private Function AddItem(strText As String, img As Image) As Label
        ' AutoSize is off because OnLayout sets each label's bounds itself.
        Dim lbl As New ItemLabel With {.Text = strText, .AutoSize = False, .TextAlign = ContentAlignment.MiddleLeft, .Cursor = Cursors.Hand, .Padding = New Padding(4, 2, 4, 2), .ItemImage = img}
        AddHandler lbl.Click, AddressOf Item_Click
        ' Hiding or showing an item, or changing its font, changes the stacked heights, so the
        ' panel lays the items out again.
        AddHandler lbl.VisibleChanged, Sub() PerformLayout()
        AddHandler lbl.FontChanged, Sub() PerformLayout()
        Controls.Add(lbl)
        ' The new item takes the unselected colours, and the selected item keeps its highlight.
        UpdateColours()
        Return lbl
    End Function

    Private Sub Item_Click(sender As Object, e As EventArgs)
        ' The index is the label's position in Controls, which is why item N must be Controls(N).
        Dim intIndex As Integer = Controls.IndexOf(CType(sender, Control))
        If intIndex = m_intSelectedIndex AndAlso ToggleSelection Then intIndex = -1
        SelectedIndex = intIndex
        ' This is raised even when the click leaves SelectedIndex unchanged, for example when
        ' clicking the selected item with ToggleSelection off.
        RaiseEvent UserSelected(Me, EventArgs.Empty)
    End Sub

    Private Sub UpdateColours()
        For intIndex As Integer = 0 To Controls.Count - 1
            Dim ctr As Control = Controls(intIndex)
            If intIndex = m_intSelectedIndex Then
                ctr.BackColor = m_colSelected
                ctr.ForeColor = m_colSelectedText
            Else
                ctr.BackColor = Color.Transparent
                ' Unselected items show the panel's own background and text colour.
                ctr.ForeColor = ForeColor
            End If
        Next
    End Sub

    Protected Overrides Sub OnLayout(levent As LayoutEventArgs)
        ' Items are stacked in the order they were added
        Dim intY As Integer = Padding.Top + AutoScrollPosition.Y
        Dim intWidth As Integer = ClientSize.Width - Padding.Horizontal
        For Each ctr As Control In Controls
            If Not ctr.Visible Then Continue For
            Dim intHeight As Integer = ctr.GetPreferredSize(New Size(intWidth, 0)).Height
            ' The height is the largest of the preferred height, the image height plus vertical
            ' padding, and MinimumItemHeight: text 16, image 24 with padding 2 + 2, and minimum 20
            ' give 28.
            If TypeOf ctr Is ItemLabel AndAlso CType(ctr, ItemLabel).ItemImage IsNot Nothing Then intHeight = Math.Max(intHeight, CType(ctr, ItemLabel).ItemImage.Height + ctr.Padding.Vertical)
            intHeight = Math.Max(intHeight, m_intMinimumItemHeight)
            ctr.SetBounds(Padding.Left, intY, intWidth, intHeight)
            intY += intHeight
        Next
        ' Subtracting the scroll offset again gives the full content height whatever the current
        ' scroll, so the scroll range is every visible item plus the bottom padding.
        AutoScrollMinSize = New Size(0, intY - AutoScrollPosition.Y + Padding.Bottom)
        MyBase.OnLayout(levent)
    End Sub
#End Region

    ''' <summary>
    ''' An item: its image, if any, at the left and the text beside it
    ''' </summary>
    Private Class ItemLabel
        Inherits Label

        Public ItemImage As Image

        Protected Overrides Sub OnPaint(e As PaintEventArgs)
            If ItemImage Is Nothing Then
                ' Without an image the item paints as an ordinary label.
                MyBase.OnPaint(e)
                Exit Sub
            End If
            Dim rct As Rectangle = ClientRectangle
            rct.Inflate(-Padding.Horizontal \ 2, -Padding.Vertical \ 2)
            ' The image keeps its own size and is centred vertically within the padded area.
            e.Graphics.DrawImage(ItemImage, rct.X, rct.Y + (rct.Height - ItemImage.Height) \ 2, ItemImage.Width, ItemImage.Height)
            ' The text begins 6 pixels right of the image, and its width shrinks by the same
            ' amount so it still ends at the right padding.
            rct.X += ItemImage.Width + 6
            rct.Width -= ItemImage.Width + 6
            ' WordBreak wraps long text within the space that is left, centred vertically.
            TextRenderer.DrawText(e.Graphics, Text, Font, rct, ForeColor, TextFormatFlags.VerticalCenter Or TextFormatFlags.Left Or TextFormatFlags.WordBreak)
        End Sub
    End Class

End Class
