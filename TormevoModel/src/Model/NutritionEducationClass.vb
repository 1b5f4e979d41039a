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
        Public Shared Function SaveOrUpdateNutritionEducationClassAttendee(NutritionEducationClassAttendeeList As Object) As Boolean
            Return DataServicesFactory.GetAppointmentDataService().SaveOrUpdateNutritionEducationClassAttendee(NutritionEducationClassAttendeeList)
        End Function

        Public Shared Function UpdateNutritionEducationClass(ID As Integer, ClassMode As Integer) As NutritionEducationClass
            Return DataServicesFactory.GetAppointmentDataService().UpdateNutritionEducationClass(ID, ClassMode)
        End Function

        Public Property IsActive As Boolean

        Public Property CalendarResourceClassFamilyDetails As List(Of Object)'CalendarResourceClassFamilyQuickInfo)

        Public Property NutritionEducationClassAssets As List(Of Object)'NutritionEducationClassAsset)

        Public Property ClassLocation As Object

        Public Property StartTime As TimeSpan

        Public Property EndTime As TimeSpan

        Public Shared Function IsNutritionEducationClassScheduledForFamily(ID As Integer) As Boolean
            Return DataServicesFactory.GetAppointmentDataService().IsNutritionEducationClassScheduledForFamily(ID)
        End Function
    End Class
End Namespace
