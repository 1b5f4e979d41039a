Namespace Tormevo.Model.Lookup
    ''' <summary>
    ''' Vendor Communication Template Type lookup value, as the view models read it.
    ''' </summary>
    Public Class VendorCommunicationTemplateType
        Inherits LookupBase

        Public Property LastModifiedDate As Date
        Public Property LastModifiedByAppUserID As Integer
    End Class
End Namespace
