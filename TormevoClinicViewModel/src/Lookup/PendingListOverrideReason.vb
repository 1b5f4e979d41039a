' Wraps a PendingListOverrideReason model. The constructor stores it in the inherited m_LookupBase
' field without a check, and PendingListOverrideReasonModel returns that field.
Imports Tormevo.Clinic.Model.Lookup
Imports Tormevo.Model.Lookup
Imports Tormevo.Utility.Interfaces

Namespace Lookup
    Public Class PendingListOverrideReason
        Inherits LookupBase

#Region " Properties "

        Public ReadOnly Property PendingListOverrideReasonModel() As Tormevo.Model.Lookup.PendingListOverrideReason
            Get
                Return m_LookupBase
            End Get
        End Property
#End Region
        Public Sub New(ByVal PendingListOverrideReasonModel As Tormevo.Model.Lookup.PendingListOverrideReason)
            m_LookupBase = PendingListOverrideReasonModel
        End Sub
    End Class
End Namespace
