' Searches rebate contracts by manufacturer and date range, and opens pages to create, view or
' re-formulate them. The constructor loads the rebate suppliers and starts an unfiltered
' background search. Page_Load resets the filters and runs the filter command again. Filter and
' Clear both hand off to OnThreadedSearch on an asynchronous task, which swaps in a new
' RebateContracts collection and then clears IsPageLoading. The EndDate-versus-StartDate check
' runs whenever EndDate is set and again before a filtered search. The row and toolbar commands
' publish navigation events, some of which carry newly built view models.
Imports System.Collections.ObjectModel, System.ServiceModel, System.Collections.Generic, System.Linq, System.Text, System.ComponentModel, System.Collections.Specialized, System.Windows
Imports System.Windows.Input
Imports Tormevo.Framework
Imports Tormevo.Model

Public Class ModifyRebateContract

    Inherits ViewModelBase

#Region "Fields"
    ''' <summary>
    ''' Supplier choices for the manufacturer filter, reloaded both in the constructor and on every
    ''' page load.
    ''' </summary>
    Private m_Manufacturers As IList(Of FormulaSupplier)

    Private m_StartDate As DateTime?
    Dim m_EndDate As DateTime?
    Private m_RebateContracts As ThreadSafeObservableCollection(Of RebateContract)
    Private m_SelectedRebateContract As RebateContract
    Private m_IsRebateContractViewable As Boolean
    Private m_IsRebateContractEditable As Boolean

    Private m_RebateContract As RebateContract
    Private m_SelectedManufacturer As FormulaSupplier
    ''' <summary>
    ''' Handed unchanged to each DefineRebateContract view model opened from the results.
    ''' </summary>
    Private m_RebateContractsList As List(Of RebateContract) = New List(Of RebateContract)
#End Region

#Region " Constructors "
    Public Sub New()
        MyBase.New()

        PageIsDirty = False

        HelpLink = Help.Search_Rebate_Contract

        Me.Manufacturers = Tormevo.Model.FormulaSupplier.GetAllRebateFormulaSuppliers()
        ' Raised before the background search starts; OnThreadedSearch lowers it when the search
        ' finishes.
        Me.IsPageLoading = True

        ' The first search has no filters, so it covers every manufacturer across the full date
        ' range.
        Me.StartAsynchronousTasks(
            New Tuple(Of Action(Of Object), Object)(AddressOf Me.OnThreadedSearch, Nothing))

    End Sub

    Sub Page_Load() Handles MyBase.PageLoaded
        ' Drops validation errors left from a previous visit before the filters are reset.
        If Not IsValid Then
            ClearAllValidationErrors()
        End If

        Manufacturers = Tormevo.Model.FormulaSupplier.GetAllRebateFormulaSuppliers()

        ' Setting EndDate to Nothing runs Validate, which clears the EndDate error and adds none
        ' because EndDate has no value.
        EndDate = Nothing
        StartDate = Nothing
        SelectedManufacturer = Nothing

        ' Runs through the command so that a reset page goes through the same validation gate and
        ' asynchronous search as a user-started filter.
        OnFilter.Execute(Nothing)

    End Sub

#End Region

#Region "Properties"

    Public Property IsRebateContractViewable As Boolean
        Get
            Return m_IsRebateContractViewable
        End Get
        Set(value As Boolean)
            m_IsRebateContractViewable = value
            RaisePropertyChanged("IsRebateContractViewable")
        End Set
    End Property

    Public Property IsRebateContractEditable As Boolean
        Get
            Return m_IsRebateContractEditable
        End Get
        Set(value As Boolean)
            m_IsRebateContractEditable = value
            RaisePropertyChanged("IsRebateContractEditable")
        End Set
    End Property

    Public ReadOnly Property RebateContract As RebateContract
        Get
            Return m_RebateContract
        End Get
    End Property

    Public Property SelectedRebateContract As RebateContract
        Get
            Return m_SelectedRebateContract
        End Get
        Set(value As RebateContract)
            m_SelectedRebateContract = value
            RaisePropertyChanged("SelectedRebateContract")
        End Set
    End Property

    Public Property Manufacturers As IList(Of FormulaSupplier)
        Get
            Return m_Manufacturers
        End Get
        Set(ByVal value As IList(Of FormulaSupplier))
            m_Manufacturers = value
            RaisePropertyChanged("Manufacturers")

        End Set


    End Property
    Public Property StartDate As DateTime?
        Get
            Return m_StartDate
        End Get
        Set(value As DateTime?)
            m_StartDate = value
            RaisePropertyChanged("StartDate")
        End Set
    End Property

    Public Property EndDate As DateTime?
        Get
            Return m_EndDate
        End Get
        Set(value As DateTime?)
            m_EndDate = value
            ' Validation runs before the change notice, so any error already exists when bindings
            ' refresh.
            Me.Validate("EndDate")
            RaisePropertyChanged("EndDate")
        End Set
    End Property

    Public Property RebateContracts As ThreadSafeObservableCollection(Of RebateContract)
        Get
            ' Created lazily so that OnThreadedSearch can call Clear before any collection has
            ' been assigned.
            If m_RebateContracts Is Nothing Then
                m_RebateContracts = New ThreadSafeObservableCollection(Of RebateContract)()
            End If
            Return m_RebateContracts
        End Get
        Set(value As ThreadSafeObservableCollection(Of RebateContract))
            m_RebateContracts = value
            RaisePropertyChanged("RebateContracts")
        End Set
    End Property

    Public Property SelectedManufacturer As FormulaSupplier
        Get
            Return m_SelectedManufacturer
        End Get
        Set(value As FormulaSupplier)
            m_SelectedManufacturer = value
            RaisePropertyChanged("SelectedManufacturer")
        End Set
    End Property

    Public ReadOnly Property OnViewRebateContract As ICommand
        Get
            ' A new command is built on each read, and it can execute only with access to
            ' DefineRebateContract.
            Return New RelayCommand(AddressOf ViewRebateContract, AddressOf ViewRebateContract_CanExecute)
        End Get
    End Property

    Private Function ViewRebateContract_CanExecute(sender As Object) As Boolean
        Return SecurityManager.HasAccess(TormevoApps.DefineRebateContract, True)
    End Function

    ''' <summary>
    ''' Always reports False, and the setter ignores its value and stores False, so this page is
    ''' never read-only.
    ''' </summary>
    Public Overrides Property PageIsReadOnly As Boolean
        Get
            Return False
        End Get
        Set(ByVal value As Boolean)
            m_PageIsReadOnly = False
            RaisePropertyChanged("PageIsReadOnly")
        End Set
    End Property
#End Region

#Region "Commands"


    Public ReadOnly Property OnFilter As ICommand
        Get
            Return New RelayCommand(AddressOf OnFilterSelected)
        End Get
    End Property

    Public ReadOnly Property OnClear As ICommand
        Get
            Return New RelayCommand(AddressOf OnClearSelected)
        End Get
    End Property

    Public ReadOnly Property OnNew As ICommand
        Get
            ' Opens DefineRebateContract with no contract selected, and is enabled only for users
            ' with update access.
            Return New RelayCommand(AddressOf onViewClicked, Function() SecurityManager.HasUpdateAccess(TormevoApps.DefineRebateContract, True))
        End Get
    End Property

    Private Function ViewCommand_CanExecute(sender As Object) As Boolean
        Return SecurityManager.HasAccess(TormevoApps.DefineRebateContract, True)
    End Function

    Public ReadOnly Property OnCancel As ICommand
        Get
            Return New RelayCommand(AddressOf OncancelClicked)
        End Get
    End Property

    Public ReadOnly Property SearchResultsDoubleClickCommand As ICommand
        Get
            Return New RelayCommand(AddressOf ViewRebateContract, AddressOf ViewRebateContract_CanExecute)
        End Get

    End Property

    Public ReadOnly Property ModifyPrescriptionCommand As ICommand
        Get
            Return New RelayCommand(AddressOf OnModifyPrescription, Function() SecurityManager.HasUpdateAccess(TormevoApps.DefineRebateContract, True))
        End Get
    End Property

#End Region

#Region "Methods"
    Private Sub onViewClicked(e As Object)
        ' CType from a String to the payload class depends on a conversion operator that the
        ' payload type defines.
        EventAggregatorservice.EventService.GetEvent(Of Events.NavigationManagerNavigateEvent).Publish(CType("DefineRebateContract", Events.NavMgrNavigationPayload))
    End Sub

    Private Sub OncancelClicked(e As Object)
        EventAggregatorservice.EventService.GetEvent(Of Events.NavigationManagerNavigateBackEvent).Publish(Nothing)
    End Sub

    ''' <summary>
    ''' Clears all errors and re-checks EndDate. If the page is invalid, it shows the summary and
    ''' returns early, so the results already on screen stay in place.
    ''' </summary>
    Private Sub OnFilterSelected(NavigateTo As Object)
        ClearAllValidationErrors()
        CheckPreSaveValidation()

        If Not IsValid() Then

            IsValidationErrorSummaryVisible = True
            Return
        End If

        Me.IsPageLoading = True

        Me.StartAsynchronousTasks(
            New Tuple(Of Action(Of Object), Object)(AddressOf Me.OnThreadedSearch, NavigateTo))

    End Sub

    Private Sub OnThreadedSearch(NavigateTo As Object)
        ' Empties the bound list at once; the assignments below then replace the whole collection,
        ' and the setter raises a change notice for the new instance.
        RebateContracts.Clear()

        ' A missing bound widens the range. For example, StartDate 1 March with no EndDate
        ' searches from 1 March to DateTime.MaxValue.
        Dim effectiveStartDate = DateTime.MinValue
        Dim effectiveEndDate = DateTime.MaxValue

        If StartDate.HasValue Then
            effectiveStartDate = StartDate.Value
        End If

        If EndDate.HasValue Then
            effectiveEndDate = EndDate.Value
        End If

        ' Passing Nothing instead of an ID asks for contracts from every manufacturer.
        If SelectedManufacturer IsNot Nothing Then
            RebateContracts = New ThreadSafeObservableCollection(Of RebateContract)(RebateContract.GetRebateContractsForNormalNonForecastRelated(SelectedManufacturer.ID, effectiveStartDate, effectiveEndDate))

        Else
            RebateContracts = New ThreadSafeObservableCollection(Of RebateContract)(RebateContract.GetRebateContractsForNormalNonForecastRelated(Nothing, effectiveStartDate, effectiveEndDate))

        End If

        ' Lowers the loading flag set by whichever caller started this task.
        Me.IsPageLoading = False

    End Sub


    Public Overrides Sub CheckPreSaveValidation()
        ' If EndDate has not been validated yet, assigning it to itself runs the setter and so
        ' Validate. This catches a bad date pair even when the user never edited EndDate.
        If Not HasBeenValidated("EndDate") Then EndDate = m_EndDate
    End Sub

    Public Sub Validate(ByVal propertyName As String)
        ClearValidationErrors(propertyName)
        If String.Equals(propertyName, "EndDate") Then
            ' The check needs both dates. For example, StartDate 10 May with EndDate 5 May adds
            ' the ContractEndDate error, while equal dates pass.
            If StartDate.HasValue And EndDate.HasValue Then
                If EndDate.Value < StartDate.Value Then AddValidationError(propertyName, StringTable.DefineRebateContract.ValidationErrorMessages.ContractEndDate, MessageType.Erratum)
            End If
        Else
            ' Any property name other than EndDate just hides the error summary.
            Me.IsValidationErrorSummaryVisible = False
        End If

    End Sub
    ''' <summary>
    ''' Skips the validation gate because empty filters cannot fail the date check; setting EndDate
    ''' to Nothing also clears its error.
    ''' </summary>
    Private Sub OnClearSelected(NavigateTo As Object)

        SelectedManufacturer = Nothing
        StartDate = Nothing
        EndDate = Nothing

        Me.IsPageLoading = True

        Me.StartAsynchronousTasks(
            New Tuple(Of Action(Of Object), Object)(AddressOf Me.OnThreadedSearch, NavigateTo))

    End Sub
    Private Sub ViewRebateContract(NavigateTo As Object)
        ' Builds the detail view model from the highlighted row and the shared list, then
        ' navigates to it.
        Dim viewmodel As New DefineRebateContract(SelectedRebateContract, m_RebateContractsList)
        EventAggregatorservice.EventService.GetEvent(Of Events.NavigationManagerNavigateEvent).Publish(New Events.NavMgrNavigationPayload() With {.View = "DefineRebateContract", .ViewModel = viewmodel})
    End Sub


    Private Sub OnModifyPrescription(NavigateTo As Object)
        ' The formula-change page gets a fresh view model that is not tied to the selected row.
        Dim viewmodel As New ChangeRebateContractFormula()
        EventAggregatorservice.EventService.GetEvent(Of Events.NavigationManagerNavigateEvent).Publish(New Events.NavMgrNavigationPayload() With {.View = "ChangeRebateContractFormula", .ViewModel = viewmodel})
    End Sub

#End Region

End Class
