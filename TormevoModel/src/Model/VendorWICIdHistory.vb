Namespace Tormevo.Model
    ''' <summary>
    ''' Vendor WICId History record, as the view models read it.
    ''' </summary>
    Public Class VendorWICIdHistory
        Inherits ModelBase

        Public Property CreatedByAppUser As AppUser
        Public Property VendorID As Integer
        Public Property VendorWICId As String
    End Class
End Namespace
