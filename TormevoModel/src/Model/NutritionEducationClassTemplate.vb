Namespace Tormevo.Model
    ''' <summary>
    ''' Nutrition Education Class Template record, as the view models read it.
    ''' </summary>
    Public Class NutritionEducationClassTemplate
        Inherits ModelBase
        ''' <summary>The template's name, shown in the template lists.</summary>
        Public Property Name As String
        ''' <summary>The clinic that keeps the template.</summary>
        Public Property ClinicID As Integer
        ''' <summary>1 day template, 2 week template (AppointmentModule.AppointmentTemplateDurationType).</summary>
        Public Property AppointmentTemplateDurationTypeID As Integer
        ''' <summary>Disabled templates are listed only when all templates are shown.</summary>
        Public Property IsEnabled As Boolean
    End Class
End Namespace
