Public Module Strings
End Module
