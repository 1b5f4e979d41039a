' Exception for a requested quantity that exceeds the inventory on hand. It has a default message,
' and the overloads forward a caller's message and an optional inner exception to the base.
Namespace Exceptions
    <Serializable>
    Public Class InsufficientOnHandInventoryException : Inherits Exception

        Sub New()
            MyBase.New("Product Inventory Quantity On Hand wasn't >= Quantity requested.")
        End Sub

        Sub New(ByVal Message As String)
            MyBase.New(Message)
        End Sub

        Sub New(ByVal Message As String, InnerException As System.Exception)
            MyBase.New(Message, InnerException)
        End Sub
    End Class
End Namespace
