' Wraps a pending-list added-reason model as a lookup. The constructor stores the model in the
' inherited base, and PendingListAddedReasonModel casts it back, throwing on a different type.
Namespace Lookup
Public Class PendingListAddedReason
	Inherits LookupBase

#Region " Properties "

	Public ReadOnly Property PendingListAddedReasonModel() As Tormevo.Model.Lookup.PendingListAddedReason
		Get
			Return CType(Me.m_LookupBase, Tormevo.Model.Lookup.PendingListAddedReason)
		End Get
	End Property

#End Region

#Region " Constructors "

	Public Sub New(ByVal PendingListAddedReasonModel As Tormevo.Model.Lookup.PendingListAddedReason)
		m_LookupBase = PendingListAddedReasonModel
	End Sub

#End Region
End Class
End Namespace
