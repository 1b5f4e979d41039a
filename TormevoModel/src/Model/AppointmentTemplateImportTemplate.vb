Namespace Tormevo.Model

    ''' <summary>
    ''' Appointment template import template record, as the view models read it.
    ''' </summary>
    Public Class AppointmentTemplateImportTemplate
        Inherits ModelBase

        ''' <summary>The template copied, in the source clinic.</summary>
        Public Property SourceTemplateID As Integer
        ''' <summary>The copy made in the destination clinic (set by the import).</summary>
        Public Property DestinationTemplateID As Integer
        Public Property TemplateName As String
        ''' <summary>The kind of template (AppointmentModule.TemplateType).</summary>
        Public Property TemplateTypeID As Integer

    End Class

End Namespace
