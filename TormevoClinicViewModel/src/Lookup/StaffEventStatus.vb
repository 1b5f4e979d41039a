' Presents a staff-event status model as a lookup entry. The model lives in the inherited base,
' and StaffEventStatusModel casts it back.
Namespace Lookup
Public Class StaffEventStatus
    Inherits LookupBase

#Region " Properties "

	Public ReadOnly Property StaffEventStatusModel() As Tormevo.Model.Lookup.StaffEventStatus
		Get
			Return CType(Me.m_LookupBase, Tormevo.Model.Lookup.StaffEventStatus)
		End Get
	End Property

#End Region
#Region " Constructors "

	Public Sub New(ByVal StaffEventStatusModel As Tormevo.Model.Lookup.StaffEventStatus)
		m_LookupBase = StaffEventStatusModel
	End Sub

#End Region
End Class
End Namespace
