' Wraps a risk-factor assignment type model as a lookup. The constructor stores the model in the
' inherited base, and the typed property casts it back, or returns Nothing.
Namespace Lookup
Public Class RiskFactorAssignmentType 
    Inherits LookupBase

#Region " Properties "

	Public ReadOnly Property RiskFactorAssignmentTypeModel() As Tormevo.Model.Lookup.RiskFactorAssignmentType
		Get
			Return CType(Me.m_LookupBase, Tormevo.Model.Lookup.RiskFactorAssignmentType)
		End Get
	End Property

#End Region
#Region " Constructors "

	Public Sub New(ByVal RiskFactorAssignmentTypeModel As Tormevo.Model.Lookup.RiskFactorAssignmentType)
		m_LookupBase = RiskFactorAssignmentTypeModel
	End Sub

#End Region
End Class
End Namespace
