Public Module Misc
End Module
