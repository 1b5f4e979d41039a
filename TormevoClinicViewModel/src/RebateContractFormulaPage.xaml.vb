' Drives a screen that moves prescriptions from a prior rebate contract to a new one, remapping
' food subcategories along the way. Choosing both contracts compares their IDs. For different
' contracts the new effective date is the new contract's start date. For the same contract the
' user picks from that contract's distinct detail effective dates. Load validates the choices and
' builds one RebateContractDetailVM row per detail of the prior contract, each offering the
' subcategories of the new contract's details. Save validates again and runs on a background task,
' collecting (prior, new) subcategory ID pairs and calling
' ChangePrescriptionsBasedOnNewRebateContract with the prior date and the chosen new date.
Imports System.Windows.Controls.DataVisualization.Charting
Imports System.Windows.Controls.DataVisualization.Charting.Primitives
Imports Tormevo.Model
Imports Tormevo.Framework
Imports Tormevo.ProxyService
Imports Tormevo.Clinic.ViewModel.Events

Public Class ChangeRebateContractFormula : Inherits ViewModelBase

#Region "Constructor"

    Public Sub New()

        ' Both pickers are filled from this one query result; when it returns Nothing, both
        ' collections stay Nothing.
        Dim tmpPriorRebateContractList = RebateContract.GetRebateContractsForNormalNonForecastRelated(Nothing, Nothing, Nothing)
        If tmpPriorRebateContractList IsNot Nothing Then
            ' The prior and new lists each get their own collection object, built from the same
            ' contracts, so both pickers offer the same choices.
            m_PriorRebateContracts = New Framework.ThreadSafeObservableCollection(Of RebateContract)(tmpPriorRebateContractList)
            m_NewRebateContracts = New Framework.ThreadSafeObservableCollection(Of RebateContract)(tmpPriorRebateContractList)
        Else
        End If

    End Sub

#End Region


