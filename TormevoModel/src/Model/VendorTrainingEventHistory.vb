Namespace Tormevo.Model
    ''' <summary>
    ''' Vendor Training Event History record, as the view models read it.
    ''' </summary>
    Public Class VendorTrainingEventHistory
        Inherits ModelBase

        Public Property VendorID As Integer
        Public Property StaffEventID As Integer
        Public Property Registered As Boolean
        Public Property Attended As Boolean

        ''' <summary>Saves the vendor's registration (or its cancellation) for the training event; returns its ID.</summary>
        Public Shared Function AddOrUpdateVendorTrainingEventHistory(History As VendorTrainingEventHistory) As Integer
            Return DataServicesFactory.GetAppointmentDataService().SaveVendorTrainingEventHistory(History)
        End Function
    End Class
End Namespace
