' Lookup view model for an appointment template duration type. The model given to the constructor
' becomes the inherited lookup base, and the typed property casts it back, failing if the base
' holds another model type.
Namespace Lookup
Public Class AppointmentTemplateDurationType
    Inherits LookupBase

#Region " Properties "

	Public ReadOnly Property AppointmentTemplateDurationTypeModel() As Tormevo.Model.Lookup.AppointmentTemplateDurationType
		Get
			Return CType(Me.m_LookupBase, Tormevo.Model.Lookup.AppointmentTemplateDurationType)
		End Get
	End Property

#End Region

#Region " Constructors "

	Public Sub New(ByVal AppointmentTemplateDurationTypeModel As Tormevo.Model.Lookup.AppointmentTemplateDurationType)
		m_LookupBase = AppointmentTemplateDurationTypeModel
	End Sub

#End Region
End Class
End Namespace
