''' <summary>
''' Declares a public class whose body here is empty, adding no members or behavior.
''' </summary>
Public Class ctrSocketsPalette

End Class
