Public Class frmErrorReport
    Inherits Form
End Class
