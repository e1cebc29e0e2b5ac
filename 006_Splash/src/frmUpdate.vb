Public Class frmUpdate
    Inherits Form
End Class
