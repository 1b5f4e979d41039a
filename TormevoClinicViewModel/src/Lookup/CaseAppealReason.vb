' Presents a case-appeal-reason model through the lookup base. The constructor stores the model,
' and CaseAppealReasonModel retrieves it by a cast, or yields Nothing.
Namespace Lookup
Public Class CaseAppealReason 
    Inherits LookupBase

#Region " Properties "

	Public ReadOnly Property CaseAppealReasonModel() As Tormevo.Model.Lookup.CaseAppealReason
		Get
			Return CType(Me.m_LookupBase, Tormevo.Model.Lookup.CaseAppealReason)
		End Get
	End Property

#End Region
#Region " Constructors "

	Public Sub New(ByVal CaseAppealReasonModel As Tormevo.Model.Lookup.CaseAppealReason)
		m_LookupBase = CaseAppealReasonModel
	End Sub

#End Region
End Class
End Namespace
