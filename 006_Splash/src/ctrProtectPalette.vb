''' <summary>
''' Gives each of the six protection checkboxes a tooltip whose text is fetched from Strings by its
''' key, all attached to the one ToolTip the caller passes in.
''' </summary>
Public Class ctrProtectPalette

    ''' <summary>
    ''' As an override, it runs when the caller invokes SetToolTips, and the passed ToolTip holds
    ''' every assignment.
    ''' </summary>
    Public Overrides Sub SetToolTips(ByVal tt As ToolTip)
        tt.SetToolTip(chkAllowCreate, Strings.Item("Protect_Allow_CreateWithin", False))
        tt.SetToolTip(chkAllowResize, Strings.Item("Protect_Allow_Resize", False))
        tt.SetToolTip(chkProtectShape, Strings.Item("Protect_Shape", False))
        tt.SetToolTip(chkAllowColour, Strings.Item("Protect_Allow_Colour", False))
        tt.SetToolTip(chkAllowMove, Strings.Item("Protect_Allow_Move", False))
        tt.SetToolTip(chkAllowText, Strings.Item("Protect_Allow_Text", False))
    End Sub
End Class
