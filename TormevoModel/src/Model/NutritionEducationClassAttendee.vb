Namespace Tormevo.Model
    ''' <summary>
    ''' Nutrition Education Class Attendee record, as the view models read it.
    ''' </summary>
    Public Class NutritionEducationClassAttendee
        Inherits ModelBase

        Public Property ctNutritionEducationStatusID As Integer
        Public Property IndividualID As Integer
        Public Property DateAdded As Date
        Public Property Individual As Individual
        Public Property NutritionEducationClassID As Integer
        Public Property FamilyID As Integer
        Public Property IsHighRisk As Boolean
    End Class
End Namespace
