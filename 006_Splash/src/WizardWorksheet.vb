Option Strict On

Imports Splash.Core
Public MustInherit Class WizardWorksheet
    Inherits WizardState

    Public Document As Document

    Public Sub New(ByVal objDocument As Document)

        MyBase.New()

        ' Stored before the settings calls, so the field is already set even if either call
        ' throws.
        Me.Document = objDocument

        ' Force the creation of certain settings

        Call objDocument.GetCreateUserSettings(New Transaction)
        ' Each settings call gets its own new Transaction rather than sharing one.
        Call objDocument.GetCreateBothSettings(New Transaction)

    End Sub

End Class
