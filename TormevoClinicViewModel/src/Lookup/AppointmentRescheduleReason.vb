' Wraps an appointment-reschedule-reason model as a lookup. The constructor assigns it to the
' inherited base, and AppointmentRescheduleReasonModel returns that base cast to the concrete
' model type, or Nothing.
Namespace Lookup
Public Class AppointmentRescheduleReason 
    Inherits LookupBase

#Region " Properties "

	Public ReadOnly Property AppointmentRescheduleReasonModel() As Tormevo.Model.Lookup.AppointmentRescheduleReason
		Get
			Return CType(Me.m_LookupBase, Tormevo.Model.Lookup.AppointmentRescheduleReason)
		End Get
	End Property

#End Region
#Region " Constructors "

	Public Sub New(ByVal AppointmentRescheduleReasonModel As Tormevo.Model.Lookup.AppointmentRescheduleReason)
		m_LookupBase = AppointmentRescheduleReasonModel
	End Sub

#End Region
End Class
End Namespace
