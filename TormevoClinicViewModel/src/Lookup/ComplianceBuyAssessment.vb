' Presents a compliance-buy assessment model as a lookup entry. The model handed to the
' constructor becomes the inherited base, and ComplianceBuyAssessmentModel casts it back.
Namespace Lookup
Public Class ComplianceBuyAssessment
    Inherits LookupBase

#Region " Properties "

	Public ReadOnly Property ComplianceBuyAssessmentModel() As Tormevo.Model.Lookup.ComplianceBuyAssessment
		Get
			Return CType(Me.m_LookupBase, Tormevo.Model.Lookup.ComplianceBuyAssessment)
		End Get
	End Property

#End Region
#Region " Constructors "

	Public Sub New(ByVal ComplianceBuyAssessmentModel As Tormevo.Model.Lookup.ComplianceBuyAssessment)
		m_LookupBase = ComplianceBuyAssessmentModel
	End Sub

#End Region
End Class
End Namespace
