Public Class frmPreview
    Inherits Form
End Class
