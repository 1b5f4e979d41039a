Namespace Tormevo.Model
    ''' <summary>
    ''' Staff Event record, as the view models read it.
    ''' </summary>
    Public Class StaffEvent
        Inherits ModelBase

        Public Property ScheduledDate As Date
        Public Property StaffEventAssets As String
        Public Property ScheduledStartTime As TimeSpan
        Public Property ScheduledEndTime As TimeSpan
        Public Property Title As String
        Public Property StaffEventStaffs As List(Of StaffEventStaff)
        Public Property LocationText As String
        Public Property Capacity As Integer
        Public Property Description As String
        Public Property VendorRepresentatives As List(Of VendorRepresentative)
        Public Property ClinicID As Integer?
        Public Property LocalAgencyID As Integer?
        Public Property ScannedDocuments As List(Of ScannedDocument)
        Public Property LocalAgency As LocalAgency
        Public Property StateAgencyID As Integer?
        Public Property VendorTrainingEventHistories As List(Of VendorTrainingEventHistory)
        Public Property OverbookingCapacity As Integer
        Public Property ctTrainingEventType As Lookup.TrainingEventType
        Public Property ctTrainingEventTypeID As Integer?
        Public Property StaffTrainingTypeID As Integer
    End Class
End Namespace
