' Gives an appointment-cancel-reason model the common lookup shape. The model passed in sits in
' the inherited base, and AppointmentCancelReasonModel casts it back, throwing if another type was
' stored.
Namespace Lookup
Public Class AppointmentCancelReason
    Inherits LookupBase

#Region " Properties "

	Public ReadOnly Property AppointmentCancelReasonModel() As Tormevo.Model.Lookup.AppointmentCancelReason
		Get
			Return CType(Me.m_LookupBase, Tormevo.Model.Lookup.AppointmentCancelReason)
		End Get
	End Property

#End Region

#Region " Constructors "

	Public Sub New(ByVal AppointmentCancelReasonModel As Tormevo.Model.Lookup.AppointmentCancelReason)
		m_LookupBase = AppointmentCancelReasonModel
	End Sub

#End Region
End Class
End Namespace
