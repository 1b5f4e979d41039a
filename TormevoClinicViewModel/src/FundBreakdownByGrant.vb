' Builds the read-only grant list for a popup that splits one fund's award into per-grant amounts.
' The constructor does all the loading. It takes the state-agency or allocation breakdown for the
' fund, fiscal year and agency, then copies each name and amount pair into a FundBreakdownItem in
' source order. The cancel command only hides the popup through ShowPopup.
Imports System.Windows.Input
Imports Tormevo.Model
Public Class FundBreakdownByGrant : Inherits ViewModelBase
    Private m_FundName As String
    Private m_ShowPopup As Boolean
    Private m_Grants As List(Of FundBreakdownItem)

    Public Property FundName() As String
        Get
            Return m_FundName
        End Get
        Set(ByVal value As String)
            m_FundName = value
            RaisePropertyChanged("FundName")
        End Set
    End Property

    Public Property ShowPopup() As Boolean
        Get
            Return m_ShowPopup
        End Get
        Set(ByVal value As Boolean)
            m_ShowPopup = value
            RaisePropertyChanged("ShowPopup")
        End Set
    End Property

    Public Property Grants() As List(Of FundBreakdownItem)
        Get
            Return m_Grants
        End Get
        Private Set(ByVal value As List(Of FundBreakdownItem))
            m_Grants = value
        End Set
    End Property

    Public Class FundBreakdownItem
        Public Property GrantName() As String
        Public Property GrantAmount() As Decimal
    End Class

    'constructor: populates grants collection for the specified fund
    'and fiscal year, each with their grant names and amounts
    Public Sub New(ByVal fundID As Integer, ByVal fiscalYearID As Integer, ByVal agencyID As Integer, ByVal isStateAgency As Boolean)
        HelpLink = Help.Breakdown_of_Total_Award
        'get funds, with amounts and grant name for the selected fund
        Dim _funds As List(Of Tuple(Of String, Decimal))
        ' State agencies read from Fund and all others from FundAllocation; both return the same
        ' name and amount tuple shape.
        If (isStateAgency) Then
            _funds = Fund.GetBreakdownByFiscalYear(fundID, fiscalYearID, agencyID)
        Else
            _funds = FundAllocation.GetBreakdownByFiscalYear(fundID, fiscalYearID, agencyID)
        End If

        ' Sized to the source count. If the call returns Nothing, the Count access throws before
        ' any item is added.
        Grants = New List(Of FundBreakdownItem)(_funds.Count)
        For Each _fund As Tuple(Of String, Decimal) In _funds
            Grants.Add(New FundBreakdownItem() With {.GrantName = _fund.Item1, .GrantAmount = _fund.Item2})
        Next
    End Sub

    Private Sub OnCancel(ByVal value As Object)
        ShowPopup = False
    End Sub

    Public ReadOnly Property BPCancelCommand As ICommand
        Get
            ' A new RelayCommand is created on every get, and OnCancel ignores the command
            ' parameter.
            Return New RelayCommand(AddressOf OnCancel)
        End Get
    End Property
End Class
