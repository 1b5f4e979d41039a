''' <summary>
''' The invoice rates the EBCI invoice screens ask for in this pop-up: bank fee per food instrument,
''' check stock boxes and their cost, and for EBT invoices the per-household fee and card cost.
''' </summary>
Partial Public Class ConfigRequirementsEBCI

    Private m_ShowPopup As Boolean

    Public Sub New(IsEBT As Boolean)
        Me.IsEBT = IsEBT
    End Sub

    ''' <summary>True for the EBT invoice (household fee and card cost), False for the food-instrument one.</summary>
    Public ReadOnly Property IsEBT As Boolean

    Public Property BankProcessingFee As Decimal?
    Public Property CheckStock As Integer?
    Public Property CostPerBoxCheckStock As Decimal?
    Public Property EBTFeePerHouseholdPerMonth As Decimal?
    Public Property CostPerEBTCard As Decimal?

    Public Property ShowPopup As Boolean
        Get
            Return m_ShowPopup
        End Get
        Set(value As Boolean)
            m_ShowPopup = value
            RaisePropertyChanged("ShowPopup")
        End Set
    End Property

End Class
