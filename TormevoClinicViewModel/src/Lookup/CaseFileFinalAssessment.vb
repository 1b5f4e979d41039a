' Wraps a case-file final-assessment model as a lookup entry. It keeps the model in the inherited
' base, and CaseFileFinalAssessmentModel casts it back, throwing InvalidCastException on a
' mismatched type.
Namespace Lookup
Public Class CaseFileFinalAssessment
    Inherits LookupBase

#Region " Properties "

	Public ReadOnly Property CaseFileFinalAssessmentModel() As Tormevo.Model.Lookup.CaseFileFinalAssessment
		Get
			Return CType(Me.m_LookupBase, Tormevo.Model.Lookup.CaseFileFinalAssessment)
		End Get
	End Property

#End Region
#Region " Constructors "

	Public Sub New(ByVal CaseFileFinalAssessmentModel As Tormevo.Model.Lookup.CaseFileFinalAssessment)
		m_LookupBase = CaseFileFinalAssessmentModel
	End Sub

#End Region
End Class
End Namespace
