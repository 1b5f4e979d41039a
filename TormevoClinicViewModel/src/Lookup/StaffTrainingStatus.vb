' Lookup wrapper for a staff training status model. The constructor stores it in the inherited
' base, and StaffTrainingStatusModel returns it through a cast, throwing on a mismatched type.
Namespace Lookup
Public Class StaffTrainingStatus
    Inherits LookupBase

#Region " Properties "

	Public ReadOnly Property StaffTrainingStatusModel() As Tormevo.Model.Lookup.StaffTrainingStatus
		Get
			Return CType(Me.m_LookupBase, Tormevo.Model.Lookup.StaffTrainingStatus)
		End Get
	End Property

#End Region
#Region " Constructors "

	Public Sub New(ByVal StaffTrainingStatusModel As Tormevo.Model.Lookup.StaffTrainingStatus)
		m_LookupBase = StaffTrainingStatusModel
	End Sub

#End Region
End Class
End Namespace
