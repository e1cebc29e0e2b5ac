Public Class cfgSpeech
    Inherits ConfigPage

End Class
