' Wraps a VendorHighRiskReason model. HighRiskReasonModel returns it from the inherited
' m_LookupBase field, which the constructor fills without a check.
Imports Tormevo.Clinic.Model.Lookup
Imports Tormevo.Model.Lookup
Imports Tormevo.Utility.Interfaces

Namespace Lookup
    Public Class VendorHighRiskReason
        Inherits LookupBase

#Region " Properties "

        Public ReadOnly Property HighRiskReasonModel() As Tormevo.Model.Lookup.VendorHighRiskReason
            Get
                Return m_LookupBase
            End Get
        End Property
#End Region
        Public Sub New(ByVal HighRiskReasonModel As Tormevo.Model.Lookup.VendorHighRiskReason)
            m_LookupBase = HighRiskReasonModel
        End Sub
    End Class
End Namespace