#Region "Dependency Properties"

    ''' <summary>
    ''' Gets or sets the FoodSubcategories per the rebate contract
    ''' </summary>
    ''' <value>FoodSubcategories per the contract</value>
    Dim m_FoodSubcategoryDetails As ThreadSafeObservableCollection(Of RebateContractDetailVM)
    ''' <summary>
    ''' Holds the rows built by the last Load; save reads the user's choices from these rows.
    ''' </summary>
    Public Property FoodSubcategoryDetails() As ThreadSafeObservableCollection(Of RebateContractDetailVM)
        Get
            Return Me.m_FoodSubcategoryDetails
        End Get
        Set(ByVal value As ThreadSafeObservableCollection(Of RebateContractDetailVM))
            m_FoodSubcategoryDetails = value
            Me.RaisePropertyChanged("FoodSubcategoryDetails")
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets whether a prior rebate contract is selected.
    ''' </summary>
    ''' <value> prior rebate contract details row is visible flag</value>
    Dim m_IsSelectedPriorRebateContract As Boolean = False
    ''' <summary>
    ''' Set by the SelectedPriorRebateContract setter: True whenever a prior contract is selected,
    ''' False when the selection is cleared.
    ''' </summary>
    Public Property IsSelectedPriorRebateContract() As Boolean
        Get
            Return Me.m_IsSelectedPriorRebateContract

        End Get
        Set(ByVal value As Boolean)
            m_IsSelectedPriorRebateContract = value
            Me.RaisePropertyChanged("IsSelectedPriorRebateContract")
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets if prior and new rebate contracts is the same
    ''' </summary>
    ''' <value>Prior & New rebate contract is same</value>
    Dim m_SameRebateContract As Boolean = False
    ''' <summary>
    ''' Set when a new contract is chosen, by comparing its ID with the prior contract's ID;
    ''' Validate, Load and Save all branch on it.
    ''' </summary>
    Public Property SameRebateContract() As Boolean
        Get
            Return Me.m_SameRebateContract
        End Get
        Set(ByVal value As Boolean)
            m_SameRebateContract = value
            RaisePropertyChanged("SameRebateContract")
        End Set
    End Property


    ''' <summary>
    ''' Gets or sets the old rebate contract
    ''' </summary>
    ''' <value>Prior rebate contract</value>
    Dim m_PriorRebateContracts As ThreadSafeObservableCollection(Of RebateContract)
    Public Property PriorRebateContracts() As ThreadSafeObservableCollection(Of RebateContract)
        Get
            Return m_PriorRebateContracts
        End Get
        Set(ByVal value As ThreadSafeObservableCollection(Of RebateContract))
            m_PriorRebateContracts = value
            Me.RaisePropertyChanged("PriorRebateContracts")
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the selected old rebate contract
    ''' </summary>
    ''' <value>Selected Prior rebate contract</value>
    Dim m_SelectedPriorRebateContract As RebateContract
    Public Property SelectedPriorRebateContract() As RebateContract
        Get
            Return m_SelectedPriorRebateContract
        End Get
        Set(ByVal value As RebateContract)
            m_SelectedPriorRebateContract = value
            If m_SelectedPriorRebateContract IsNot Nothing Then
                LoadPriorRebateContractEffectiveDate()
                ' Assigning the new contract to itself reruns its setter, so the same/different
                ' comparison and the new effective dates are recomputed against the prior contract
                ' just chosen.
                SelectedNewRebateContract = SelectedNewRebateContract
                IsSelectedPriorRebateContract = True
            Else
                IsSelectedPriorRebateContract = False
            End If
            Me.RaisePropertyChanged("SelectedPriorRebateContract")
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the New rebate contract
    ''' </summary>
    ''' <value>NEW rebate contracts</value>
    Dim m_NewRebateContracts As ThreadSafeObservableCollection(Of RebateContract)
    Public Property NewRebateContracts() As ThreadSafeObservableCollection(Of RebateContract)
        Get
            Return Me.m_NewRebateContracts
        End Get
        Set(ByVal value As ThreadSafeObservableCollection(Of RebateContract))
            m_NewRebateContracts = value
            Me.RaisePropertyChanged("NewRebateContracts")
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the selected new rebate contract
    ''' </summary>
    ''' <value>Selected NEW rebate contract</value>
    Dim m_SelectedNewRebateContract As RebateContract
    Public Property SelectedNewRebateContract() As RebateContract
        Get
            Return m_SelectedNewRebateContract
        End Get
        Set(ByVal value As RebateContract)
            m_SelectedNewRebateContract = value
            ' Dates load only when a contract is chosen; clearing the selection leaves the earlier
            ' dates and flags as they were.
            If m_SelectedNewRebateContract IsNot Nothing Then
                LoadNewRebateContractDetailEffectiveStartDate()
            End If
            Me.RaisePropertyChanged("SelectedNewRebateContract")
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the Effective Date of the Prior Rebate Contract
    ''' </summary>
    ''' <value> Prior Rebate Contract Effecive adte</value>
    Dim m_PriorEffectiveDate As String
    ''' <summary>
    ''' Effective dates are kept as short date strings, and they are passed in that form to
    ''' ChangePrescriptionsBasedOnNewRebateContract.
    ''' </summary>
    Public Property PriorEffectiveDate() As String
        Get
            Return Me.m_PriorEffectiveDate
        End Get
        Set(ByVal value As String)
            m_PriorEffectiveDate = value
            Me.RaisePropertyChanged("PriorEffectiveDate")
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the Effective Date of the New Rebate Contract 
    ''' </summary>
    ''' <value> NEW Rebate Contract Effecive date</value>
    Dim m_NewEffectiveDate As String
    Public Property NewEffectiveDate() As String
        Get
            Return m_NewEffectiveDate
        End Get
        Set(ByVal value As String)
            m_NewEffectiveDate = value
            Me.RaisePropertyChanged("NewEffectiveDate")
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the Rebate Contract Details 
    ''' </summary>
    ''' <value> Rebate Contract Details for the same Contract</value>
    Dim m_RebateContractDetailsEffectiveDate As ThreadSafeObservableCollection(Of RebateContractDetail)
    ''' <summary>
    ''' Filled only when the prior and new contracts are the same; the user picks one entry as the
    ''' new effective date.
    ''' </summary>
    Public Property RebateContractDetailsEffectiveDate() As ThreadSafeObservableCollection(Of RebateContractDetail)
        Get
            Return Me.m_RebateContractDetailsEffectiveDate
        End Get
        Set(ByVal value As ThreadSafeObservableCollection(Of RebateContractDetail))
            m_RebateContractDetailsEffectiveDate = value
            Me.RaisePropertyChanged("RebateContractDetailsEffectiveDate")
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the Selected Rebate Contract effective start date
    ''' </summary>
    ''' <value>Selected Rebate Contract effective start date</value>
    Dim m_SelectedRebateContractDetailsEffectiveDate As RebateContractDetail
    Public Property SelectedRebateContractDetailsEffectiveDate() As RebateContractDetail
        Get
            Return m_SelectedRebateContractDetailsEffectiveDate
        End Get
        Set(ByVal value As RebateContractDetail)
            m_SelectedRebateContractDetailsEffectiveDate = value
            Me.RaisePropertyChanged("SelectedRebateContractDetailsEffectiveDate")
        End Set
    End Property

#End Region

#Region "Class Methods"


    ''' <summary>
    ''' Loads Prior Rebate Contract Effective Date, when user select Prior Rebate Contract
    ''' </summary>
    Private Sub LoadPriorRebateContractEffectiveDate()
        ' Uses the current culture's short date format.
        PriorEffectiveDate = SelectedPriorRebateContract.ContractStartDate.ToShortDateString
    End Sub

    ''' <summary>
    ''' Loads New Rebate Contract Detail (prescription) Effective Start Date, when user select a new rebate contract
    ''' When Prior and New Rebate Contracts are the same, it will load the list of the contract's detail effective dates, other wise
    ''' it is just to load effective start date
    ''' </summary>
    Private Sub LoadNewRebateContractDetailEffectiveStartDate()

        'Load New Rebate Contract Detail effective date
        'only when new rebate and perior rebate contract are not the same
        If SelectedPriorRebateContract.ID <> SelectedNewRebateContract.ID Then
            ' The contracts differ, so the new contract's own start date becomes the new effective
            ' date.
            SameRebateContract = False
            NewEffectiveDate = SelectedNewRebateContract.ContractStartDate.ToShortDateString
        Else
            ' The contracts are the same, so the contract is reloaded by ID and the user picks
            ' among its detail effective dates.
            SameRebateContract = True
            Dim myEditRebateContract As RebateContract = RebateContract.GetRebateContractbyId(SelectedNewRebateContract.ID)
            If myEditRebateContract IsNot Nothing Then
                If myEditRebateContract.RebateContractDetails IsNot Nothing Then
                    ' Keeps details whose effective start date differs from the prior contract's
                    ' start date, groups them by date and keeps the first of each group. For
                    ' example, details dated A, A, B and C, where C is the prior start date, give
                    ' one detail for A and one for B.
                    Dim x = From newRebateContract In myEditRebateContract.RebateContractDetails
                            Where newRebateContract.EffectiveStartDate <> SelectedPriorRebateContract.ContractStartDate
                            Group By effectivedate = newRebateContract.EffectiveStartDate Into g = Group
                            Select g.First
                    ' The field is replaced directly, so the change notification is raised by hand
                    ' on the next line.
                    m_RebateContractDetailsEffectiveDate = New ThreadSafeObservableCollection(Of RebateContractDetail)(x)
                    RaisePropertyChanged("RebateContractDetailsEffectiveDate")
                Else
                End If
            Else
            End If
        End If

    End Sub


    Private Sub OnSave(ByVal Obj As Object)

        Validate()
        ' Validate records errors, and IsValid then reads the result.
        If IsValid() Then
            IsPageLoading = True

            ' The busy flag is set before the save runs as an asynchronous task; OnThreadedSave
            ' clears it when the update returns.
            StartAsynchronousTasks(New Tuple(Of Action(Of Object), Object)() {New Tuple(Of Action(Of Object), Object)(AddressOf OnThreadedSave, Obj)})
        Else
            IsValidationErrorSummaryVisible = True
        End If
    End Sub

    Private Sub OnThreadedSave(Obj As Object)

        Dim UpdateSuccess As Boolean
        ' Each pair holds a row's prior subcategory ID and its chosen new subcategory ID; rows
        ' with no choice add nothing. For example, three rows with two choices give two pairs.
        Dim FoodSubcategory = New List(Of Tuple(Of Integer, Integer))

        For Each rebateContractDetailVM In FoodSubcategoryDetails
            If rebateContractDetailVM.SelectedNewFoodSubcategory IsNot Nothing Then
                FoodSubcategory.Add(New Tuple(Of Integer, Integer)(rebateContractDetailVM.PriorFoodSubcategory.ID, rebateContractDetailVM.SelectedNewFoodSubcategory.ID))
            End If
        Next

        ' Different contracts use the NewEffectiveDate string; the same contract uses the start
        ' date of the chosen detail.
        If Not SameRebateContract Then
            UpdateSuccess = RebateContract.ChangePrescriptionsBasedOnNewRebateContract(PriorEffectiveDate, NewEffectiveDate, FoodSubcategory)

        Else
            UpdateSuccess = RebateContract.ChangePrescriptionsBasedOnNewRebateContract(PriorEffectiveDate, SelectedRebateContractDetailsEffectiveDate.EffectiveStartDate, FoodSubcategory)
        End If

        ' The busy flag is cleared whatever the outcome, and then the status message reports
        ' success or a warning.
        IsPageLoading = False
        If UpdateSuccess Then
            PostStatusMessage("Prescription(s) Updated")
        Else
            PostStatusMessage("Prescription(s) Not Updated", StatusMessageTypeEnum.Warning)
        End If

    End Sub


    ''' <summary>
    ''' Cancel and navigate back.
    ''' </summary>
    Private Sub OnCancel(Obj As Object)
         ' Cancel publishes a navigate-back event with no payload and saves nothing.
         EventAggregatorservice.EventService.GetEvent(Of NavigationManagerNavigateBackEvent)().Publish(Nothing)
    End Sub

    ''' <summary>
    ''' Both contracts are reloaded by ID, so the rows are built from their details as returned at
    ''' Load time rather than from the picker objects.
    ''' </summary>
    Private Sub OnLoadRebateContractData(IsSameRebateContract As Boolean)
        Dim rebate As List(Of RebateContractDetail)
        Dim myRebateContract As RebateContract = RebateContract.GetRebateContractbyId((SelectedPriorRebateContract).ID)
        Dim myEditRebateContract As RebateContract = RebateContract.GetRebateContractbyId(SelectedNewRebateContract.ID)
        ' Rows are built only when both contracts have details; otherwise an informational message
        ' names the side without details, checking the prior contract first.
        If myRebateContract.RebateContractDetails IsNot Nothing AndAlso myEditRebateContract.RebateContractDetails IsNot Nothing Then
            ' A new collection replaces any rows from an earlier Load; the notification is raised
            ' once, after all rows are added.
            m_FoodSubcategoryDetails = New ThreadSafeObservableCollection(Of RebateContractDetailVM)
            If IsSameRebateContract Then
                ' For the same contract, only details whose effective start date matches the
                ' chosen date supply candidates.
                rebate = (From newRebateContract In myEditRebateContract.RebateContractDetails
                          Where newRebateContract.EffectiveStartDate = SelectedRebateContractDetailsEffectiveDate.EffectiveStartDate).ToList()
            Else
                rebate = myEditRebateContract.RebateContractDetails
            End If
            ' One row is built per prior detail, and each row gets the subcategory of every detail
            ' in the candidate list, fetched one at a time. For example, 2 prior details and 3
            ' candidate details give 2 rows of 3 candidates each, from 6 lookups; a subcategory
            ' used by several details is listed once per detail.
            For Each rcd In myRebateContract.RebateContractDetails
                Dim tempFoodSubcat As RebateContractDetailVM
                tempFoodSubcat = New RebateContractDetailVM(rcd.FoodSubcategoryID)
                For Each rebaterec In rebate
                    Dim subcatid As Integer = rebaterec.FoodSubcategoryID
                    Dim newFoodSubcategory As FoodSubcategory = FoodSubcategory.GetFoodSubcategory(subcatid)
                    tempFoodSubcat.NewFoodSubcategories.Add(newFoodSubcategory)
                Next
                FoodSubcategoryDetails.Add(tempFoodSubcat)
            Next
            RaisePropertyChanged("FoodSubcategoryDetails")
        Else
            If myRebateContract.RebateContractDetails Is Nothing Then
                PostStatusMessage("There's no Rebate Contract Detail for Selected Prior Rebate", StatusMessageTypeEnum.Informational)

            Else
                PostStatusMessage("There's no Rebate Contract Detail for Selected New Rebate", StatusMessageTypeEnum.Informational)
            End If
        End If
    End Sub

    Private Sub OnLoad(Obj As Object)
        Validate()
        If (IsValid()) Then
            ' Both branches pass the current value of SameRebateContract: True in the first branch
            ' and False in the second.
            If SameRebateContract Then
                OnLoadRebateContractData(SameRebateContract)
            Else
                OnLoadRebateContractData(False)
            End If
        Else
            IsValidationErrorSummaryVisible = True
        End If

    End Sub

