Namespace Tormevo.Model
    ''' <summary>
    ''' Staff Event record, as the view models read it.
    ''' </summary>
    Public Class StaffEvent
        Inherits ModelBase

        Public Property ScheduledDate As Date
        Public Property StaffEventAssets As List(Of StaffEventAsset)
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
        Public Property IsActive As Boolean
        Public Property StaffEventStatusID As Integer?
        Public Property StaffEventStatus As Lookup.StaffEventStatus

        ''' <summary>When the event starts and ends: its scheduled date at the scheduled times.</summary>
        Public ReadOnly Property StartTime As Date
            Get
                Return ScheduledDate.Date.Add(ScheduledStartTime)
            End Get
        End Property

        Public ReadOnly Property EndTime As Date
            Get
                Return ScheduledDate.Date.Add(ScheduledEndTime)
            End Get
        End Property

        ''' <summary>The training event with its attendees, representatives and scanned documents.</summary>
        Public Shared Function GetTrainingEvent(ID As Integer) As StaffEvent
            Return DataServicesFactory.GetAppointmentDataService().GetStaffEventByID(ID)
        End Function

        Public Shared Function GetTrainingEvent2(ID As Integer) As StaffEvent
            Return GetTrainingEvent(ID)
        End Function

        Public Function GetTrainingEventScannedDocuments(ID As Integer) As StaffEvent
            Return GetTrainingEvent(ID)
        End Function

        ''' <summary>
        ''' The vendor training events from today on that still have seats left, with their
        ''' registrations; given vendors, only those vendors' registrations are carried.
        ''' </summary>
        Public Shared Function GetFutureOpenVendorTrainingEvents(Optional VendorIDs As IEnumerable(Of Integer) = Nothing) As List(Of StaffEvent)
            Return DataServicesFactory.GetAppointmentDataService().GetFutureOpenVendorTrainingEvents(If(VendorIDs Is Nothing, New List(Of Integer), VendorIDs.ToList()))
        End Function

        ''' <summary>
        ''' The vendor training events from today on that still have seats left, which vendors
        ''' signing up for authorization training can join (the screen keeps the user's agency's).
        ''' </summary>
        Public Shared Function GetFutureOpenVendorAuthorizationTrainingEvents() As List(Of StaffEvent)
            Return GetFutureOpenVendorTrainingEvents()
        End Function

        ''' <summary>The vendor training events from today on that the vendor is registered for, in date order.</summary>
        Public Shared Function GetFutureVendorTrainingEventsByVendorID(VendorID As Integer) As List(Of VendorTrainingEventDisplay)
            Return DataServicesFactory.GetAppointmentDataService().GetFutureVendorTrainingEventsByVendorID(VendorID)
        End Function
    End Class
End Namespace
