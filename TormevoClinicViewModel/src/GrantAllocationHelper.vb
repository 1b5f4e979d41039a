''' <summary>
''' One allocation of a grant to a fund, with the fiscal years it may be allocated in.
''' </summary>
Public Class GrantAllocationHelper
    Inherits ViewModelBase

    Private m_GrantAllocation As Model.GrantAllocation
    Private m_AllowedFiscalYears As List(Of Model.FiscalYear)

    Public Sub New()
        Me.New(New Model.GrantAllocation)
    End Sub

    Public Sub New(Allocation As Model.GrantAllocation)
        m_GrantAllocation = Allocation
    End Sub

    Public ReadOnly Property GrantAllocation As Model.GrantAllocation
        Get
            Return m_GrantAllocation
        End Get
    End Property

    ''' <summary>
    ''' The fiscal years of the grant's period, which the allocation's fiscal year is chosen from.
    ''' </summary>
    Public Property AllowedFiscalYears As List(Of Model.FiscalYear)
        Get
            Return m_AllowedFiscalYears
        End Get
        Set(value As List(Of Model.FiscalYear))
            m_AllowedFiscalYears = value
            RaisePropertyChanged("AllowedFiscalYears")
        End Set
    End Property

    ''' <summary>
    ''' A change marks the allocation dirty and has the grant screen recount the award remaining.
    ''' </summary>
    Public Property AllocationAmount As Decimal?
        Get
            Return m_GrantAllocation.AllocationAmount
        End Get
        Set(value As Decimal?)
            m_GrantAllocation.AllocationAmount = value
            PageIsDirty = True
            RaisePropertyChanged("AllocationAmount")
            EventAggregatorservice.EventService.GetEvent(Of GrantAllocationAmountUpdateEvent)().Publish(Nothing)
        End Set
    End Property
End Class
