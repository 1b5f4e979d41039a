' Wraps a HearingReason model. The constructor stores it in the inherited m_LookupBase field
' without a check, and HearingReasonModel returns that field.
Imports Tormevo.Clinic.Model.Lookup
Imports Tormevo.Model.Lookup
Imports Tormevo.Utility.Interfaces

Namespace Lookup
    Public Class HearingReason
        Inherits LookupBase

#Region " Properties "

        Public ReadOnly Property HearingReasonModel() As Tormevo.Model.Lookup.HearingReason
            Get
                Return m_LookupBase
            End Get
        End Property
#End Region
        Public Sub New(ByVal HearingReasonModel As Tormevo.Model.Lookup.HearingReason)
            m_LookupBase = HearingReasonModel
        End Sub
    End Class
End Namespace
