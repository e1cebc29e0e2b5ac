''' <summary>
''' A link from a shape to another that it depends on (a splatter to the shapes around its area):
''' when that shape changes, the linked shape is recalculated. Kept by ID in files.
''' </summary>
Public Class Link

    Public ID As Guid
    Public Shape As Shape

    Public Sub New(ByVal objShape As Shape)
        Shape = objShape
        ID = objShape.ID
    End Sub

    Public Sub New(ByVal idShape As Guid)
        ID = idShape
    End Sub

End Class
