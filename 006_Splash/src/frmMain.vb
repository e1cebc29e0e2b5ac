''' <summary>
''' The editor: the document's pages in a view, with the palettes of tools and verbs.
''' </summary>
Public Class frmMain
    Inherits Form
End Class
