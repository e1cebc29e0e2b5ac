Public Class cfgCustomPalettes
    Inherits ConfigPage

End Class
