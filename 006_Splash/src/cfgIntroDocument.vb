Public Class cfgIntroDocument
    Inherits ConfigPage

End Class
