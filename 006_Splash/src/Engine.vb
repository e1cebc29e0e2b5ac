Public Module Engine
End Module
