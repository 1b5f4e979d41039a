Namespace Tormevo.Model

    ''' <summary>
    ''' Duplicate owner record, as the view models read it.
    ''' </summary>
    Public Class DuplicateOwner
        Inherits ModelBase

        Public Property FirstName As String
        Public Property LastName As String
        Public Property PhoneNumber As String
        Public Property VendorID As Integer
        Public Property VendorName As String

    End Class

End Namespace
