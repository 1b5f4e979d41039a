' Builds a screen of state agency invoices, loaded once in the constructor from the finance data
' service, with each record wrapped in an EBCIHelper for binding. When the service returns
' nothing, the list stays empty and an informational status message is posted instead. EBCIHelper
' works out its display values on every read, some through further lookups of the pre-transaction,
' the adjustments and the app user. The commands publish navigation events through the event
' aggregator to open the paper or EBT invoice generation screens, or to go back. Visibility of the
' invoiced format column follows the system's EBT configuration.
Imports Tormevo.Model

Public Class ManageEBCI
    Inherits ViewModelBase

    Private m_ToolTip As String
    Private m_ClosedMonths As Boolean
    Private m_StateInvoices As List(Of EBCIHelper)               'normal state invoices

    Sub New()
        ' Set before loading so that a null or empty result still leaves a bindable empty list
        ' rather than Nothing.
        m_StateInvoices = New List(Of EBCIHelper)
        Dim dblist As List(Of StateAgencyInvoice) = DataServicesFactory.GetFinanceDataService.GetStateAgencyInvoiceTransactions()
        If Not dblist Is Nothing AndAlso Not dblist.Count = 0 Then
            StateInvoices = (From St In dblist
                    Select New EBCIHelper(St)).ToList
        Else
            PostStatusMessage(StringTable.Finance.OtherIncome.InformationMessages.NoResultFound, Tormevo.Clinic.ViewModel.Events.StatusMessageTypeEnum.Informational)
        End If

        ClosedMonths = True
        ToolTip = StringTable.Finance.EBCI.InformationMessages.CreateInvoice
        HelpLink = Help.Manage_EBCI_Billing
    End Sub
    Property ToolTip As String
        Get
            Return Me.m_ToolTip
        End Get
        Set(value As String)
            m_ToolTip = value
            RaisePropertyChanged("ToolTip")
        End Set
    End Property
    Property ClosedMonths As Boolean
        Get
            Return Me.m_ClosedMonths
        End Get
        Set(value As Boolean)
            m_ClosedMonths = value
            RaisePropertyChanged("ClosedMonths")
        End Set
    End Property
    Property StateInvoices As List(Of EBCIHelper)
        Get
            Return m_StateInvoices
        End Get
        Set(value As List(Of EBCIHelper))
            ' No PropertyChanged is raised here, unlike ToolTip and ClosedMonths, so reassigning
            ' after binding won't refresh the view.
            m_StateInvoices = value
        End Set
    End Property
    Public Class EBCIHelper : Inherits ViewModelBase
        Private m_StateAgencyInvoice As StateAgencyInvoice
        Public Sub New(ByVal StateAgencyInvoice As StateAgencyInvoice)
            m_StateAgencyInvoice = StateAgencyInvoice
        End Sub
        Public ReadOnly Property LastRedemptionDate As Date
            Get
                Return m_StateAgencyInvoice.LastRedemptionDate
            End Get
        End Property
        Public ReadOnly Property Amount As Decimal
            Get
                ' Nothing is cached, so each read queries the pre-transaction and the adjustments
                ' again. For example, a transaction of 500 with adjustments totalling 120 shows
                ' 380.
                Dim AccTransaction As StateAccountingPreTransaction = StateAccountingPreTransaction.GetTransactionsByID(m_StateAgencyInvoice.StateAccountingPreTransactionID)
                Dim AdjustmentAmount As Decimal = StateAgencyInvoiceAdjustment.GetTotalAdjustmentAmount(m_StateAgencyInvoice.ID)
                Return AccTransaction.Amount - AdjustmentAmount
            End Get
        End Property
        Public ReadOnly Property TransactionUser As String
            Get
                ' The user is looked up again on every read of this property.
                Return AppUser.GetUser(m_StateAgencyInvoice.LastModifiedByAppUserID).UserName
            End Get
        End Property
        Public ReadOnly Property InvoicePaid As Boolean?
            Get
                ' A missing IsPaid is reported as False, so the returned nullable always holds a
                ' value.
                Return New Boolean?(If(m_StateAgencyInvoice.IsPaid.HasValue, m_StateAgencyInvoice.IsPaid.Value, False))
            End Get
        End Property
        Public ReadOnly Property InvoicedFormat As String
            Get
                ' A missing IsEBT counts as False, so such invoices show as "Paper".
                If m_StateAgencyInvoice.IsEBT.GetValueOrDefault Then
                    Return "EBT"
                Else
                    Return "Paper"
                End If
            End Get
        End Property
    End Class
    Private Sub OnNewEBCI(ByVal Obj As Object)
        ' The string is the navigation key of the target screen. The EBT variant below differs
        ' only in this key.
        EventAggregatorservice.EventService.GetEvent(Of Events.NavigationManagerNavigateEvent).Publish("GenerateInvoiceEBCI")
    End Sub
    Private Sub OnNewEBTEBCI(ByVal Obj As Object)
        EventAggregatorservice.EventService.GetEvent(Of Events.NavigationManagerNavigateEvent).Publish("GenerateInvoiceEBCIEBT")
    End Sub
    Private Sub OnCancel(ByVal Obj As Object)
        EventAggregatorservice.EventService.GetEvent(Of Events.NavigationManagerNavigateBackEvent).Publish(Nothing)
    End Sub
    ReadOnly Property IsEBTEnabled() As Boolean
        Get
            Return SystemConfiguration.Current.IsEBTEnabled
        End Get
    End Property
    ReadOnly Property IsNotFullyEBTEnabled() As Boolean
        Get
            Return Not SystemConfiguration.Current.IsFullyEBT
        End Get
    End Property
    ReadOnly Property ShouldInvoicedFormatBeVisible() As Boolean
        Get
            ' Uses And, so both configuration reads always run. This is true only when EBT is
            ' enabled but not exclusive, which is when invoices can be of either format.
            Return IsEBTEnabled And IsNotFullyEBTEnabled
        End Get
    End Property
    Public ReadOnly Property NewEBCICommand() As System.Windows.Input.ICommand
        Get
            ' A new RelayCommand is built on each get. Its predicate grants execution only with
            ' update access to the state agency invoice module.
            Return New RelayCommand(AddressOf Me.OnNewEBCI,
                             Function(x)
                                 Return SecurityManager.HasUpdateAccess(SystemModules.ManageStateAgencyInvoices, True)
                             End Function)
        End Get
    End Property
    Public ReadOnly Property NewEBTEBCICommand() As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(AddressOf Me.OnNewEBTEBCI,
                             Function(x)
                                 Return SecurityManager.HasUpdateAccess(SystemModules.ManageStateAgencyInvoices, True)
                             End Function)
        End Get
    End Property
    Public ReadOnly Property OnCancelCommand() As System.Windows.Input.ICommand
        Get
            ' No can-execute predicate is supplied, unlike the two generate commands.
            Return New RelayCommand(AddressOf Me.OnCancel)
        End Get
    End Property
End Class
