' Wraps a PendingListRemovedReason model. The constructor stores it in the inherited m_LookupBase
' field without a check, and PendingListRemovedReasonModel returns that field.
Imports Tormevo.Clinic.Model.Lookup
Imports Tormevo.Model.Lookup
Imports Tormevo.Utility.Interfaces

Namespace Lookup
    Public Class PendingListRemovedReason
        Inherits LookupBase

#Region " Properties "

        Public ReadOnly Property PendingListRemovedReasonModel() As Tormevo.Model.Lookup.PendingListRemovedReason
            Get
                Return m_LookupBase
            End Get
        End Property
#End Region
        Public Sub New(ByVal PendingListRemovedReasonModel As Tormevo.Model.Lookup.PendingListRemovedReason)
            m_LookupBase = PendingListRemovedReasonModel
        End Sub
    End Class
End Namespace
