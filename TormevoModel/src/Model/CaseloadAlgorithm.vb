Namespace Tormevo.Model
    ''' <summary>
    ''' A caseload calculation (an algorithm of the caseload domains) run for an agency or a clinic.
    ''' </summary>
    Public Class CaseloadAlgorithm

        Private ReadOnly m_AlgorithmID As Integer
        Private m_PlaceholderCounts As List(Of Integer)

        ''' <summary>The calculation of that algorithm ID.</summary>
        Public Sub New(AlgorithmID As Integer)
            m_AlgorithmID = AlgorithmID
        End Sub

        ''' <summary>The algorithm ID this calculation runs.</summary>
        Public ReadOnly Property AlgorithmID As Integer
            Get
                Return m_AlgorithmID
            End Get
        End Property

        ''' <summary>The IDs of the custom calculations: those offered beside the stored ones of the caseload domains.</summary>
        Public Shared ReadOnly Property CustomAlgorithmIDs As List(Of Integer)
            Get
                Dim svc = DataServicesFactory.GetFinanceDataService()
                Dim ids As New List(Of Integer)
                For Each domain In {Lookup.AlgorithmDomain.Domain.CaseloadCalculation, Lookup.AlgorithmDomain.Domain.ClinicAssignment}
                    Dim stored = svc.GetAlgorithmsByAlgorithmDomainID(domain, False).Select(Function(a) a.ID).ToList()
                    ids.AddRange(svc.GetAlgorithmsByAlgorithmDomainID(domain, True).Select(Function(a) a.ID).Where(Function(i) Not stored.Contains(i)))
                Next
                Return ids
            End Get
        End Property

        ''' <summary>How many clinic placeholders the formula holds.</summary>
        Public ReadOnly Property CountOfClinicPlaceholders As Integer
            Get
                Return PlaceholderCounts(1)
            End Get
        End Property

        ''' <summary>How many local agency placeholders the formula holds.</summary>
        Public ReadOnly Property CountOfAgencyPlaceholders As Integer
            Get
                Return PlaceholderCounts(0)
            End Get
        End Property

        Private ReadOnly Property PlaceholderCounts As List(Of Integer)
            Get
                If m_PlaceholderCounts Is Nothing Then
                    m_PlaceholderCounts = DataServicesFactory.GetFinanceDataService().GetCaseloadAlgorithmPlaceholderCounts(m_AlgorithmID)
                End If
                Return m_PlaceholderCounts
            End Get
        End Property

        ''' <summary>The formula's value for the fiscal year at the local agency or (when LocalAgencyID is Nothing) the clinic.</summary>
        Public Function Execute(FiscalYearID As Integer, LocalAgencyID As Integer?, ClinicID As Integer?) As Decimal
            Return DataServicesFactory.GetFinanceDataService().ExecuteCaseloadAlgorithm(m_AlgorithmID, FiscalYearID, LocalAgencyID, ClinicID)
        End Function

    End Class
End Namespace
