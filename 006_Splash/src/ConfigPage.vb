''' <summary>
''' Basis for configuration pages
''' </summary>
<System.ComponentModel.ToolboxItem(False)> _
Public Class ConfigPage
    Inherits System.Windows.Forms.UserControl

    ' Properties
    ''' <summary>
    ''' Form that hosts the control
    ''' </summary>
    Friend Form As frmEditConfig

#Region "Public Interface"

    ''' <summary>
    ''' Call this if any setting changed
    ''' </summary>
    Protected Sub WrittenToCurrent()

        ' Form must be set before any setting changes, as every bound property here goes through
        ' it.
        Form.WrittenToCurrent()

    End Sub

    ''' <summary>
    ''' Overide this to be informed when the bound transaction or document changes
    ''' </summary>
    Public Overridable Sub OnLevelChanged()
    End Sub

    ''' <summary>
    ''' Overide this when the page is being displayed
    ''' </summary>
    Public Overridable Sub OnDisplay()
    End Sub

    ''' <summary>
    ''' Overide this when the page is being hidden
    ''' </summary>
    Public Overridable Sub OnHide()
    End Sub

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)

        MyBase.Dispose(disposing)

        ' Cleared only after the base dispose, so handlers raised while child controls are
        ' disposed can still reach the form. After this, every property but m_bolFilling fails.
        Me.Form = Nothing
    End Sub

#End Region

#Region "Bound Data"

    ''' <summary>
    ''' Current user
    ''' </summary>
    Protected ReadOnly Property m_eUser() As Users
        Get
            Return Form.m_eUser

        End Get

    End Property

    ''' <summary>
    ''' Associated config being modified
    ''' </summary>
    Protected ReadOnly Property m_objConfig() As Config
        Get
            Return Form.m_objConfig

        End Get

    End Property

    ''' <summary>
    ''' True if the page is loading controls; prevents write events
    ''' </summary>
    Protected Property m_bolFilling() As Boolean
        Get
            ' With no host form, whether before it is attached or after Dispose, this reports
            ' filling so that change handlers never try to write settings.
            If Me.Form Is Nothing Then
                Return True

            Else
                Return Form.m_bolFilling
            End If
        End Get
        Set(ByVal value As Boolean)

            ' Without a host form there is nowhere to store the flag, so the value is dropped.
            If Me.Form Is Nothing Then Exit Property

            Form.m_bolFilling = value

        End Set
    End Property

    ''' <summary>
    ''' Document providing items to be configured
    ''' </summary>
    Protected ReadOnly Property m_objDocument() As Document
        Get
            Return Form.m_objDocument

        End Get

    End Property

    ''' <summary>
    ''' Transaction providing items to be configured
    ''' </summary>
    Protected ReadOnly Property m_objTransaction() As Transaction
        Get
            Return Form.m_objTransaction

        End Get

    End Property

    ''' <summary>
    ''' Level of configuration being applied
    ''' </summary>
    Protected ReadOnly Property m_eLevel() As Config.Levels
        Get
            Return Form.m_eLevel

        End Get

    End Property

    ''' <summary>
    ''' All the settings applied to the transaction or document currently being configured
    ''' </summary>
    Protected ReadOnly Property m_objApplied() As AppliedConfig
        Get
            Return Form.m_objApplied

        End Get

    End Property

    ''' <summary>
    ''' All the settings applied to the subsequent transaction or document
    ''' </summary>
    Protected ReadOnly Property m_objSubsequentApplied() As AppliedConfig
        Get
            Return Form.m_objSubsequentApplied

        End Get

    End Property

    ''' <summary>
    ''' All the settings applied to the preceeding transaction or document
    ''' </summary>
    Protected ReadOnly Property m_objPreviousApplied() As AppliedConfig
        Get
            Return Form.m_objPreviousApplied

        End Get

    End Property

    ''' <summary>
    ''' All the settings applied by parent transactions/documents or the system
    ''' </summary>
    Protected ReadOnly Property m_objExcludingApplied() As AppliedConfig
        Get
            Return Form.m_objExcludingApplied
        End Get
    End Property

