Public Class frmDownloadProgress
    Inherits Form
End Class
