' Wraps an ApplicationInEligibilityReason model for the view layer. The constructor stores the
' model in the inherited m_LookupBase field without checking it, and
' ApplicationInEligibilityReasonModel returns whatever that field holds, including Nothing.
Imports Tormevo.Clinic.Model.Lookup
Imports Tormevo.Model.Lookup
Imports Tormevo.Utility.Interfaces

Namespace Lookup
    Public Class ApplicationInEligibilityReason
        Inherits LookupBase

#Region " Properties "

        Public ReadOnly Property ApplicationInEligibilityReasonModel() As Tormevo.Model.Lookup.ApplicationInEligibilityReason
            Get
                Return m_LookupBase
            End Get
        End Property
#End Region
        Public Sub New(ByVal ApplicationInEligibilityReasonModel As Tormevo.Model.Lookup.ApplicationInEligibilityReason)
            m_LookupBase = ApplicationInEligibilityReasonModel
        End Sub
    End Class
End Namespace
