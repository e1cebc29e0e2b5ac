''' <summary>
''' Speech settings (user level only): whether to speak, and the voice, volume, speed and pitch
''' </summary>
Public Class cfgSpeech
    Inherits ConfigPage

    ''' <summary>
    ''' These boxes are filled through FillThreeCheck in OnDisplay.
    ''' </summary>
    Private ReadOnly chkUseSpeech As ThreeCheck
    Private ReadOnly chkSpeakSelected As ThreeCheck
    Private ReadOnly chkDescribeRightClick As ThreeCheck
    Private ReadOnly chkSpeakInstructions As ThreeCheck
    Private WithEvents cmbVoice As ComboBox
    Private WithEvents trkVolume As TrackBar
    Private WithEvents trkSpeed As TrackBar
    Private WithEvents trkPitch As TrackBar
    Private WithEvents btnTest As Button

    ''' <summary>
    ''' Rows are added in call order: each AddCheck or AddRow call places its controls at the
    ''' current RowCount and then increases it, so the test button lands on the row after the pitch
    ''' slider.
    ''' </summary>
    Public Sub New()
        Dim tbl As New TableLayoutPanel With {.Dock = DockStyle.Fill, .ColumnCount = 2, .AutoScroll = True}
        tbl.ColumnStyles.Add(New ColumnStyle(SizeType.AutoSize))
        tbl.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100))
        chkUseSpeech = AddCheck(tbl, "Use_Speech")
        chkSpeakSelected = AddCheck(tbl, "Speak_Selected")
        chkDescribeRightClick = AddCheck(tbl, "Describe_Right_Click")
        chkSpeakInstructions = AddCheck(tbl, "Speak_Instructions")
        ' Each control's Tag is the name of its setting; trk_ValueChanged writes under the
        ' slider's Tag.
        cmbVoice = New ComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList, .Dock = DockStyle.Fill, .Tag = "Speech_Voice"}
        AddRow(tbl, "[Config_Speech_Voice]", cmbVoice)
        ' Volume runs from 0 to 100, while speed and pitch run from -10 to 10 with 0 in the
        ' middle, matching the defaults read in OnDisplay.
        trkVolume = New TrackBar With {.Minimum = 0, .Maximum = 100, .TickFrequency = 10, .Dock = DockStyle.Fill, .Tag = "Speech_Volume"}
        AddRow(tbl, "[Config_Speech_Volume]", trkVolume)
        trkSpeed = New TrackBar With {.Minimum = -10, .Maximum = 10, .Dock = DockStyle.Fill, .Tag = "Speech_Speed"}
        AddRow(tbl, "[Config_Speech_Speed]", trkSpeed)
        trkPitch = New TrackBar With {.Minimum = -10, .Maximum = 10, .Dock = DockStyle.Fill, .Tag = "Speech_Pitch"}
        AddRow(tbl, "[Config_Speech_Pitch]", trkPitch)
        btnTest = New Button With {.Text = "[Config_Speech_Test]", .AutoSize = True}
        tbl.Controls.Add(btnTest, 1, tbl.RowCount)
        tbl.RowCount += 1
        Controls.Add(tbl)
    End Sub

    Private Shared Function AddCheck(tbl As TableLayoutPanel, strKey As String) As ThreeCheck
        ' The text is a bracketed key built from the setting name; for example, "Use_Speech" gives
        ' "[Config_Use_Speech]". The box spans both columns.
        Dim chk As New ThreeCheck With {.Text = "[Config_" & strKey & "]", .Dock = DockStyle.Fill, .Height = 24}
        tbl.Controls.Add(chk, 0, tbl.RowCount)
        tbl.SetColumnSpan(chk, 2)
        tbl.RowCount += 1
        Return chk
    End Function

    Private Shared Sub AddRow(tbl As TableLayoutPanel, strLabel As String, ctr As Control)
        tbl.Controls.Add(New Label With {.Text = strLabel, .AutoSize = True, .Anchor = AnchorStyles.Left}, 0, tbl.RowCount)
        tbl.Controls.Add(ctr, 1, tbl.RowCount)
        tbl.RowCount += 1
    End Sub

    Public Overrides Sub OnDisplay()
        MyBase.OnDisplay()
        m_bolFilling = True
        Try
            FillThreeCheck(chkUseSpeech, Config.Use_Speech, False, True)
            FillThreeCheck(chkSpeakSelected, Config.Speak_Selected, False, True)
            FillThreeCheck(chkDescribeRightClick, Config.Describe_Right_Click, False, True)
            FillThreeCheck(chkSpeakInstructions, Config.Speak_Instructions, False, True)
            ' Unlike the fixed lists, the voice list is rebuilt on every display: the default
            ' entry first, then the speech engine's voices if there is an engine.
            cmbVoice.Items.Clear()
            cmbVoice.Items.Add(Strings.Item("Config_Speech_DefaultVoice", False))
            If Misc.AM.Speech IsNot Nothing Then cmbVoice.Items.AddRange(Misc.AM.Speech.Voices.ToArray)
            ' Selects the applied voice by name. A name that is not in the list falls back to
            ' entry 0, because IndexOf gives -1 and Math.Max makes it 0.
            cmbVoice.SelectedIndex = Math.Max(0, cmbVoice.Items.IndexOf(If(m_objApplied.ReadString(Config.Speech_Voice), "")))
            ' Values come from m_objApplied, so a value set at another level is shown too. The
            ' defaults are full volume and middle speed and pitch.
            trkVolume.Value = m_objApplied.ReadInteger(Config.Speech_Volume, 100)
            trkSpeed.Value = m_objApplied.ReadInteger(Config.Speech_Speed, 0)
            trkPitch.Value = m_objApplied.ReadInteger(Config.Speech_Pitch, 0)
        Finally
            m_bolFilling = False
        End Try
    End Sub

    Private Sub cmbVoice_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbVoice.SelectedIndexChanged
        If m_bolFilling Then Exit Sub
        ' The first entry is the default voice, stored as no value
        m_objConfig.Write(Config.Speech_Voice, If(cmbVoice.SelectedIndex <= 0, Nothing, CStr(cmbVoice.SelectedItem)))
        WrittenToCurrent()
    End Sub

    Private Sub trk_ValueChanged(sender As Object, e As EventArgs) Handles trkVolume.ValueChanged, trkSpeed.ValueChanged, trkPitch.ValueChanged
        If m_bolFilling Then Exit Sub
        ' One handler serves all three sliders, and the sender's Tag names the setting to write;
        ' for example, trkPitch writes Speech_Pitch.
        Dim trk As TrackBar = CType(sender, TrackBar)
        m_objConfig.Write(CStr(trk.Tag), trk.Value)
        WrittenToCurrent()
    End Sub

    Private Sub btnTest_Click(sender As Object, e As EventArgs) Handles btnTest.Click
        ' Spoken with the settings as now chosen
        Misc.AM.Speech?.Speak(Strings.Item("Config_Speech_Sample", False), m_objApplied)
    End Sub

End Class
