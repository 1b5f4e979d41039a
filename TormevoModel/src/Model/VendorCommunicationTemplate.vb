Namespace Tormevo.Model
    ''' <summary>
    ''' Vendor Communication Template record, as the view models read it.
    ''' </summary>
    Public Class VendorCommunicationTemplate
        Inherits ModelBase

        Public Property Location As String
        Public Property Name As String
        Public Property PrintOnly As Boolean?
        Public Property ctVendorCommunicationTemplateTypeID As Integer
        Public Property Description As String
        Public Property IsActive As Boolean
    End Class
End Namespace
