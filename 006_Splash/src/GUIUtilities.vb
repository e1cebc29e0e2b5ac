Public Module GUIUtilities
End Module
