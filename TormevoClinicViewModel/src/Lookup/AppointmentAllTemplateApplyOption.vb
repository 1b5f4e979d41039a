' Wraps an appointment template apply-option model as a lookup entry. It also exposes the model's
' duration type ID as a read-write property that goes straight through to the stored model.
Namespace Lookup
Public Class AppointmentAllTemplateApplyOption
    Inherits LookupBase

#Region " Properties "

	Public ReadOnly Property AppointmentAllTemplateApplyOptionModel() As Tormevo.Model.Lookup.AppointmentAllTemplateApplyOption
		Get
			Return CType(Me.m_LookupBase, Tormevo.Model.Lookup.AppointmentAllTemplateApplyOption)
		End Get
	End Property

	''' <summary>
	''' No copy is kept, so every read and write reaches the wrapped model and a set changes the
	''' model itself. With no model stored, either access throws NullReferenceException.
	''' </summary>
	Public Property AppointmentTemplateDurationTypeID() As Integer
		Get
			Return DirectCast(Me.m_LookupBase, Tormevo.Model.Lookup.AppointmentAllTemplateApplyOption).AppointmentTemplateDurationTypeID
		End Get
		Set(ByVal value As Integer)
			DirectCast(Me.m_LookupBase, Tormevo.Model.Lookup.AppointmentAllTemplateApplyOption).AppointmentTemplateDurationTypeID = value
		End Set
	End Property
#End Region

#Region " Constructors "

	Public Sub New(ByVal AppointmentAllTemplateApplyOptionModel As Tormevo.Model.Lookup.AppointmentAllTemplateApplyOption)
		m_LookupBase = AppointmentAllTemplateApplyOptionModel
	End Sub

#End Region
End Class

End Namespace
