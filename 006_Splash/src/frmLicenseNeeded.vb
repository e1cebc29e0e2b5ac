Public Class frmLicenseNeeded
    Inherits Form
End Class
