Namespace Tormevo.Model
    ''' <summary>
    ''' Vendor Termination record, as the view models read it.
    ''' </summary>
    Public Class VendorTermination
        Inherits ModelBase

        Public Property ScannedDocuments As List(Of ScannedDocument)
        Public Property EffectiveTerminationDate As Date
        Public Property Comment As String
        Public Property lkVendorTerminationReasonID As Integer
        Public Property VendorID As Integer
    End Class
End Namespace
