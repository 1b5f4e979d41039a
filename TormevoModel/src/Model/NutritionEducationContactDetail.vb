Namespace Tormevo.Model
    ''' <summary>
    ''' Nutrition Education Contact Detail record, as the view models read it.
    ''' </summary>
    Public Class NutritionEducationContactDetail
        Inherits ModelBase

        Public Property NutritionEducationTopicMethod As NutritionEducationTopicMethod
        ''' <summary>
        ''' CompletionDate, AppointmentDate, MissedDate and RefusedDate are plain Dates, so an unset
        ''' one is Date.MinValue.
        ''' </summary>
        Public Property CompletionDate As Date
        Public Property NutritionEducationStatus As Lookup.NutritionEducationStatus
        Public Property AppointmentDate As Date
        Public Property MissedDate As Date
        ''' <summary>
        ''' Nullable, so a detail can exist without a comment thread.
        ''' </summary>
        Public Property CommentThreadID As Integer?
        Public Property RefusedDate As Date
        ''' <summary>
        ''' Both the parent's ID and the parent object are kept. The same pairing holds for the
        ''' topic method and status below, and nothing syncs the two halves.
        ''' </summary>
        Public Property NutritionEducationContactID As Integer
        Public Property NutritionEducationContact As NutritionEducationContact
        Public Property Individual As Individual
        Public Property NutritionEducationTopicMethodID As Integer
        Public Property NutritionEducationStatusID As Integer
        ''' <summary>
        ''' Shared: the detail and a separate ContactDetailID go to the service together. It returns
        ''' the service's Integer without setting the detail's ID.
        ''' </summary>
        Public Shared Function SaveOrUpdateNutritionEducationContactDetail(ObjNutritionEducationContactDetail As NutritionEducationContactDetail, ContactDetailID As Integer) As Integer
            Return DataServicesFactory.GetAppointmentDataService().SaveOrUpdateNutritionEducationContactDetail(ObjNutritionEducationContactDetail, ContactDetailID)
        End Function
    End Class
End Namespace
