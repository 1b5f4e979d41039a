' Wraps a PeerGroupAssignmentManualOverrideReason model. The constructor stores it in the
' inherited m_LookupBase field without a check, and PeerGroupAssignmentManualOverrideReasonModel
' returns whatever that field holds.
Imports Tormevo.Clinic.Model.Lookup
Imports Tormevo.Model.Lookup
Imports Tormevo.Utility.Interfaces

Namespace Lookup

    Public Class PeerGroupAssignmentManualOverrideReason
        Inherits LookupBase


#Region " Properties "


        Public ReadOnly Property PeerGroupAssignmentManualOverrideReasonModel() As Tormevo.Model.Lookup.PeerGroupAssignmentManualOverrideReason
            Get
                Return m_LookupBase
            End Get
        End Property
#End Region

        Public Sub New(ByVal PeerGroupAssignmentManualOverrideReasonModel As Tormevo.Model.Lookup.PeerGroupAssignmentManualOverrideReason)
            m_LookupBase = PeerGroupAssignmentManualOverrideReasonModel
        End Sub

    End Class
End Namespace
