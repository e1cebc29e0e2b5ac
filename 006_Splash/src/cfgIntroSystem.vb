Public Class cfgIntroSystem
    Inherits ConfigPage

End Class
