' Lists the fund conversions for the selected fiscal year and the current user's state agency, and
' lets the user open, create or leave them. The constructor limits FundSelector to the "FFY"
' fiscal year choice, loads the list once, then hooks FundSelectorChanged so each selector change
' reloads it through DisplayFundConversions. Each model record is wrapped in a
' FundConversionHelperVM whose read-only properties compute display values on every read, some
' through further lookups. The commands publish navigation events through the event aggregator,
' and the view path hands the selected row to a new NewFundConversion view model.
Imports System.Collections.ObjectModel
Imports System.Windows.Input

Public Class ViewFundConversion
    Inherits ViewModelBase


#Region "Constructors"

    Public Sub New()


        PageTitle = "View Fund Conversion"

        'set fund selector properties
        Me.FundSelector.AgencySelectionVisible = False
        Me.FundSelector.FundSelectionVisible = False
        Me.FundSelector.FiscalYearSelectionVisible = True
        Me.FundSelector.FiscalYearTypesVisible = False
        ' The fiscal year type is fixed to "FFY" and its chooser is hidden, so only years of that
        ' type can be picked.
        Me.FundSelector.SelectedFiscalYearType = "FFY"
        Me.FundSelector.SelectedFiscalYearLabelvisible = True
        Me.FundSelector.IsFiscalYearEnabled = True


        'load search results
        DisplayFundConversions()

        'Hook selector event
        AddHandler Me.FundSelector.FundSelectorChanged, AddressOf DisplayFundConversions

        HelpLink = Help.View_Fund_Conversion
    End Sub

#End Region

#Region "Properties"

    Private m_FundConversionsVM As ObservableCollection(Of FundConversionHelperVM)

    Public Property FundConversionsVM() As ObservableCollection(Of FundConversionHelperVM)
        Get
            ' The collection is created on first read, so DisplayFundConversions can Clear and Add
            ' even before anything has been assigned.
            If m_FundConversionsVM Is Nothing Then m_FundConversionsVM = New ObservableCollection(Of FundConversionHelperVM)
            Return m_FundConversionsVM
        End Get
        Set(ByVal value As ObservableCollection(Of FundConversionHelperVM))
            m_FundConversionsVM = value
            RaisePropertyChanged("FundConversionsVM")
        End Set
    End Property


    Private m_FundSelector As FundSelector
    Public Property FundSelector() As FundSelector
        Get
            ' The constructor reads this property first, so this lazily made instance is the one
            ' whose FundSelectorChanged event gets the reload handler; an instance assigned later
            ' through the setter has no handler attached.
            If m_FundSelector Is Nothing Then m_FundSelector = New FundSelector(AppPermissionCode)
            Return m_FundSelector
        End Get
        Set(ByVal value As FundSelector)
            m_FundSelector = value
            RaisePropertyChanged("FundSelector")
        End Set
    End Property

    Private m_ShowPopup As Boolean

    Public Property ShowPopup As Boolean

        Get
            Return m_ShowPopup
        End Get
        Set(value As Boolean)
            m_ShowPopup = value
            RaisePropertyChanged("ShowPopup")
        End Set
    End Property

    ''' <summary>
    ''' This row is handed to NewFundConversion by OnViewFundConversion; it stays Nothing until
    ''' something assigns it.
    ''' </summary>
    Private m_SelectedFC As FundConversionHelperVM
    Public Property SelectedFC() As FundConversionHelperVM
        Get
            Return m_SelectedFC
        End Get
        Set(value As FundConversionHelperVM)
            m_SelectedFC = value
            RaisePropertyChanged("SelectedFC")
        End Set
    End Property

#End Region


#Region "Commands"

    ''' <summary>
    ''' Allows screen to call new funds conversions
    ''' </summary>

    Public ReadOnly Property OnNewCommand() As ICommand

        Get
            ' Each read builds a new RelayCommand, and its CanExecute checks the
            ' CreateAFundConversion security option.
            Return New RelayCommand(AddressOf OnNew, AddressOf NewCommand_CanExecute)
        End Get
    End Property


    Private Function NewCommand_CanExecute(ByVal sender As Object) As Boolean
        Return SecurityManager.HasAccess(Model.SecurityOption.CreateAFundConversion, True)
    End Function

    Public ReadOnly Property OnCancelCommand() As ICommand

        Get
            Return New RelayCommand(AddressOf OnCancel)
        End Get
    End Property


    ''' <summary>
    ''' Allows screen to call view detail
    ''' </summary>

    Public ReadOnly Property OnViewDetailsCommand() As ICommand

        Get
            Return New RelayCommand(AddressOf OnViewFundConversion, AddressOf ViewCommand_CanExecute)
        End Get
    End Property


    ''' <summary>
    ''' Viewing details uses the same CreateAFundConversion check as creating, so a user without
    ''' that option cannot open an existing conversion either.
    ''' </summary>
    Private Function ViewCommand_CanExecute(ByVal sender As Object) As Boolean
        Return SecurityManager.HasAccess(Model.SecurityOption.CreateAFundConversion, True)
    End Function

    Public ReadOnly Property SearchResultsDoubleClickCommand() As ICommand

        Get
            ' Double-clicking a result runs the same action and permission check as
            ' OnViewDetailsCommand.
            Return New RelayCommand(AddressOf OnViewFundConversion, AddressOf ViewCommand_CanExecute)
        End Get
    End Property
