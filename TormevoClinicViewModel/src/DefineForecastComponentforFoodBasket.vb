' Backs a screen that creates or edits a food basket forecast component: its name, its date range
' and its list of food packages with their costs. The parameterless constructor starts a new
' basket filled with the agency's default food prescriptions. The other constructor loads an
' existing component and its saved prescriptions. Both go through Initialize, which also sums
' TotalAverageCost. Setting Name, StartDate or EndDate marks the page dirty and validates that
' field, which enables SaveCommand. Save writes either a new component with one prescription per
' listed food classification or the updated existing component, then reloads the screen as an
' existing basket or navigates back.
Imports Tormevo.Utilities.Interfaces
Imports Tormevo.Model
Imports Tormevo.Clinic.ViewModel.Events

Public Class DefineForecastComponentforFoodBasket
    Inherits ViewModelBase


    ''' <summary>
    ''' Nothing for a new basket until its first save. Initialize uses this to choose between
    ''' default and existing prescriptions, and InitializeAuditDetails reads it, so it must be set
    ''' before either call.
    ''' </summary>
    Private Property Component As ForecastComponentFoodBasket

    Property AuditDetails As AuditDetails
        Get
            Return m_AuditDetails
        End Get
        Set(value As AuditDetails)
            m_AuditDetails = value
            RaisePropertyChanged("AuditDetails")
        End Set
    End Property

    Property IsNewFoodBasket As Boolean
        Get
            Return m_IsNewFoodBasket
        End Get
        Set(value As Boolean)
            m_IsNewFoodBasket = value
            RaisePropertyChanged("IsNewFoodBasket")
        End Set
    End Property
    ''' <summary>
    ''' Every assignment, even one with an unchanged value, marks the page dirty and revalidates.
    ''' The date setters below instead ignore equal values.
    ''' </summary>
    Property Name As String
        Get
            Return m_Name
        End Get
        Set(value As String)
            m_Name = value
            PageIsDirty = True
            Validate("Name")
            RaisePropertyChanged("Name")
        End Set
    End Property
    Property StartDate As Date
        Get
            Return m_StartDate
        End Get
        Set(value As Date)

            ' Returning early on an equal value stops a rebind of the same date from marking the
            ' page dirty or revalidating.
            If m_StartDate = value Then Exit Property
            m_StartDate = value
            PageIsDirty = True
            Validate("StartDate")

            RaisePropertyChanged("StartDate")

        End Set
    End Property
    Property EndDate As Date
        Get
            Return m_EndDate
        End Get
        Set(value As Date)

            If m_EndDate = value Then Exit Property

            m_EndDate = value
            PageIsDirty = True
            Validate("EndDate")
            RaisePropertyChanged("EndDate")

        End Set
    End Property

    ''' <summary>
    ''' Only this class replaces the list. Initialize builds a fresh list on each call and raises
    ''' the change notice itself, because this setter raises none.
    ''' </summary>
    Property FoodPackages As List(Of FoodBasketComponentItem)
        Get
            Return m_FoodPackages
        End Get
        Private Set(value As List(Of FoodBasketComponentItem))
            m_FoodPackages = value
        End Set
    End Property

    ''' <summary>
    ''' Holds the sum of every row's AverageCostPerParticipation, and only Initialize recomputes it.
    ''' </summary>
    Property TotalAverageCost As Decimal
        Get
            Return m_TotalAverageCost
        End Get
        Private Set(value As Decimal)
            m_TotalAverageCost = value
            RaisePropertyChanged("TotalAverageCost")
        End Set
    End Property

    ''' <summary>
    ''' Both paths of the getter return the base flag, so CanSave depends only on field edits and
    ''' saves.
    ''' </summary>
    Public Overrides Property PageIsDirty As Boolean
        Set(value As Boolean)
            MyBase.PageIsDirty = value
        End Set
        Get
            If FoodPackages Is Nothing OrElse FoodPackages.Count <= 0 Then Return MyBase.PageIsDirty

            Dim savedList = FoodPackages
            Return MyBase.PageIsDirty
        End Get
    End Property

    ''' <summary>
    ''' A new RelayCommand is built on each read. CanSave allows saving only when the page is
    ''' writable and dirty.
    ''' </summary>
    ReadOnly Property SaveCommand As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(AddressOf Save, AddressOf CanSave)
        End Get
    End Property
    ReadOnly Property CancelCommand As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(AddressOf Cancel)
        End Get
    End Property

    ''' <summary>
    ''' Edit receives the grid row as the command parameter.
    ''' </summary>
    ReadOnly Property EditCommand As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(AddressOf Edit, AddressOf CanEdit)
        End Get
    End Property

    ReadOnly Property RefreshCommand As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(AddressOf Refresh)
        End Get
    End Property

#Region "PrivateMembers"

    Private m_AuditDetails As AuditDetails
    Private m_IsNewFoodBasket As Boolean
    Private m_Name As String
    Private m_StartDate As Date
    Private m_EndDate As Date
    Private m_FoodPackages As List(Of FoodBasketComponentItem)
    Private m_TotalAverageCost As Decimal
#End Region

    ''' <summary>
    ''' Component stays Nothing, so Initialize loads the default prescriptions and no audit details
    ''' are set.
    ''' </summary>
    Sub New()
        IsNewFoodBasket = True
        Initialize()
    End Sub

    ''' <summary>
    ''' Component is assigned first because both InitializeAuditDetails and Initialize read it.
    ''' </summary>
    Sub New(forecastComponentFoodBasket As ForecastComponentFoodBasket)
        IsNewFoodBasket = False
        Component = forecastComponentFoodBasket
        InitializeAuditDetails()

        Initialize()
    End Sub

    ''' <summary>
    ''' Copies creation and modification details from Component. Save calls it again after a new
    ''' basket's first save, once Component refers to the saved object.
    ''' </summary>
    Private Sub InitializeAuditDetails()
        ' Set the Audit details user and date details..
        Me.AuditDetails = New AuditDetails() With {
            .CreatedByUser = Component.CreatedBy,
            .CreatedDate = Component.CreatedDate,
            .LastModifiedByUser = Component.LastModifiedBy,
            .LastModifiedDate = Component.LastModifiedDate
            }

    End Sub

    Private Sub Initialize()

        ' Backing fields are written directly below, so loading neither marks the page dirty nor
        ' runs validation.
        FoodPackages = New List(Of FoodBasketComponentItem)
        If Component Is Nothing Then
            m_StartDate = TormevoDate.Today
            m_EndDate = TormevoDate.AddMonths(1)

            'Get the default Food Basket for new Food Basket
            Dim defaultForecastComponentFoodPrescription = ForecastComponentFoodPrescription.GetDefaultFoodBasket(AppUser.GetStateAgencyID)
            For Each _ForecastComponentFoodPrescription In defaultForecastComponentFoodPrescription
                Me.FoodPackages.Add(New FoodBasketComponentItem(_ForecastComponentFoodPrescription))
            Next
        Else
            'To populate Food Basket Name And Dates for Existing Food Basket
            m_Name = Component.ForecastComponent.Name
            m_StartDate = Component.StartDate
            m_EndDate = Component.EndDate

            Dim existingForecastComponentFoodPrescription = ForecastComponentFoodPrescription.GetByFoodBasketComponentID(Component.ID, AppUser.GetStateAgencyID)
            For Each _FoodBasketComponentItem As ForecastComponentFoodPrescription In existingForecastComponentFoodPrescription
                Me.FoodPackages.Add(New FoodBasketComponentItem(_FoodBasketComponentItem))
            Next

        End If

        ' For example, two rows with estimated amounts 10 and 20 and participation 0.5 and 0.25
        ' give 5 + 5 = 10. An empty list sums to 0.
        TotalAverageCost = (From _FoodPackage In FoodPackages Select _FoodPackage.AverageCostPerParticipation).Sum


        ' Raised together here because the fields above were written without going through their
        ' setters.
        RaisePropertyChanged("FoodPackages", "Name", "StartDate", "EndDate")
    End Sub

    ''' <summary>
    ''' Validates any field that has not yet been checked, so a save with untouched fields still
    ''' checks them, then shows the summary when the page is invalid.
    ''' </summary>
    Public Overrides Sub CheckPreSaveValidation()
        ClearAllValidationErrors()

        If Not (HasBeenValidated("Name")) Then Validate("Name")
        If Not (HasBeenValidated("StartDate")) Then Validate("StartDate")
        If Not (HasBeenValidated("EndDate")) Then Validate("EndDate")

        Me.IsValidationErrorSummaryVisible = Not Me.IsValid

    End Sub

    Private Sub Save()
        CheckPreSaveValidation()
        If IsValid Then
            If IsNewFoodBasket Then
                ' A new basket is saved in two steps: the component first, so that its ID exists,
                ' then one prescription per listed row linked to that ID.
                Dim ForecastComponent As New ForecastComponent() With {
                    .ctForecastComponentTypeID = 3,
                    .Name = Name
                    }
                Component = New ForecastComponentFoodBasket() With {
                    .ForecastComponent = ForecastComponent,
                    .StartDate = StartDate,
                    .EndDate = EndDate
                    }
                Component.Save()
                'Get Default food prescription list as datagrid is populated with default value
                Dim defaultForecastComponentFoodPrescription = New List(Of ForecastComponentFoodPrescription)
                ' Only the classification ID and the new basket ID are copied from each row into
                ' the new records.
                For Each _FoodBasketComponentItem As FoodBasketComponentItem In FoodPackages
                    defaultForecastComponentFoodPrescription.Add(New ForecastComponentFoodPrescription() With {
                                                                 .ForecastComponentFoodBasketID = Component.ID,
                                                                 .FoodClassificationID = _FoodBasketComponentItem.FoodClassificationID
                                                                 })
                Next
                'Save Default food prescription list
                ForecastComponentFoodPrescription.SaveList(defaultForecastComponentFoodPrescription)
            Else
                ' For an existing basket only the name and dates are written here; no
                ' prescriptions are saved.
                Component.Name = Name
                Component.StartDate = StartDate
                Component.EndDate = EndDate
                Component.Save()
            End If

            ' Cleared before the reload or navigation, so CanSave turns off.
            PageIsDirty = False
            Me.PostStatusMessage(StringTable.Finance.ForecastComponents.InformationMessages.ForecastComponentFoodBasketSavedSucessfully)
            ' A newly created basket stays on screen as an existing one. Clearing the flag enables
            ' CanEdit, and Refresh reloads the prescriptions by the new component ID. An edited
            ' basket returns to the previous page instead.
            If IsNewFoodBasket Then
                IsNewFoodBasket = False
                InitializeAuditDetails()
                Refresh()
            Else
                Cancel()
            End If
        End If
    End Sub
    Private Sub Refresh()
        Initialize()
    End Sub

    ''' <summary>
    ''' Navigates back. When the screen was opened from a BuildForecastModel, it passes a fresh one
    ''' for the same forecast model ID; otherwise it passes Nothing.
    ''' </summary>
    Private Sub Cancel()
        If ParentVM IsNot Nothing AndAlso TypeOf ParentVM Is BuildForecastModel Then
            EventAggregatorservice.EventService.GetEvent(Of NavigationManagerNavigateBackEvent).Publish(New BuildForecastModel(CType(ParentVM, BuildForecastModel).ForecastModel.ID))
        Else
            EventAggregatorservice.EventService.GetEvent(Of NavigationManagerNavigateBackEvent).Publish(Nothing)
        End If
    End Sub
    ''' <summary>
    ''' The edit page receives this screen as its ParentVM.
    ''' </summary>
    Private Sub Edit(componentItem As FoodBasketComponentItem)
        ' Navigate to the Edit Default Food Packages page
        EventAggregatorservice.EventService.GetEvent(Of NavigationManagerNavigateEvent).Publish(New NavMgrNavigationPayload() With
        {
            .View = "EditDefaultFoodPackages",
            .ViewModel = New EditDefaultFoodPackages(componentItem.ForecastComponentFoodPrescription) With {.ParentVM = Me}
        })
    End Sub

    ''' <summary>
    ''' Clears the field's old errors before checking. Equal dates fail, because the end must be
    ''' strictly later than the start: a start and end on the same day add an error.
    ''' </summary>
    Private Sub Validate(propertyName As String)
        ClearValidationErrors(propertyName)

        Select Case propertyName
            Case "Name"
                If String.IsNullOrEmpty(Name) Then
                    AddValidationError(propertyName, StringTable.Finance.ForecastComponents.ValidationMessages.ForecastComponentNamecannotbeNull, MessageType.Erratum)
                End If
            Case "StartDate", "EndDate"
                ClearValidationErrors(propertyName)
                If Not EndDate > StartDate Then
                    AddValidationError(propertyName, StringTable.Finance.ForecastComponents.ValidationMessages.FoodPackageEnddateShouldbegreaterthanStartdate, MessageType.Erratum)
                End If
        End Select

    End Sub

    Private Function CanSave(ByVal o As Object) As Boolean

        Return (Not PageIsReadOnly) And (PageIsDirty)


    End Function


    ''' <summary>
    ''' Editing rows needs a saved basket, a writable page and the update permission for food basket
    ''' forecast components.
    ''' </summary>
    Private Function CanEdit(ByVal o As Object) As Boolean
        Return ((Not IsNewFoodBasket) And (Not PageIsReadOnly) And SecurityManager.HasAccess(SecurityFeature.UpdateExistingDefineForecastComponentsforfoodbasket, True))
    End Function
End Class

''' <summary>
''' Read-only grid row over one prescription. Each value is read from the wrapped object when it is
''' requested, so nothing is cached in the row.
''' </summary>
Public Class FoodBasketComponentItem

    Protected Friend Property ForecastComponentFoodPrescription As ForecastComponentFoodPrescription

    Sub New(forecastComponentFoodPrescription As ForecastComponentFoodPrescription)
        Me.ForecastComponentFoodPrescription = forecastComponentFoodPrescription
    End Sub

    Public ReadOnly Property CurrentAmount As Decimal
        Get
            Return ForecastComponentFoodPrescription.CurrentPrice
        End Get
    End Property
    Public ReadOnly Property EstimatedAmount As Decimal
        Get
            Return ForecastComponentFoodPrescription.AdjustedPrice
        End Get
    End Property
    Public ReadOnly Property PercentageParticipation As Decimal
        Get
            Return ForecastComponentFoodPrescription.ParticipationPercent
        End Get
    End Property
    Public ReadOnly Property Name As String
        Get
            Return ForecastComponentFoodPrescription.FoodClassificationName
        End Get
    End Property

    Public ReadOnly Property FoodClassificationID As Integer
        Get
            Return ForecastComponentFoodPrescription.FoodClassificationID
        End Get
    End Property

    ''' <summary>
    ''' Gives a fraction, not a percent: current 8 and estimated 10 give (10 - 8) / 8 = 0.25. A zero
    ''' current amount returns 0 instead of dividing by zero.
    ''' </summary>
    Public ReadOnly Property PercentageIncrease As Decimal
        Get
            If CurrentAmount = 0 Then Return 0
            Return (EstimatedAmount - CurrentAmount) / CurrentAmount
        End Get
    End Property

    ''' <summary>
    ''' Estimated amount weighted by participation; for example, 10 and 0.3 give 3. Summing these
    ''' gives TotalAverageCost.
    ''' </summary>
    Public ReadOnly Property AverageCostPerParticipation As Decimal
        Get
            Return (EstimatedAmount * PercentageParticipation)
        End Get
    End Property

End Class
