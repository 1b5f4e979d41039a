' Wraps a MonitoringVisitObservation model. The constructor stores it in the inherited
' m_LookupBase field without a check, and MonitoringVisitObservationModel returns that field.
Imports Tormevo.Clinic.Model.Lookup
Imports Tormevo.Model.Lookup
Imports Tormevo.Utility.Interfaces

Namespace Lookup
    Public Class MonitoringVisitObservation
        Inherits LookupBase

#Region " Properties "

        Public ReadOnly Property MonitoringVisitObservationModel() As Tormevo.Model.Lookup.MonitoringVisitObservation
            Get
                Return m_LookupBase
            End Get
        End Property
#End Region
        Public Sub New(ByVal MonitoringVisitObservationModel As Tormevo.Model.Lookup.MonitoringVisitObservation)
            m_LookupBase = MonitoringVisitObservationModel
        End Sub
    End Class
End Namespace
