Public Class cfgKeys
    Inherits ConfigPage

End Class
