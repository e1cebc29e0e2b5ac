' Opening page of the full-worksheet wizard, where the user picks A4 or screen sizing. Display
' copies the A4 flag from the WizardWorksheetFull state into the two radio buttons and sets the
' sidebar image and text. Commit writes the A4 choice back and passes on a wizWorksheetTools page
' as the next page.
Option Strict On
Imports Splash.Core

<System.ComponentModel.ToolboxItem(False)>
Public Class wizWorksheetStart
    Implements IWizardPage

    Private m_objState As WizardWorksheetFull

    Public Function Commit(ByVal objExistingNext As IWizardPage) As IWizardPage Implements IWizardPage.Commit

        ' If there's no next-page assigned, or it's the wrong one, set it

        If Not TypeOf objExistingNext Is wizWorksheetTools Then
            objExistingNext = New wizWorksheetTools
        End If

        ' Only rdoA4 is read, since Display sets the two buttons to opposite values.
        m_objState.A4 = rdoA4.Checked

        ' Return the page to use as the next one

        Return objExistingNext

    End Function

    Public Sub Display(ByVal objState As WizardState) Implements IWizardPage.Display

        m_objState = DirectCast(objState, WizardWorksheetFull)

        rdoA4.Checked = m_objState.A4
        rdoScreen.Checked = Not m_objState.A4

        objState.Image = My.Resources.AM.Start_Create_Custom
        objState.Explain = Strings.Item("WizardWorksheetFull_SideBar", False)

    End Sub

    Public Sub Hiding() Implements IWizardPage.Hiding
    End Sub

    Public ReadOnly Property IsLast As Boolean Implements IWizardPage.IsLast
        Get
            Return False
        End Get
    End Property

    ''' <summary>
    ''' Clicking either label selects its matching radio button.
    ''' </summary>
    Private Sub lblA4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lblA4.Click
        rdoA4.Checked = True
    End Sub

    Private Sub lblScreen_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lblScreen.Click
        rdoScreen.Checked = True
    End Sub

End Class
