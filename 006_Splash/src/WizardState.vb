Public MustInherit Class WizardState

End Class
