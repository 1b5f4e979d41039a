Namespace Tormevo.Model
    ''' <summary>
    ''' Nutrition Education Contact Refusal record, as the view models read it.
    ''' </summary>
    Public Class NutritionEducationContactRefusal
        Inherits ModelBase

        ''' <summary>
        ''' RefusedDate, CompletionDate, AppointmentDate and MissedDate are plain Dates, defaulting
        ''' to Date.MinValue when unset.
        ''' </summary>
        Public Property RefusedDate As Date
        Public Property RefusedComment As String
        ''' <summary>
        ''' The reason's ID and its lookup object (NutritionalEducationRefusedReason) are separate
        ''' properties, and nothing keeps them consistent.
        ''' </summary>
        Public Property NutritionalEducationRefusedReasonID As Integer
        Public Property CompletionDate As Date
        Public Property Individual As Individual
        ''' <summary>
        ''' Lookup object for the refusal reason, kept alongside its ID above.
        ''' </summary>
        Public Property NutritionalEducationRefusedReason As Lookup.NutritionalEducationRefusedReason
        Public Property NutritionEducationStatus As Lookup.NutritionEducationStatus
        Public Property NutritionEducationTopicMethod As NutritionEducationTopicMethod
        Public Property AppointmentDate As Date
        Public Property MissedDate As Date
    End Class
End Namespace
