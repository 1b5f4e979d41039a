' Wraps a MonitoringVisitAssessment model. The constructor stores it in the inherited m_LookupBase
' field without a check, and MonitoringVisitAssessmentModel returns that field.
Imports Tormevo.Clinic.Model.Lookup
Imports Tormevo.Model.Lookup
Imports Tormevo.Utility.Interfaces

Namespace Lookup
    Public Class MonitoringVisitAssessment
        Inherits LookupBase

#Region " Properties "

        Public ReadOnly Property MonitoringVisitAssessmentModel() As Tormevo.Model.Lookup.MonitoringVisitAssessment
            Get
                Return m_LookupBase
            End Get
        End Property
#End Region
        Public Sub New(ByVal MonitoringVisitAssessmentModel As Tormevo.Model.Lookup.MonitoringVisitAssessment)
            m_LookupBase = MonitoringVisitAssessmentModel
        End Sub
    End Class
End Namespace
