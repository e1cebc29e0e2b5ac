' Wraps a drop-down-only ComboBox in a control that maps each visible entry to an integer, keeping
' a parallel list of values whose indices match the combo's items. While AllowDefault is true,
' entry 0 is a default entry holding Int32.MinValue as a sentinel. Its text names the entry whose
' value equals DefaultValue. Code that changes the selection sets m_bolFilling around the change,
' so UserChangedValue reports only selections made by the user. Locking selects entry 0, disables
' the combo and keeps a square at the left edge free, where Paint draws a lock icon.
Imports System.Windows.Forms
Imports System.Drawing
Imports System.ComponentModel

''' <summary>
''' Making UserChangedValue the default event means double-clicking the control in the designer
''' creates a handler for it.
''' </summary>
<System.ComponentModel.DefaultEvent("UserChangedValue")> Public Class ConfigCombo
    Inherits System.Windows.Forms.Control

#Region "Shadow  m_cmb"

    'Selbsterstellendes Combobox, das nicht automatisch manipuliert werden darf
    Private WithEvents m_cmb As System.Windows.Forms.ComboBox

#End Region

#Region "ValueChanged Event"

    'Dieses Steuerelement löst ein ValueChanged-Ereignis aus,
    'das aber nicht ausgelöst wird, wenn diese Klasse den Wert
    'per Code programmatisch ändert, sondern nur, wenn der User
    'die Eingabe per GUI tätigt.

    Private m_bolFilling As Boolean = False
    ''' <summary>
    ''' Carries no arguments; handlers read Value or ValueDefaultResolved to get the new selection.
    ''' </summary>
    Public Event UserChangedValue()

    Private Sub m_cmb_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles m_cmb.SelectedIndexChanged
        If Not m_bolFilling Then RaiseEvent UserChangedValue()
    End Sub

#End Region

#Region "Constructor"

    Public Sub New()
        m_cmb = New System.Windows.Forms.ComboBox
        m_cmb.DropDownStyle = ComboBoxStyle.DropDownList
        Me.Controls.Add(m_cmb)
        ' Outside design mode the list starts with only the default entry, selected while
        ' m_bolFilling is set, so construction raises no UserChangedValue.
        If Not Me.DesignMode Then
            m_bolFilling = True
            m_cmb.Items.Add(Strings.Item("Config_Default", False))
            ' Sentinel for the default entry; Value returns it and ValueDefaultResolved replaces
            ' it with DefaultValue.
            m_aValues.Add(Int32.MinValue)
            m_cmb.SelectedIndex = 0
            m_bolFilling = False
        End If
        Me.SetAutoSizeMode(AutoSizeMode.GrowAndShrink)
    End Sub

#End Region

#Region "Positionierung"

    Private Sub ConfigCombo_BackColorChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.BackColorChanged
        m_cmb.BackColor = Me.BackColor
    End Sub

    Private Sub ConfigCombo_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Me.Paint
        If m_bolLocked Then
            ' The icon fills a square as tall as the control at its left edge, the same strip that
            ' Resize keeps free of the combo while locked.
            Using imgLock As Bitmap = My.Resources.AM.lock_24
                e.Graphics.DrawImage(imgLock, New Rectangle(0, 0, Me.Height, Me.Height))
            End Using
        End If
    End Sub

    Private Sub ConfigCombo_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        If m_bolLocked Then
            ' Example: a 200x24 control places the combo at x=24 with width 176, leaving the 24x24
            ' square for the lock icon.
            m_cmb.Bounds = New Rectangle(Me.Height, 0, Me.Width - Me.Height, Me.Height)
        Else
            m_cmb.Bounds = New Rectangle(0, 0, Me.Width, Me.Height)
        End If
    End Sub

    ' "Enabled" weitergeben
    Private Sub ConfigCombo_EnabledChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.EnabledChanged
        ' The combo is enabled only when the control is enabled and not locked; the Locked setter
        ' applies the same rule after it changes.
        m_cmb.Enabled = (Me.Enabled And Not m_bolLocked)
    End Sub

#End Region

#Region "Werte"

    ''' <summary>
    ''' Values in the same order as m_cmb.Items; every add, insert or removal must change both lists
    ''' so index i of one matches index i of the other.
    ''' </summary>
    Private m_aValues As New System.Collections.Generic.List(Of Integer)

    Private m_intDefault As Integer
    <System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    Public Property DefaultValue() As Integer
        Get
            Return m_intDefault
        End Get
        Set(ByVal value As Integer)
            m_intDefault = value
            ' In design mode, or with no default entry, only the number is stored; otherwise entry
            ' 0 is relabelled.
            If Not (Me.DesignMode Or Not m_bolAllowDefault) Then
                m_bolFilling = True
                ' Example: with entries Default (MinValue), Low (1) and High (2), setting 2 labels
                ' entry 0 as the default text plus " (High)"; a value with no entry gives " (?)".
                m_cmb.Items(0) = Strings.Item("Config_Default", False) & " (" & NameOfValue(value) & ")"
                m_bolFilling = False
            End If
        End Set
    End Property

    Private Function IndexOfValue(ByVal intValue As Integer) As Integer
        For c1 As Integer = 0 To m_aValues.Count - 1
            ' Linear search returning the first match, so with duplicate values only the earliest
            ' entry is ever found; -1 when absent.
            If m_aValues(c1) = intValue Then Return c1
        Next
        Return -1
    End Function

    Private Function NameOfValue(ByVal intValue As Integer) As String
        Dim intIndex As Integer = IndexOfValue(intValue)
        If intIndex < 0 Then
            Return "?"
        ElseIf intIndex = 0 AndAlso m_bolAllowDefault Then
            Return Strings.Item("Config_Default", False)
        Else
            Return CType(m_cmb.Items(intIndex), String)
        End If
    End Function

    <System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    Public Property Value() As Integer
        Get
            ' No selection reads as Int32.MinValue, the same as the default entry, so
            ' ValueDefaultResolved treats both as DefaultValue.
            If m_cmb.SelectedIndex < 0 Then
                Return Int32.MinValue
            Else
                Return m_aValues(m_cmb.SelectedIndex)
            End If
        End Get
        Set(ByVal value As Integer)
            ' A value with no entry is ignored and the current selection stays.
            Dim intIndex As Integer = IndexOfValue(value)
            If intIndex >= 0 Then
                m_bolFilling = True
                m_cmb.SelectedIndex = intIndex
                m_bolFilling = False
            End If
        End Set
    End Property

    Public ReadOnly Property ValueDefaultResolved() As Integer
        Get
            Dim intValue As Integer = Value
            ' Example: with DefaultValue 2, the default entry gives 2 and an entry with value 1
            ' gives 1.
            Return If(intValue = Int32.MinValue, m_intDefault, intValue)
        End Get
    End Property

#End Region

#Region "Design"

    Private m_bolLocked As Boolean = False

    <System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    Public Property Locked() As Boolean
        Get
            Return m_bolLocked
        End Get
        Set(ByVal value As Boolean)
            If Not m_bolLocked = value Then
                m_bolFilling = True
                m_bolLocked = value
                ' Locking selects entry 0, which is the default entry only while AllowDefault is
                ' true; unlocking leaves the selection as it is.
                If m_bolLocked Then m_cmb.SelectedIndex = 0
                m_bolFilling = False
                ' Resize is called directly so the combo moves out of or back into the lock strip
                ' without waiting for a size change.
                ConfigCombo_Resize(Me, Nothing)
                m_cmb.Enabled = (Me.Enabled And Not m_bolLocked)
            End If
        End Set
    End Property

    Private m_bolAllowDefault As Boolean = True
    <System.ComponentModel.DefaultValue(True)> Public Property AllowDefault() As Boolean
        Get
            Return m_bolAllowDefault
        End Get
        Set(ByVal value As Boolean)
            If Not m_bolAllowDefault = value Then
                ' In design mode only the flag is stored and the entries stay as they are.
                If Not Me.DesignMode Then
                    m_bolFilling = True
                    ' Both lists change at index 0 together. On insert, NameOfValue runs while
                    ' m_bolAllowDefault is still False, so a match at index 0 yields that real
                    ' entry's text, not the plain default label.
                    If value = False Then
                        'Remove "Default"
                        m_cmb.Items.RemoveAt(0)
                        m_aValues.RemoveAt(0)
                    Else
                        'Insert "Default"
                        m_cmb.Items.Insert(0, Strings.Item("Config_Default", False) & " (" & NameOfValue(m_intDefault) & ")")
                        m_aValues.Insert(0, Int32.MinValue)
                    End If
                    m_bolFilling = False
                End If
                m_bolAllowDefault = value
            End If
        End Set
    End Property

    <System.ComponentModel.Browsable(True)> _
    <System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Visible)> _
    Public Overloads Overrides Property AutoSize() As Boolean
        Get
            Return MyBase.AutoSize
        End Get
        Set(ByVal value As Boolean)
            MyBase.AutoSize = value
        End Set
    End Property

    Public Overrides Function GetPreferredSize(ByVal proposedSize As System.Drawing.Size) As System.Drawing.Size

        ' proposedSize wird ignoriert, weil das Steuerelement nur genügend Größe annehmen kann, um alle Elemente anzuzeigen. 

        If m_cmb.Items.Count = 0 Then
            ' Leere Liste muss eine sinnvolle Mindestgröße erhalten
            Return New Size(100, m_cmb.ItemHeight + 8)
        Else
            ' Breitestes Element suchen und Größe der Dropdown-Liste bestimmen
            Dim w1 As Integer = (From s As String In (From s As Object In m_cmb.Items Select CStr(s)) Select TextRenderer.MeasureText(s, m_cmb.Font).Width).Max
            ' Steuerelement muss Liste vollständig anzeigen, wenn sie gedroppt ist. Wenn ein Scrollbalken nötig ist, um alle Elemente anzuzeigen, wird dessen Breite berücksichtigen.
            w1 = Math.Max(w1, 25) ' mindestens wie dropdown-Knopf breit
            ' Example: a widest text of 80 pixels stays 80 (25 applies only to shorter texts),
            ' plus a 17-pixel scrollbar gives 97; the height is the item height plus 8.
            w1 += SystemInformation.VerticalScrollBarWidth
            Return New Size(w1, m_cmb.ItemHeight + 8)
        End If
    End Function

#End Region

    Public Sub AddItem(ByVal strTextID As String, ByVal intValue As Integer)
        ' The looked-up text has every "&" removed, and the value is appended in step, after any
        ' default entry.
        m_cmb.Items.Add(Strings.Item(strTextID, False).Replace("&", ""))
        m_aValues.Add(intValue)
    End Sub

End Class
