''' <summary>
''' Order line item that adds an optional quantity to the inherited item.
''' </summary>
Public Class OrderItem
    Inherits Item
    Public Sub New()

    End Sub

    Public Property Quantity As Nullable(Of Integer)

End Class
