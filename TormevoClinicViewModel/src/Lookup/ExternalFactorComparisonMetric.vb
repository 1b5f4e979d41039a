' Wraps an ExternalFactorComparisonMetric model. The constructor stores it in the inherited
' m_LookupBase field, and ExternalFactorComparisonMetricModel returns whatever that field holds,
' Nothing included.
Imports Tormevo.Clinic.Model.Lookup
Imports Tormevo.Model.Lookup
Imports Tormevo.Utility.Interfaces

Namespace Lookup
    Public Class ExternalFactorComparisonMetric
        Inherits LookupBase

#Region " Properties "

        Public ReadOnly Property ExternalFactorComparisonMetricModel As Tormevo.Model.Lookup.ExternalFactorComparisonMetric
            Get
                Return m_LookupBase
            End Get
        End Property
#End Region
        Public Sub New(ByVal externalFactorComparisonMetric As Tormevo.Model.Lookup.ExternalFactorComparisonMetric)
            m_LookupBase = externalFactorComparisonMetric
        End Sub
    End Class
End Namespace
