Namespace Tormevo.Model

    ''' <summary>
    ''' Appointment slot template record, as the view models read it.
    ''' </summary>
    Public Class AppointmentSlotTemplate
        Inherits ModelBase

        Public Property AppointmentTemplateDurationTypeID As Integer
        Public Property CanHandleHighRisk As Boolean
        Public Property Clinic As Clinic
        Public Property CommentThreadID As Integer?
        Public Property Description As String
        Public Property GenericStaffRole As GenericStaffRole
        Public Property IsEnabled As Boolean
        Public Property IsNumberTemplate As Boolean
        Public Property Name As String
        Public Property TimeSlots As List(Of AppointmentSlotTemplateTimeSlot)
        Public Property WICStaff As WICStaff


        Public ReadOnly Property AppointmentTemplateDurationType As AppointmentModule.AppointmentTemplateDurationType
            Get
                Return CType(AppointmentTemplateDurationTypeID, AppointmentModule.AppointmentTemplateDurationType)
            End Get
        End Property

        ''' <summary>The staff member the template is for; none when it is for a staff role.</summary>
        Public ReadOnly Property WICStaffID As Integer?
            Get
                Return If(WICStaff Is Nothing, New Integer?, WICStaff.ID)
            End Get
        End Property

        ''' <summary>The staff role the template is for; none when it is for a staff member.</summary>
        Public ReadOnly Property GenericStaffRoleID As Integer?
            Get
                Return If(GenericStaffRole Is Nothing, New Integer?, GenericStaffRole.ID)
            End Get
        End Property


        ''' <summary>Copies every value of this template onto the other (the slot list itself is shared).</summary>
        Public Sub CopyValuesTo(Target As AppointmentSlotTemplate)
            For Each [property] In GetType(AppointmentSlotTemplate).GetProperties().Where(Function(p) p.CanRead AndAlso p.CanWrite)
                [property].SetValue(Target, [property].GetValue(Me))
            Next
        End Sub

        ''' <summary>Stores the template with its time slots; a new one takes the ID the store gives it.</summary>
        Public Function AddOrUpdateAppointmentSlotTemplate() As Boolean
            ID = DataServicesFactory.GetAppointmentDataService().AddOrUpdateAppointmentSlotTemplate(Me)
            Return ID > 0
        End Function

    End Class

End Namespace
