' Wraps a ReportStatus model. The constructor stores it in the inherited m_LookupBase field, and
' TipReportStatusModel returns that field typed as ReportStatus.
Imports Tormevo.Model.Lookup
Imports Tormevo.Clinic.Model.Lookup
Imports Tormevo.Utility.ExtensionMethods

Namespace Lookup
    Public Class ReportStatus
        Inherits LookupBase

        Public Sub New(ByVal TipReportStatus As Tormevo.Model.Lookup.ReportStatus)
            m_LookupBase = TipReportStatus
        End Sub

#Region " Properties "

        Public ReadOnly Property TipReportStatusModel() As Tormevo.Model.Lookup.ReportStatus
            Get
                Return m_LookupBase
            End Get
        End Property
#End Region

    End Class
End Namespace
