Namespace Tormevo.Model
    ''' <summary>
    ''' Nutrition Education Class record, as the view models read it.
    ''' </summary>
    Public Class NutritionEducationClass
        Inherits ModelBase

        Public Property ScheduledDate As Date
        Public Property ScheduledStartTime As TimeSpan
        Public Property NutritionEducationTopic As NutritionEducationTopic
        Public Property ScheduledEndTime As TimeSpan
        Public Property ctNutritionEducationClassModeID As Integer
        Public Property NutritionEducationClassAttendees As List(Of NutritionEducationClassAttendee)
        Public Property ClinicID As Integer
        Public Property WICStaffID As Integer?
        Public Property ActualMaxCapacity As Integer
        Public Property Capacity As Integer
        Public Property WICStaff As WICStaff
        Public Property ActualCapacity As Integer
        Public Property MaximumCapacity As Integer
        Public Property TopicID As Integer
        ''' <summary>
        ''' Per-family summaries for calendar display. Nothing in this class fills or reads them.
        ''' </summary>
        Public Property CalendarResourceClassFamilyDetails As List(Of CalendarResourceClassFamilyQuickInfo)
        ''' <summary>Where the class is held: an asset kept as a location.</summary>
        Public Property ClassLocation As Asset
        Public Property IsActive As Boolean
        Public Property NutritionEducationClassAssets As List(Of NutritionEducationClassAsset)

        ''' <summary>
        ''' Takes only the calendar day of ScheduledDate and adds ScheduledStartTime. A
        ''' ScheduledDate at 14:00 with a start of 09:30 gives 09:30 that day, not 23:30.
        ''' </summary>
        Public ReadOnly Property StartTime As Date
            Get
                Return ScheduledDate.Date.Add(ScheduledStartTime)
            End Get
        End Property

        ''' <summary>
        ''' Built the same way as StartTime. A ScheduledEndTime of 24 hours or more rolls into the
        ''' next day, and nothing here checks that EndTime falls after StartTime.
        ''' </summary>
        Public ReadOnly Property EndTime As Date
            Get
                Return ScheduledDate.Date.Add(ScheduledEndTime)
            End Get
        End Property

        ''' <summary>
        ''' Asks the factory for the appointment data service on every access instead of keeping
        ''' one. All the shared methods below call through it.
        ''' </summary>
        Private Shared ReadOnly Property Service As IAppointmentDataService
            Get
                Return DataServicesFactory.GetAppointmentDataService()
            End Get
        End Property

        Public Shared Function GetNutritionEducationClass(ID As Integer) As NutritionEducationClass
            ' Loads the class by its ID through the service and returns that object unchanged.
            Return Service.GetNutritionEducationClass(ID)
        End Function

        ''' <summary>
        ''' Sends the whole attendee list in one call and passes back the service's Boolean. The
        ''' attendee objects are not changed here.
        ''' </summary>
        Public Shared Function SaveOrUpdateNutritionEducationClassAttendee(Attendees As List(Of NutritionEducationClassAttendee)) As Boolean
            Return Service.SaveNutritionEducationClassAttendees(Attendees)
        End Function

        ''' <summary>
        ''' Cancels the family's (or only the individual's) attendance in the class, or with class ID 0
        ''' in every class from today on.
        ''' </summary>
        Public Shared Function CancelNutritionEducationClassForFamily(FamilyID As Integer, IndividualID As Integer?, NutritionEducationClassID As Integer) As Boolean
            ' Arguments go to the service unchanged. Nothing checks whether the individual belongs
            ' to the family.
            Return Service.CancelNutritionEducationClassForFamily(FamilyID, IndividualID, NutritionEducationClassID)
        End Function

        Public Shared Function UpdateNutritionEducationClass(NutritionEducationClassID As Integer, Mode As AppointmentModule.NutritionEducationClassMode) As NutritionEducationClass
            ' Passes only the class ID and the new mode. It returns the class object the service
            ' gives back rather than changing any existing instance.
            Return Service.UpdateNutritionEducationClassMode(NutritionEducationClassID, Mode)
        End Function

        Public Shared Function IsNutritionEducationClassScheduledForFamily(FamilyID As Integer) As Boolean
            ' Works per family, not per individual or per class.
            Return Service.IsNutritionEducationClassScheduledForFamily(FamilyID)
        End Function
    End Class
End Namespace
