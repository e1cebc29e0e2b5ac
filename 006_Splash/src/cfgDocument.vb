Public Class cfgDocument
    Inherits ConfigPage

End Class
