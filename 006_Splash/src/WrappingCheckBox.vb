Public Class WrappingCheckBox
    Inherits System.Windows.Forms.CheckBox

End Class
