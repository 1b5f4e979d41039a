' Wraps a non-analysis open investigation reason model as a lookup. The model given to the
' constructor becomes the inherited base, and the typed property casts it back to its concrete
' type, or yields Nothing.
Namespace Lookup
Public Class NonAnalysisOpenInvestigationReason
    Inherits LookupBase

#Region " Properties "

	Public ReadOnly Property NonAnalysisOpenInvestigationReasonModel() As Tormevo.Model.Lookup.NonAnalysisOpenInvestigationReason
		Get
			Return CType(Me.m_LookupBase, Tormevo.Model.Lookup.NonAnalysisOpenInvestigationReason)
		End Get
	End Property

#End Region
#Region " Constructors "

	Public Sub New(ByVal NonAnalysisOpenInvestigationReasonModel As Tormevo.Model.Lookup.NonAnalysisOpenInvestigationReason)
		m_LookupBase = NonAnalysisOpenInvestigationReasonModel
	End Sub

#End Region
End Class
End Namespace
