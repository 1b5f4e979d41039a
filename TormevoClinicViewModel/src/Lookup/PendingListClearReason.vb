' Lookup wrapper for a pending-list clear-reason model. The constructor stores it in the inherited
' base, and PendingListClearReasonModel returns it through a cast, or Nothing.
Namespace Lookup
Public Class PendingListClearReason
    Inherits LookupBase

#Region " Properties "

	Public ReadOnly Property PendingListClearReasonModel() As Tormevo.Model.Lookup.PendingListClearReason
		Get
			Return CType(Me.m_LookupBase, Tormevo.Model.Lookup.PendingListClearReason)
		End Get
	End Property

#End Region
#Region " Constructors "

	Public Sub New(ByVal PendingListClearReasonModel As Tormevo.Model.Lookup.PendingListClearReason)
		m_LookupBase = PendingListClearReasonModel
	End Sub

#End Region
End Class
End Namespace
