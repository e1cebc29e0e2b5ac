''' <summary>
''' Edits shape-related settings at one configuration level through three-state checkboxes, a
''' radius-step number box and ruler-tick radio buttons. OnLevelChanged loads every control from
''' m_objConfig and the applied layers while m_bolFilling is set, so the change handlers skip
''' writing during the load. Afterwards the handlers write user edits into m_objConfig and then call
''' WrittenToCurrent.
''' </summary>
Public Class cfgShapeSettings

    Public Sub New()
        InitializeComponent()
        ' Each button's Tag holds the tick count it selects: it is compared as text when loading
        ' and converted to an integer in the handler.
        m_aRulerRadio = New RadioButton() {rdoRulerDefault, rdoRuler1, rdoRuler2, rdoRuler5, rdoRuler10, rdoRulerDefault}
    End Sub

    Private m_aRulerRadio() As RadioButton

    Public Overrides Sub OnLevelChanged()
        MyBase.OnLevelChanged()

        ' Set so the handlers ignore the changes made while filling; the Finally clears it even if
        ' a read throws.
        m_bolFilling = True
        Try
            FillThreeCheck(chkNumberGridSingle, "NumberGrid_Single", False, True, "")
            FillThreeCheck(chkDecimalBetween, "Decimal_Between", True, True, "")

            ApplyDocumentBothOnly(chkDecimalBetween, infoDecimalBetween)
            FillThreeCheck(chkNumberGridMoveMouse, "NumberGrid_MouseMove", True, True, "")
            FillThreeCheck(chkHundredGridZero, "HundredGrid_Zero", False, True, "")
            FillThreeCheck(chkNumberLineTail, "NumberLine_Tail", False, True, "")
            FillThreeCheck(chkNumberLineSound, "NumberLine_Sound", False, True, "")
            FillThreeCheck(chkSplatterShapeOnly, "Splatter_ShapeOnly", False, True, "")
            FillThreeCheck(chkTransformCopy, "Transform_Copy", False, True, "")
            FillThreeCheck(chkTallyGrid, "Tally_AlwaysGrid", True, True, "")

            Try
                ' Falls back to 1 if the read or the assignment fails, such as a value outside the
                ' control's range.
                nudRadiusStep.Value = CDec(m_objApplied.ReadSingle("Radius_Step", 1))
            Catch ex As Exception
                nudRadiusStep.Value = 1
            End Try

            ' A missing key reads as 0, which checks the button tagged "0"; the handler removes
            ' the key for that same tag.
            Dim intTick As Integer = m_objConfig.ReadInteger("Ruler_Ticks", 0)
            For Each rdoRuler As RadioButton In m_aRulerRadio
                rdoRuler.Checked = (rdoRuler.Tag.ToString = intTick.ToString)
            Next
            ' The label shows the tick count inherited from the previous level, or 1 if none sets
            ' it.
            rdoRulerDefault.Text = Strings.Item("Config_Default", False) & " (" & m_objPreviousApplied.ReadInteger("Ruler_Ticks", 1).ToString & ")"

            ' The radius step can only be edited when no earlier level sets it.
            pnlRadiusStep.Enabled = Not m_objPreviousApplied.HasValue("Radius_Step")
            lblRadiusStepNote.Visible = pnlRadiusStep.Enabled

            chkNumberLineTail.Visible = frmEditConfig.Advanced
        Finally

            m_bolFilling = False
        End Try
    End Sub

    Public Overrides Sub OnDisplay()
        MyBase.OnDisplay()

        ' This option shows only at the document-user level.
        chkSplatterShapeOnly.Visible = (m_eLevel = Config.Levels.DocumentUser)
    End Sub

    Private Sub nudRadiusStep_ValueChanged(sender As System.Object, e As System.EventArgs) Handles nudRadiusStep.ValueChanged
        If Not m_bolFilling Then
            ' Example: if later layers resolve to 1 and the user picks 1, the key is removed
            ' rather than storing a redundant 1.
            Dim sglPrevious As Single = m_objSubsequentApplied.ReadSingle("Radius_Step", 1)
            If Convert.ToSingle(nudRadiusStep.Value) = sglPrevious Then
                m_objConfig.RemoveValue("Radius_Step")
            Else
                m_objConfig.Write("Radius_Step", Convert.ToSingle(nudRadiusStep.Value))
            End If
            WrittenToCurrent()
        End If
    End Sub

    Private Sub rdoRuler1_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles rdoRulerDefault.CheckedChanged, rdoRuler10.CheckedChanged, rdoRuler5.CheckedChanged, rdoRuler2.CheckedChanged, rdoRuler1.CheckedChanged
        If Not m_bolFilling Then
            Dim rdoThis As RadioButton = CType(sender, RadioButton)
            ' Both the button being cleared and the one being checked raise this event, and only
            ' the checked one writes.
            If (rdoThis.Checked) Then
                Dim intRuler As Integer = CInt(rdoThis.Tag)
                If intRuler = 0 Then
                    m_objConfig.RemoveValue("Ruler_Ticks")
                Else
                    m_objConfig.Write("Ruler_Ticks", intRuler)
                End If
            End If
            WrittenToCurrent()
        End If
    End Sub

End Class
