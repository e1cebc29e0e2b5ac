Public Module LinkFile
End Module
