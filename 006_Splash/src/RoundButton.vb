Public Class RoundButton
    Inherits System.Windows.Forms.Control

End Class
