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
    End Class
End Namespace
