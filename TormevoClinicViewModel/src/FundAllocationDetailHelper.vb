' Wraps one FundAllocationDetail model for data binding, showing its agency, calculated and
' allocated amounts, plus figures handed in by the caller. The first constructor fills the
' prior-year counts, amounts and caseload, and the second fills fund name and fiscal year; fields
' that a constructor skips stay 0 or Nothing. Reads and writes of amounts go straight through to
' the model. PreviousAllocationAmount holds a snapshot of the allocation that only construction or
' RefreshPreviousAllocationAmount updates.
Imports Tormevo.Model

Public Class FundAllocationDetailHelper
    Inherits ViewModelBase

    Private m_FundAllocationDetail As FundAllocationDetail
    Private m_TwoYearAgoParticipationCount As Integer
    Private m_TwoYearAgoAllocationAmount As Decimal
    Private m_OneYearAgoParticipationCount As Integer
    Private m_OneYearAgoAllocationAmount As Decimal
    Private m_FundName As String
    Private m_FiscalYearDescription As String
    Private m_CurrentYearCaseload As Integer
    ''' <summary>
    ''' Snapshot of the model's allocation, taken at construction so later edits to Allocation can
    ''' be compared against it.
    ''' </summary>
    Private m_PreviousAllocationAmount As Integer


    Public Sub New(ByVal FundAllocationDetail As Model.FundAllocationDetail, TwoYearAgoParticipationCount As Integer, TwoYearAgoAllocationAmount As Decimal, OneYearAgoParticipationCount As Integer, OneYearAgoAllocationAmount As Decimal, CurrentYearCaseload As Integer)
        Me.m_FundAllocationDetail = FundAllocationDetail
        Me.m_TwoYearAgoParticipationCount = TwoYearAgoParticipationCount
        Me.m_TwoYearAgoAllocationAmount = TwoYearAgoAllocationAmount
        Me.m_OneYearAgoParticipationCount = OneYearAgoParticipationCount
        Me.m_OneYearAgoAllocationAmount = OneYearAgoAllocationAmount
        ' Convert.ToInt32 rounds a fractional amount to the nearest whole number, with halves
        ' going to the even one (2.5 gives 2), and throws when the amount is outside Integer
        ' range.
        Me.m_PreviousAllocationAmount = Convert.ToInt32(Me.m_FundAllocationDetail.AllocationAmount)
        Me.m_CurrentYearCaseload = CurrentYearCaseload
    End Sub


    Public Sub New(ByVal FundAllocationDetail As Model.FundAllocationDetail, ByVal FundName As String, ByVal FiscalYearDescription As String)

        Me.m_FundAllocationDetail = FundAllocationDetail
        Me.m_FundName = FundName
        Me.m_FiscalYearDescription = FiscalYearDescription
        Me.m_PreviousAllocationAmount = Convert.ToInt32(Me.m_FundAllocationDetail.AllocationAmount)
    End Sub

    Public ReadOnly Property FundAllocationDetail As FundAllocationDetail
        Get
            Return Me.m_FundAllocationDetail
        End Get
    End Property

    Public ReadOnly Property LocalAgencyID As Integer
        Get
            ' The agency is cast to ModelBase to read its ID, so an agency that is not a ModelBase
            ' throws InvalidCastException.
            Return DirectCast(Me.m_FundAllocationDetail.LocalAgency, Model.ModelBase).ID
        End Get
    End Property

    Public ReadOnly Property LocalAgencyName As String
        Get
            Return Me.m_FundAllocationDetail.LocalAgency.DisplayName
        End Get
    End Property

    Public ReadOnly Property TwoYearAgoParticipationCount As Integer
        Get
            Return Me.m_TwoYearAgoParticipationCount
        End Get
    End Property

    Public ReadOnly Property TwoYearAgoAllocationAmount As Decimal
        Get
            Return Me.m_TwoYearAgoAllocationAmount
        End Get
    End Property


    Public ReadOnly Property OneYearAgoParticipationCount As Integer
        Get
            Return Me.m_OneYearAgoParticipationCount
        End Get
    End Property

    Public ReadOnly Property OneYearAgoAllocationAmount As Decimal
        Get
            Return Me.m_OneYearAgoAllocationAmount
        End Get
    End Property

    Public ReadOnly Property CurrentYearCaseload As Integer
        Get
            Return Me.m_CurrentYearCaseload
        End Get
    End Property

    Public Property CurrentYearCalculated As Integer
        Get
            Return Convert.ToInt32(Me.m_FundAllocationDetail.CalculatedAllocationAmount)
        End Get
        Set(value As Integer)
            Me.m_FundAllocationDetail.CalculatedAllocationAmount = value
            RaisePropertyChanged("CurrentYearCalculated")
        End Set
    End Property

    Public Property Allocation As Integer
        Get
            Return Convert.ToInt32(Me.m_FundAllocationDetail.AllocationAmount)
        End Get
        Set(value As Integer)
            PageIsDirty = True
            Me.m_FundAllocationDetail.AllocationAmount = value
            ' The value published is read back through the getter, so it is the rounded integer
            ' stored in the model.
            EventAggregatorservice.EventService.GetEvent(Of FundAllocationAmountUpdateEvent).Publish(Allocation)
            RaisePropertyChanged("Allocation")
        End Set
    End Property

    Public ReadOnly Property PreviousAllocationAmount As Integer
        Get
            Return Me.m_PreviousAllocationAmount
        End Get
    End Property

    Public ReadOnly Property FundName As String
        Get
            Return Me.m_FundName
        End Get
    End Property

    Public ReadOnly Property FiscalYearDescription As String
        Get
            Return Me.m_FiscalYearDescription
        End Get
    End Property

    Public ReadOnly Property Variance As Decimal
        Get
            ' Both sides are rounded integers: calculated 1200 and allocation 1000 give 200, so a
            ' positive result means the calculation exceeds the allocation.
            Return CurrentYearCalculated - Allocation
        End Get
    End Property

    ''' <summary>
    ''' Re-baselines the snapshot to the current allocation, for example after the edits have been
    ''' kept, so the next comparison starts from there.
    ''' </summary>
    Public Sub RefreshPreviousAllocationAmount()
        Me.m_PreviousAllocationAmount = Me.Allocation
        RaisePropertyChanged("PreviousAllocationAmount")
    End Sub

End Class
