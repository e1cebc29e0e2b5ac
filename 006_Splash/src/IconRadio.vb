Public Class IconRadio
    Inherits System.Windows.Forms.Control

End Class
