Namespace Tormevo.Model
    ''' <summary>
    ''' Template Applied record, as the view models read it.
    ''' </summary>
    Public Class TemplateApplied
        Inherits ModelBase

        Public Property TemplateTypeID As Integer
        Public Property AppliedDateTime As Date
        Public Property FromDate As Date
        Public Property ToDate As Date
        Public Property AppliedTemplateName As String
        Public Property ApplyOptionData As String
        Public Property TemplateAppliedDates As List(Of TemplateAppliedDate)
        ''' <summary>The clinic whose calendar the template was applied to.</summary>
        Public Property ClinicID As Integer

        ''' <summary>The applied template (of the kind TemplateTypeID names).</summary>
        Public Property TemplateID As Integer
        ''' <summary>Whether a day or a week template was applied (AppointmentModule.AppointmentTemplateDurationType).</summary>
        Public Property AppointmentTemplateDurationTypeID As Integer
    End Class
End Namespace