#End Region

#Region "Control Setup"

    ''' <summary>
    ''' Populates a tri-state checkbox and handles saving changes to it
    ''' </summary>
    ''' <param name="ctrCheckbox">Checkbox to finish off</param>
    ''' <param name="strKey">Registry key to manipulate</param>
    ''' <param name="bolDefault">System default</param>
    ''' <param name="bolAutoEvent">True to automatically set up an event handler</param>
    Protected Sub FillThreeCheck(ByVal ctrCheckbox As ThreeCheck, ByVal strKey As String, Optional ByVal bolDefault As Boolean = False, Optional ByVal bolAutoEvent As Boolean = False, Optional ByVal strExplicitKey As String = "")

        ' The nullable read leaves the override empty when the preceding level does not set the
        ' key.
        ctrCheckbox.OverrideState = Me.m_objPreviousApplied.ReadBooleanAsNullable(strKey)

        'Ok, now what about the default?...
        ctrCheckbox.DefaultState = Me.m_objExcludingApplied.ReadBoolean(strKey, bolDefault)

        'Next up, this needs an off button to revert to default. Unless this is the base level...
        ctrCheckbox.ExplicitOffMode = Not strExplicitKey = "" AndAlso Me.m_objConfig.ReadBoolean(strExplicitKey) = TriState.True

        'Then we need to set up the state
        ctrCheckbox.State = Me.m_objConfig.ReadBoolean(strKey)

        ' The key is kept in Tag, so refilling the same checkbox with the same key does not attach
        ' a second handler that would write every change twice.
        If bolAutoEvent And Not CStr(ctrCheckbox.Tag) = strKey Then
            ctrCheckbox.Tag = strKey
            AddHandler ctrCheckbox.UserChangedState, AddressOf AutoThreeCheck
        End If

    End Sub

    Private Sub AutoThreeCheck(ByVal sender As Object, ByVal e As System.EventArgs)

        With CType(sender, ThreeCheck)
            ' The key comes from Tag, set when the handler was attached, so one handler serves
            ' every auto-wired checkbox.
            Me.m_objConfig.WriteBooleanAsTriState(CType(.Tag, String), .State)

            Me.WrittenToCurrent()

        End With

    End Sub

    ''' <summary>
    ''' Populates a config combo box
    ''' </summary>
    ''' <param name="ctrCombo">The combo box to populate</param>
    ''' <param name="strKey">The registry key to bind to</param>
    ''' <param name="eSysDefault">The system's default option</param>
    Protected Sub FillConfigCombo(ByVal ctrCombo As ConfigCombo, ByVal strKey As String, ByVal eSysDefault As Integer)

        ctrCombo.DefaultValue = m_objExcludingApplied.ReadInteger(strKey, eSysDefault)
        ' Integer.MinValue is passed as the fallback so that a key unset at this level can be told
        ' apart from a real option.
        ctrCombo.Value = m_objConfig.ReadInteger(strKey, Integer.MinValue)
        ' A setting overridden elsewhere is locked here.
        ctrCombo.Locked = Form.SettingOverridden(strKey)

    End Sub

    ''' <summary>
    ''' Enables or disables a document only config control
    ''' </summary>
    ''' <param name="ctr">Control to be activated or deactivated</param>
    ''' <param name="ctrInfo">Control to provide a tool tip about the enabled state</param>
    Protected Sub ApplyDocumentBothOnly(ByVal ctr As System.Windows.Forms.Control, ByVal ctrInfo As System.Windows.Forms.PictureBox)

        'If the level is system, disable the control
        If Me.m_eLevel = Config.Levels.System Then
            ctr.Enabled = False
            ctrInfo.Visible = True
            ' The icon and tool tip explain why the control is disabled at system level.
            Form.ttMain.SetToolTip(ctrInfo, Strings.Item("Config_Document_Both_Only", False))

        Else
            ctr.Enabled = True
            ctrInfo.Visible = False

        End If

    End Sub

#End Region

End Class
