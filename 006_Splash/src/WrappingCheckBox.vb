''' <summary>
''' A check box whose text wraps onto further lines within its width when AutoSize is on
''' </summary>
Public Class WrappingCheckBox
    Inherits System.Windows.Forms.CheckBox

    ''' <summary>
    ''' Space taken by the box itself, left of the text
    ''' </summary>
    Private Const BOXWIDTH As Integer = 20

    Public Overrides Function GetPreferredSize(proposedSize As Size) As Size
        Dim intWidth As Integer = If(proposedSize.Width > 1 AndAlso proposedSize.Width < Integer.MaxValue, proposedSize.Width, If(Dock = DockStyle.None AndAlso Parent IsNot Nothing, Parent.ClientSize.Width - Left, Width))
        Dim intTextWidth As Integer = Math.Max(1, intWidth - BOXWIDTH - Padding.Horizontal)
        Dim szText As Size = TextRenderer.MeasureText(Text, Font, New Size(intTextWidth, Integer.MaxValue), TextFormatFlags.WordBreak)
        Return New Size(intWidth, Math.Max(szText.Height, Font.Height) + Padding.Vertical + 4)
    End Function

    Protected Overrides Sub OnSizeChanged(e As EventArgs)
        MyBase.OnSizeChanged(e)
        ' A new width can change the number of lines
        If AutoSize AndAlso Parent IsNot Nothing Then Parent.PerformLayout(Me, "Size")
    End Sub

End Class
