Public Class WizardWorksheetFull
    Inherits WizardWorksheet

End Class
