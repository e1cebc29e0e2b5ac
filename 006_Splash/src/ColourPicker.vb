Public Class ColourPicker
    Inherits System.Windows.Forms.Control

End Class
