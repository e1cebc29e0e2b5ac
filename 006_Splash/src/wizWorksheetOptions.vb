' Final page of the worksheet wizard, which writes the chosen options into the document held by
' the WizardWorksheet state when committed. Display must run first, because it captures the state
' that Commit later reads. Commit maps the protect box to a protection mode, turns palettes and
' the info line off only when their boxes are cleared, and sets typed answers on objDoc(0).
Option Strict On
Imports Splash.Core

<System.ComponentModel.ToolboxItem(False)>
Public Class wizWorksheetOptions
    Implements Splash.IWizardPage

    Private m_objState As WizardWorksheet

    Function Commit(ByVal objExistingNext As Splash.IWizardPage) As Splash.IWizardPage Implements Splash.IWizardPage.Commit

        Dim objDoc As Document = m_objState.Document
        ' IIf returns Object, so Option Strict requires the result to be cast back to
        ' ProtectionModes.
        objDoc.ProtectionMode = CType(IIf(chkProtect.Checked, Document.ProtectionModes.All, Document.ProtectionModes.AllowAll), Document.ProtectionModes)

        ' Only a cleared box writes False to these five palette keys; a checked box leaves any
        ' existing setting untouched instead of writing True.
        If Not chkPalettes.Checked Then

            objDoc.UserSettings.Write(Config.ShowPaletteKey(Parameters.FirstStyle), False)
            objDoc.UserSettings.Write(Config.ShowPaletteKey(Parameters.LineColour), False)
            objDoc.UserSettings.Write(Config.ShowPaletteKey(Parameters.LinePattern), False)
            objDoc.UserSettings.Write(Config.ShowPaletteKey(Parameters.MarkerType), False)
            objDoc.UserSettings.Write(Config.ShowPaletteKey(Parameters.FontSize), False)

        End If

        If Not chkInfoLine.Checked Then
            objDoc.UserSettings.Write(Config.Show_InfoMeasurement, False)
        End If

        objDoc(0).TypedAnswers = chkTypedAnswers.Checked

        objDoc = Nothing

    End Function

    Public Sub Display(objState As Splash.WizardState) Implements Splash.IWizardPage.Display

        m_objState = CType(objState, WizardWorksheet)
        objState.Image = My.Resources.AM.Wizard_Worksheet_Options

    End Sub

    Public Sub Hiding() Implements Splash.IWizardPage.Hiding
    End Sub

    Public ReadOnly Property IsLast As Boolean Implements Splash.IWizardPage.IsLast
        Get
            Return True
        End Get
    End Property

End Class
