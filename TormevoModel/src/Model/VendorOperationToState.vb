Namespace Tormevo.Model
    ''' <summary>
    ''' Vendor Operation To State record, as the view models read it.
    ''' </summary>
    Public Class VendorOperationToState
        Public Property StateID As Integer
        Public Property VendorOperationID As Integer
    End Class
End Namespace
