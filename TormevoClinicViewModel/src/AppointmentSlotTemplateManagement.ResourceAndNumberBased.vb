' Declares the shared view model as savable and derives two variants, each passing its template
' type to the base constructor and then pointing HelpLink at its own help topic.
Imports System.Data.Entity
Imports Tormevo.Framework
Imports Tormevo.Framework.WorkItems
Imports Tormevo.Model
Imports Tormevo.Model.AppointmentModule

Partial Public Class AppointmentSlotTemplateManagement
    Inherits ViewModelBase
    Implements ISavable

End Class
#Region "HelpLink"
Public Class ResourceBasedAppointmentTemplate
    Inherits AppointmentSlotTemplateManagement

    Public Sub New()
        MyBase.New(Model.AppointmentModule.TemplateType.ResourceBasedAppointmentTemplates)
        ' Assigned after MyBase.New returns, so this value replaces any HelpLink the base
        ' constructor set.
        HelpLink = Help.Resourcebased_Appointment_Templates
    End Sub
End Class
Public Class NumberBasedAppointmentTemplate
    Inherits AppointmentSlotTemplateManagement

    Public Sub New()
        MyBase.New(Model.AppointmentModule.TemplateType.NumberBasedAppointmentTemplates)
        HelpLink = Help.Numberbased_Appointment_Templates
    End Sub
End Class
#End Region
