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

        Public Shared Function GetVendorTermination(ID As Integer) As VendorTermination
            Return DataServicesFactory.GetVendorDataservice().GetVendorTermination(ID)
        End Function

        ''' <summary>Saves the termination (new when ID is 0; IsOffline: working on the offline server); returns its ID.</summary>
        Public Shared Function AddOrUpdateVendorTermination(Termination As VendorTermination, IsOffline As Boolean) As Integer
            Return DataServicesFactory.GetVendorDataservice().SaveVendorTermination(Termination)
        End Function
    End Class
End Namespace
