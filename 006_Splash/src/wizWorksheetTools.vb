Public Class wizWorksheetTools
    Inherits System.Windows.Forms.UserControl

End Class
