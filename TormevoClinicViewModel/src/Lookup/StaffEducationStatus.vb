' Wraps a staff education status model as a lookup. The constructor stores it in the inherited
' base, and StaffEducationStatusModel returns it cast, or Nothing.
Namespace Lookup
Public Class StaffEducationStatus
    Inherits LookupBase

#Region " Properties "

	Public ReadOnly Property StaffEducationStatusModel() As Tormevo.Model.Lookup.StaffEducationStatus
		Get
			Return CType(Me.m_LookupBase, Tormevo.Model.Lookup.StaffEducationStatus)
		End Get
	End Property

#End Region
#Region " Constructors "

	Public Sub New(ByVal StaffEducationStatusModel As Tormevo.Model.Lookup.StaffEducationStatus)
		m_LookupBase = StaffEducationStatusModel
	End Sub

#End Region
End Class
End Namespace
