Public Module Menus
End Module