#End Region

#Region "private Methods"
    ''' <summary>
    ''' Screen is used to navigate to view detail 
    ''' </summary>
    ''' <param name="e"></param>
    Public Sub OnViewFundConversion(ByVal e As Object)
        ' SelectedFC is passed on as it is, including Nothing when no row is selected.
        Dim newFundConversion = New NewFundConversion(Me.SelectedFC)
        ' The payload carries both the view name and the prepared view model, so the target screen
        ' opens on the chosen conversion.
        EventAggregatorService.EventService.GetEvent(Of Events.NavigationManagerNavigateEvent)().Publish(New Events.NavMgrNavigationPayload() With {.View = "NewFundConversion", .ViewModel = newFundConversion})
    End Sub

    ''' <summary>
    ''' Navigating backwards from this screen
    ''' </summary>
    ''' <param name="e"></param>
    Public Sub OnCancel(ByVal e As Object)
        EventAggregatorService.EventService.GetEvent(Of Events.NavigationManagerNavigateBackEvent)().Publish(Nothing)
    End Sub

    ''' <summary>
    ''' Screen is used to navigate to enter new fund conversion 
    ''' </summary>
    ''' <param name="e"></param>
    Public Sub OnNew(ByVal e As Object)
        ' Only the view name is published here, so no existing conversion is handed to the new
        ' screen.
        EventAggregatorService.EventService.GetEvent(Of Events.NavigationManagerNavigateEvent)().Publish("NewFundConversion")
    End Sub

    Private Sub DisplayFundConversions()

        ' The query is keyed on the selector's current fiscal year ID and the logged-in user's
        ' state agency. It first runs from the constructor, so SelectedFiscalYear must already be
        ' set by then, or reading .ID throws.
        Dim FCList = Model.FundConversion.GetFundConversionByFiscalYearAndStateAgency(Me.FundSelector.SelectedFiscalYear.ID, Model.AppUser.GetStateAgencyID())

        ' The list is cleared and refilled in place, so the bound collection stays the same object
        ' across reloads.
        FundConversionsVM.Clear()

        For Each eachFC In FCList
            Dim fundConversionHelperVM = New FundConversionHelperVM(eachFC)
            FundConversionsVM.Add(fundConversionHelperVM)
        Next

    End Sub

#End Region

End Class

''' <summary>
''' Wraps one Model.FundConversion record as a display row and caches nothing, so every property
''' read goes back to the record or a lookup.
''' </summary>
Public Class FundConversionHelperVM
    Inherits ViewModelBase

#Region "Properties"
    Dim m_FundConversion As Model.FundConversion
    Public Sub New(ByVal fundconversion As Model.FundConversion)
        m_FundConversion = fundconversion
    End Sub

    Public ReadOnly Property ID As Integer
        Get
            Return m_FundConversion.ID
        End Get
    End Property

    Public ReadOnly Property Year As Model.FiscalYear
        Get
            ' The fiscal year is looked up again on each read.
            Return Model.FiscalYear.GetByID(m_FundConversion.FiscalYearID)
        End Get
    End Property

    Public ReadOnly Property TransactionAmount As Decimal
        Get
            ' This reads the amount of the "to" accounting transaction. ToTalConversion returns
            ' the same value, and the "from" side appears only as an ID.
            Return m_FundConversion.ToStateAccountingTransaction.TransactionAmount

        End Get
    End Property

    ''' <summary>
    ''' obj - fundConversion Type
    ''' </summary>
    ''' 
    ''' <value>FundConversionType Lu</value>
    Public ReadOnly Property ConversionType As Model.Lookup.FundConversionType
        Get
            ' This returns Nothing when no configured type has the record's ID, and throws if more
            ' than one does.
            Return (From _fcType In Model.Configuration.Current.FundConversionTypes _
                    Where _fcType.ID = m_FundConversion.FundConversionTypeID).SingleOrDefault
        End Get
    End Property

    Public ReadOnly Property User() As String

        Get
            ' The user is fetched on each read, and UserName is then read from the result without
            ' a check.
            Dim _User = Model.AppUser.GetUser(m_FundConversion.ConversionAppUserID)
            Return _User.UserName
        End Get

    End Property

    Public ReadOnly Property ConversionDate As Date
        Get
            Return m_FundConversion.ConversionDate
        End Get
    End Property

    Public ReadOnly Property FNSApproved As Boolean
        Get
            ' A null FNSApproved reads as False.
            Return m_FundConversion.FNSApproved.GetValueOrDefault()
        End Get
    End Property

    Public ReadOnly Property ToTalConversion As Decimal
        Get
            Return m_FundConversion.ToStateAccountingTransaction.TransactionAmount
        End Get
    End Property

    Public ReadOnly Property CommentthreadID As Integer
        Get
            Return m_FundConversion.CommentThreadID
        End Get
    End Property

    Public ReadOnly Property FromStateAccountingTransactionID As Integer
        Get
            Return m_FundConversion.FromStateAccountingTransactionID
        End Get
    End Property

    Public ReadOnly Property ToStateAccountingTransactionID As Integer
        Get
            Return m_FundConversion.ToStateAccountingTransactionID
        End Get
    End Property


#End Region

End Class
