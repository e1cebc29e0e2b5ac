Public Class AppliedConfig
End Class
