' Wraps an event-type model as a lookup. The constructor stores it in the inherited base, and
' EventTypeModel casts it back.
Namespace Lookup
Public Class EventType
    Inherits LookupBase

#Region " Properties "

	Public ReadOnly Property EventTypeModel() As Tormevo.Model.Lookup.EventType
		Get
			Return CType(Me.m_LookupBase, Tormevo.Model.Lookup.EventType)
		End Get
	End Property

#End Region
#Region " Constructors "

	Public Sub New(ByVal EventTypeModel As Tormevo.Model.Lookup.EventType)
		m_LookupBase = EventTypeModel
	End Sub

#End Region
End Class
End Namespace
