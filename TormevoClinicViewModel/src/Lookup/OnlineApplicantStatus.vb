' Lookup view model for an online applicant status. The constructor stores the model in the
' inherited base, and OnlineApplicantStatusModel returns it cast, or Nothing.
Namespace Lookup
Public Class OnlineApplicantStatus
    Inherits LookupBase

#Region " Properties "

	Public ReadOnly Property OnlineApplicantStatusModel() As Tormevo.Model.Lookup.OnlineApplicantStatus
		Get
			Return CType(Me.m_LookupBase, Tormevo.Model.Lookup.OnlineApplicantStatus)
		End Get
	End Property

#End Region

#Region " Constructors "

	Public Sub New(ByVal OnlineApplicantStatusModel As Tormevo.Model.Lookup.OnlineApplicantStatus)
		m_LookupBase = OnlineApplicantStatusModel
	End Sub

#End Region
End Class
End Namespace