#End Region

#Region "Command Methods"

    ''' <summary>
    ''' Gets the command to save rebate contract.
    ''' </summary>
    ''' <value>The command to save.</value>
    Public ReadOnly Property SaveCommand() As System.Windows.Input.ICommand
        Get
            ' Save and Load can execute only when the user has update access for
            ' ChangeRebateContractFormula.
            Return New Framework.RelayCommand(AddressOf OnSave, Function()
                                                                    Return SecurityManager.HasUpdateAccess(SecurityManager.SecurityFunctionEnum.ChangeRebateContractFormula, True)
                                                                End Function)
        End Get
    End Property

    ''' <summary>
    ''' Gets the command to cancel add rebate contract.
    ''' </summary>
    ''' <value>The command to cancel add.</value>
    Public ReadOnly Property CancelCommand() As System.Windows.Input.ICommand
        Get
            Return New Framework.RelayCommand(AddressOf OnCancel)
        End Get
    End Property

#End Region
    ''' <summary>
    ''' Load must run before Save, because Save reads the rows that Load builds.
    ''' </summary>
    Public ReadOnly Property LoadCommand() As System.Windows.Input.ICommand
        Get
            Return New Framework.RelayCommand(AddressOf OnLoad, Function()
                                                                    Return SecurityManager.HasUpdateAccess(SecurityManager.SecurityFunctionEnum.ChangeRebateContractFormula, True)
                                                                End Function)
        End Get
    End Property


#Region "Validations"
    ''' <summary>
    ''' Verify rebate contract proper.
    ''' </summary>
    Private Sub Validate()
        ' Errors and the summary are reset first; callers show the summary when the result is
        ' invalid.
        Me.ClearAllValidationErrors()
        IsValidationErrorSummaryVisible = False

        ' In each mode the checks run in order and report only the first failure. In same-contract
        ' mode a chosen detail date earlier than the prior start is rejected; for example, 2/1
        ' against a prior start of 3/1 fails.
        If SameRebateContract Then
            If SelectedPriorRebateContract Is Nothing Then
                AddValidationError("SelectedPriorRebateContract", "Prior Rebate Contract is required", MessageType.Erratum)
            ElseIf SelectedNewRebateContract Is Nothing Then
                AddValidationError("SelectedNewRebateContract", "New Rebate Contract is required", MessageType.Erratum)
            ElseIf SelectedRebateContractDetailsEffectiveDate Is Nothing Then
                AddValidationError("SelectedRebateContractDetailsEffectiveDate", "New Effective Date is required", MessageType.Erratum)
            ElseIf SelectedRebateContractDetailsEffectiveDate.EffectiveStartDate < SelectedPriorRebateContract.ContractStartDate Then
                AddValidationError("SelectedRebateContractDetailsEffectiveDate", "'New Rebate Contract Effective Date' cannot be before 'Prior Contract Effective Date'", MessageType.Erratum)
            End If
            ' Raises change notifications for the checked properties so bindings re-read them
            ' after errors are recorded.
            RaisePropertyChanged("SelectedPriorRebateContract", "SelectedNewRebateContract", "SelectedRebateContractDetailsEffectiveDate")


        Else
            ' When the contracts differ, the new contract's start date must not be earlier than
            ' the prior contract's start date.
            If SelectedPriorRebateContract Is Nothing Then
                AddValidationError("SelectedPriorRebateContract", "Prior Rebate Contract is required", MessageType.Erratum)
            ElseIf SelectedNewRebateContract Is Nothing Then
                AddValidationError("SelectedNewRebateContract", "New Rebate Contract is required", MessageType.Erratum)
            ElseIf SelectedNewRebateContract.ContractStartDate < SelectedPriorRebateContract.ContractStartDate Then
                ' Unlike the other errors, this key is not the name of a property.
                AddValidationError("NewRebateContractDatePrior", "'New Rebate Contract Effective Date' cannot be before 'Prior Contract Effective Date'", MessageType.Erratum)
            End If
            RaisePropertyChanged("SelectedPriorRebateContract", "SelectedNewRebateContract")
        End If
    End Sub

#End Region

End Class
