' Edits a food cost inflation forecast component: an overall inflation rate with a duration, plus
' a list of per-food-category inflation rows, each wrapped in a helper view model. Scalar
' properties read and write straight through to the wrapped model, and each change runs Validate,
' which clears and re-adds the errors for that property and raises change notification. Rows added
' or removed only change the in-memory list; removed rows' models are queued and deleted from
' storage only after a successful save. Dirty state and validation errors are gathered from the
' component and every row. A small calculator turns two monthly amounts into an annualised figure
' without touching the model.
Imports System.Collections.ObjectModel
Imports System.Windows
Imports System.Windows.Input
Imports Tormevo.Model

Public Class DefineFoodCostInflationForecastComponent : Inherits ViewModelBase

#Region " Fields "
    ''' <summary>
    ''' Models of rows removed by the user, kept until OnSave so they are deleted from storage only
    ''' when the edit is saved.
    ''' </summary>
    Private m_ForecastComponentFoodCategoryInflationstobeDeleted As List(Of Tormevo.Model.ForecastComponentFoodCategoryInflation)
    ''' <summary>
    ''' Row chosen in OnDelete and awaiting the user's answer; DeleteConfirmation reads it when the
    ''' message box callback fires.
    ''' </summary>
    Private m_ForecastComponentFoodCategoryInflationHelperClasstobeDeleted As ForecastComponentFoodCategoryInflationHelperClass
    Private m_ForecastComponentFoodCostInflationVM As Tormevo.Model.ForecastComponentFoodCostInflation
    ''' <summary>
    ''' Inputs of the growth calculator; they live only in this view model and are never written to
    ''' the model.
    ''' </summary>
    Private m_FirstMonthAmount As Decimal?
    Private m_SecondMonthAmount As Decimal?
    Private m_Result As Decimal
    Private m_OverallInflationRate As Decimal

    Private m_ForecastComponentFoodCategoryInflationHelperClassList As ObservableCollection(Of ForecastComponentFoodCategoryInflationHelperClass)

    Private m_AuditDetails As AuditDetails
#End Region

#Region " Constructor "

    ''' <summary>
    ''' Starts with an empty row list; Initialize then creates a fresh model because none was
    ''' supplied.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        ListenforErrorChanges = True

        ForecastComponentFoodCategoryInflationHelperClassList = New ObservableCollection(Of ForecastComponentFoodCategoryInflationHelperClass)

        Initialize()
    End Sub

    ''' <summary>
    ''' Wraps each existing category row of the given model in a helper before Initialize runs, so
    ''' the list and the deletion queue are both ready before any command can fire.
    ''' </summary>
    Public Sub New(ByVal forecastComponentFoodCostInflation As Tormevo.Model.ForecastComponentFoodCostInflation)
        MyBase.New()
        ListenforErrorChanges = True

        ForecastComponentFoodCostInflationVM = forecastComponentFoodCostInflation
        ForecastComponentFoodCategoryInflationHelperClassList = New ObservableCollection(Of ForecastComponentFoodCategoryInflationHelperClass)
        For Each _ForecastComponentFoodCategoryInflation As Tormevo.Model.ForecastComponentFoodCategoryInflation In ForecastComponentFoodCostInflationVM.ForecastComponentFoodCategoryInflations
            ForecastComponentFoodCategoryInflationHelperClassList.Add(New ForecastComponentFoodCategoryInflationHelperClass(_ForecastComponentFoodCategoryInflation))
        Next
        Initialize()

    End Sub

#End Region

#Region " Properties "


    ''' <summary>
    ''' True if this page or any row is dirty, so editing a single row is enough to enable Save.
    ''' Setting it only affects this page's own flag, not the rows.
    ''' </summary>
    Public Overrides Property PageIsDirty As Boolean
        Get
            Dim value As Boolean = MyBase.PageIsDirty
            For Each _ForecastComponentFoodCategoryInflationHelperClass As ForecastComponentFoodCategoryInflationHelperClass In ForecastComponentFoodCategoryInflationHelperClassList
                If _ForecastComponentFoodCategoryInflationHelperClass.PageIsDirty Then
                    value = True
                End If
            Next
            Return value
        End Get
        Set(value As Boolean)

            MyBase.PageIsDirty = value
        End Set
    End Property


    ''' <summary>
    ''' The rate and duration rules depend on each other, so both are revalidated and both notified
    ''' whenever either one changes.
    ''' </summary>
    Public Property DurationInMonths As Integer?
        Get
            Return ForecastComponentFoodCostInflationVM.DurationInMonths
        End Get
        Set(value As Integer?)
            ForecastComponentFoodCostInflationVM.DurationInMonths = value
            Validate("OverallInflationRate")
            Validate("DurationInMonths")
            RaisePropertyChanged("OverallInflationRate", "DurationInMonths")
            PageIsDirty = True
        End Set
    End Property
    Public Property ForecastComponentFoodCostInflationVM As Tormevo.Model.ForecastComponentFoodCostInflation
        Get
            Return m_ForecastComponentFoodCostInflationVM
        End Get
        Set(value As Tormevo.Model.ForecastComponentFoodCostInflation)
            m_ForecastComponentFoodCostInflationVM = value
            RaisePropertyChanged("ForecastComponentFoodCostInflationVM")

        End Set
    End Property

    ''' <summary>
    ''' The name is stored on the model's ForecastComponent, which Initialize creates for a new
    ''' component.
    ''' </summary>
    Public Property Name As String
        Get
            Return ForecastComponentFoodCostInflationVM.ForecastComponent.Name
        End Get
        Set(value As String)
            ForecastComponentFoodCostInflationVM.ForecastComponent.Name = value
            Validate("Name")
            PageIsDirty = True
        End Set
    End Property

    Public Property FirstMonthAmount As Decimal?
        Get
            Return m_FirstMonthAmount
        End Get
        Set(value As Decimal?)
            m_FirstMonthAmount = value
            Validate("FirstMonthAmount")
        End Set
    End Property

    Public Property SecondMonthAmount As Decimal?
        Get
            Return m_SecondMonthAmount
        End Get
        Set(value As Decimal?)
            m_SecondMonthAmount = value
            Validate("SecondMonthAmount")
        End Set
    End Property

    Public Property Result As Decimal
        Get
            Return m_Result
        End Get
        Set(value As Decimal)
            m_Result = value
            RaisePropertyChanged("Result")
        End Set
    End Property

    ''' <summary>
    ''' Holds the rate as a fraction on the model; every write marks the page dirty and refreshes
    ''' both linked properties.
    ''' </summary>
    Private Property ModelInflationRate As Decimal?
        Get
            Return ForecastComponentFoodCostInflationVM.OverallInflationRate
        End Get
        Set(ByVal value As Decimal?)
            ForecastComponentFoodCostInflationVM.OverallInflationRate = value
            RaisePropertyChanged("OverallInflationRate", "DurationInMonths")
            PageIsDirty = True
        End Set
    End Property
    ''' <summary>
    ''' Returns Nothing when no rate is stored, because multiplying a Nothing nullable gives
    ''' Nothing; a stored 0.05 reads back as 5.
    ''' </summary>
    Public Property OverallInflationRate As Decimal?
        Get
            Return ModelInflationRate * 100
        End Get
        Set(ByVal value As Decimal?)
            If value.HasValue Then
                ' The entered value is a percentage and is stored as a fraction, so 5 is saved
                ' as 0.05. The getter scales the stored value back to a percentage.
                ModelInflationRate = value / 100
            Else
                ModelInflationRate = value
            End If

            Validate("OverallInflationRate")
            Validate("DurationInMonths")
        End Set

    End Property
    ''' <summary>
    ''' Value comes from a Shared method of the model that takes no arguments, so it does not depend
    ''' on this instance's data.
    ''' </summary>
    Public ReadOnly Property Calculated As Decimal
        Get
            Return Tormevo.Model.ForecastComponentFoodCostInflation.GetEstimatedOverallInflationRate()
        End Get
    End Property
    Public Property ForecastComponentFoodCategoryInflationHelperClassList As ObservableCollection(Of ForecastComponentFoodCategoryInflationHelperClass)
        Get
            Return m_ForecastComponentFoodCategoryInflationHelperClassList
        End Get
        Set(ByVal value As ObservableCollection(Of ForecastComponentFoodCategoryInflationHelperClass))
            m_ForecastComponentFoodCategoryInflationHelperClassList = value
            RaisePropertyChanged("ForecastComponentFoodCategoryInflationHelperClassList")
        End Set
    End Property

    ''' <summary>
    ''' Built lazily on first read and then cached, so later changes to the model's audit fields are
    ''' not reflected.
    ''' </summary>
    Public ReadOnly Property AuditDetails() As AuditDetails
        Get
            If m_AuditDetails Is Nothing AndAlso ForecastComponentFoodCostInflationVM IsNot Nothing Then
                InitializeAuditDetails()
            End If
            Return m_AuditDetails
        End Get
    End Property

#End Region

#Region " Commands "

    ''' <summary>
    ''' Each read returns a new RelayCommand; Save can run only when the page is not read-only and
    ''' this page or a row is dirty.
    ''' </summary>
    Public ReadOnly Property SaveCommand As ICommand
        Get
            Return New RelayCommand(AddressOf OnSave, Function(value) Not PageIsReadOnly And PageIsDirty)
        End Get
    End Property

    Public ReadOnly Property CancelCommand As ICommand
        Get
            Return New RelayCommand(AddressOf OnCancel)
        End Get
    End Property

    Public ReadOnly Property AddCommand As ICommand
        Get
            Return New RelayCommand(AddressOf OnAdd, Function(value) Not PageIsReadOnly)
        End Get
    End Property
    Public ReadOnly Property CalculateCommand As ICommand
        Get
            Return New RelayCommand(AddressOf OnCalculate)
        End Get
    End Property

    Public ReadOnly Property DeleteCommand As ICommand
        Get
            Return New RelayCommand(AddressOf OnDelete, Function(value) Not PageIsReadOnly)
        End Get
    End Property


#End Region

#Region " Methods "

    ''' <summary>
    ''' Clears every error first, then reruns the component rules and each row's own pre-save
    ''' checks. The duplicate check runs only if all of those passed, and it reports only the first
    ''' duplicated category found, by its description.
    ''' </summary>
    Public Overrides Sub CheckPreSaveValidation()
        ClearAllValidationErrors()
        Validate("Name")
        Validate("OverallInflationRate")
        Validate("DurationInMonths")
        For Each _ForecastComponentFoodCategoryInflationHelperClass As ForecastComponentFoodCategoryInflationHelperClass In ForecastComponentFoodCategoryInflationHelperClassList
            _ForecastComponentFoodCategoryInflationHelperClass.CheckPreSaveValidation()
        Next
        If IsValid Then
            ' Check for the double food categories
            Dim group = ForecastComponentFoodCategoryInflationHelperClassList.GroupBy(Function(_F) _F.SelectedFoodCategory.ID).Where(Function(g) g.Count > 1).ToList()
            If group IsNot Nothing AndAlso group.Count > 0 Then
                Dim duplicate = ForecastComponentFoodCategoryInflationHelperClassList.Where(Function(_F) _F.SelectedFoodCategory.ID = group.Item(0).Key).Select(Function(_F) _F.SelectedFoodCategory).First
                AddValidationError("ForecastComponentFoodCategoryInflationHelperClassList", "Duplicate food categories (" + duplicate.Description.ToString() + ")", MessageType.Erratum)
                RaisePropertyChanged("ForecastComponentFoodCategoryInflationHelperClassList")
            End If
        End If
    End Sub

    ''' <summary>
    ''' Joins this page's errors with those of every row, so the error summary and the calculator's
    ''' check in OnCalculate see row errors too.
    ''' </summary>
    Public Overrides ReadOnly Property ValidationErrors() As IEnumerable(Of Tuple(Of String, MessageType))
        Get
            Dim vErrors = MyBase.ValidationErrors

            For Each _ForecastComponentFoodCategoryInflationHelperClass As ForecastComponentFoodCategoryInflationHelperClass In ForecastComponentFoodCategoryInflationHelperClassList
                vErrors = vErrors.Concat(_ForecastComponentFoodCategoryInflationHelperClass.ValidationErrors)
            Next

            Return vErrors
        End Get
    End Property
    ''' <summary>
    ''' Copies created and last-modified user and date from the model into a new AuditDetails
    ''' object.
    ''' </summary>
    Private Sub InitializeAuditDetails()

        m_AuditDetails = New AuditDetails()

        With m_AuditDetails
            .CreatedByUser = ForecastComponentFoodCostInflationVM.CreatedBy
            .CreatedDate = ForecastComponentFoodCostInflationVM.CreatedDate
            .LastModifiedByUser = ForecastComponentFoodCostInflationVM.LastModifiedBy
            .LastModifiedDate = ForecastComponentFoodCostInflationVM.LastModifiedDate

        End With

    End Sub
    ''' <summary>
    ''' When no model was supplied, creates one whose ForecastComponent is typed as food cost
    ''' inflation. The dirty flag is reset last, so a freshly opened page does not count as changed.
    ''' </summary>
    Private Sub Initialize()
        ListenforErrorChanges = True
        m_ForecastComponentFoodCategoryInflationstobeDeleted = New List(Of Tormevo.Model.ForecastComponentFoodCategoryInflation)
        If ForecastComponentFoodCostInflationVM Is Nothing Then
            Dim _ForecastComponentFoodCostInflationVM As New Model.ForecastComponentFoodCostInflation()
            _ForecastComponentFoodCostInflationVM.ForecastComponent = New Model.ForecastComponent() With {.ctForecastComponentTypeID = ForecastComponentTypeEnum.FoodCostInflation}
            ForecastComponentFoodCostInflationVM = _ForecastComponentFoodCostInflationVM
        End If
        PageIsDirty = False
    End Sub

    ''' <summary>
    ''' Only stores the row and asks for confirmation; the removal happens in DeleteConfirmation if
    ''' the user answers Yes.
    ''' </summary>
    Private Sub OnDelete(ByVal value As Object)
        m_ForecastComponentFoodCategoryInflationHelperClasstobeDeleted = CType(value, ForecastComponentFoodCategoryInflationHelperClass)
        ShowMessageBox(StringTable.Finance.ForecastComponents.InformationMessages.FoodcategoryForecastcomponentDeleteConfirmationmessage, "Delete Confirmation", MessageBoxButton.YesNo, MessageBoxImage.Question, New MessageBoxVM.AButtonPressedEventHandler(AddressOf DeleteConfirmation), False)
    End Sub

    ''' <summary>
    ''' The row's errors are cleared before it leaves the list, then its model is queued for
    ''' deletion on save. Any answer other than Yes leaves everything untouched.
    ''' </summary>
    Private Sub DeleteConfirmation(ByVal ButtonPressed As MessageBoxButtonPressedEventArgs)
        If ButtonPressed.Result = MessageBoxResult.Yes Then
            m_ForecastComponentFoodCategoryInflationHelperClasstobeDeleted.ClearAllValidationErrors()
            ForecastComponentFoodCategoryInflationHelperClassList.Remove(m_ForecastComponentFoodCategoryInflationHelperClasstobeDeleted)
            m_ForecastComponentFoodCategoryInflationstobeDeleted.Add(m_ForecastComponentFoodCategoryInflationHelperClasstobeDeleted.ForecastComponentFoodCategoryInflationVM)
            PageIsDirty = True
        End If
    End Sub

    ''' <summary>
    ''' The new row's model points to this component through its ID, and the page is marked dirty so
    ''' Save becomes available.
    ''' </summary>
    Private Sub OnAdd(ByVal value As Object)
        Dim _ForecastComponentFoodCategoryInflationHelperClasstobeAdded As New ForecastComponentFoodCategoryInflationHelperClass(New Model.ForecastComponentFoodCategoryInflation With {.ForecastComponentFoodCostInflationID = ForecastComponentFoodCostInflationVM.ID})
        ForecastComponentFoodCategoryInflationHelperClassList.Add(_ForecastComponentFoodCategoryInflationHelperClasstobeAdded)
        PageIsDirty = True
    End Sub

    ''' <summary>
    ''' Errors are looked up by message text, so only the two amount messages decide whether the
    ''' summary is shown. A result is computed only when both amounts are above zero; otherwise
    ''' Result keeps its previous value.
    ''' </summary>
    Private Sub OnCalculate(ByVal value As Object)
        Validate("FirstMonthAmount")
        Validate("SecondMonthAmount")
        If (From o In ValidationErrors Where o.Item1 = StringTable.Finance.ForecastComponents.ValidationMessages.FirstMonthAmount).Any OrElse (From o In ValidationErrors Where o.Item1 = StringTable.Finance.ForecastComponents.ValidationMessages.SecondMonthAmount).Any Then
            IsValidationErrorSummaryVisible = True
        Else
            IsValidationErrorSummaryVisible = False
            If Not IsNothing(FirstMonthAmount) AndAlso Not IsNothing(SecondMonthAmount) AndAlso FirstMonthAmount.Value > 0 AndAlso SecondMonthAmount.Value > 0 Then
                ' Monthly change relative to the first month, scaled to twelve months and rounded
                ' to three places: 100 then 102 gives (2 / 100) * 12 = 0.24.
                Result = Math.Round(((SecondMonthAmount.Value - FirstMonthAmount.Value) / FirstMonthAmount.Value) * 12, 3)
            End If
        End If
    End Sub

    ''' <summary>
    ''' On success the row models replace the model's category list, the component is saved, queued
    ''' rows are deleted, dirty flags on the page and every row are cleared, and the page navigates
    ''' back. On failure only the error summary is shown.
    ''' </summary>
    Private Sub OnSave(value As Object)
        CheckPreSaveValidation()
        If IsValid Then
            IsValidationErrorSummaryVisible = False
            Dim _ForecastComponentFoodCategoryInflations As New List(Of Tormevo.Model.ForecastComponentFoodCategoryInflation)
            For Each _ForecastComponentFoodCategoryInflationHelperClass As ForecastComponentFoodCategoryInflationHelperClass In ForecastComponentFoodCategoryInflationHelperClassList
                _ForecastComponentFoodCategoryInflations.Add(_ForecastComponentFoodCategoryInflationHelperClass.ForecastComponentFoodCategoryInflationVM)
            Next
            ForecastComponentFoodCostInflationVM.ForecastComponentFoodCategoryInflations = _ForecastComponentFoodCategoryInflations
            ForecastComponentFoodCostInflationVM.Save()

            For Each _ForecastComponentFoodCategoryInflation As Tormevo.Model.ForecastComponentFoodCategoryInflation In m_ForecastComponentFoodCategoryInflationstobeDeleted
                ' Only rows with an ID above zero are deleted from storage; a row added and
                ' removed before any save never reaches the store.
                If _ForecastComponentFoodCategoryInflation.ID > 0 Then
                    Tormevo.Model.ForecastComponentFoodCategoryInflation.DeleteForecastComponentFoodCategoryInflation(_ForecastComponentFoodCategoryInflation.ID)
                End If
            Next
            PageIsDirty = False
            For Each _ForecastComponentFoodCategoryInflationHelperClass As ForecastComponentFoodCategoryInflationHelperClass In ForecastComponentFoodCategoryInflationHelperClassList
                _ForecastComponentFoodCategoryInflationHelperClass.PageIsDirty = False
            Next
            PostStatusMessage(StringTable.Finance.ForecastComponents.InformationMessages.FoodCostInflationSaved)
            ' Reuses the cancel path so that saving and cancelling leave the page in the same way.
            OnCancel(Nothing)
        Else
            IsValidationErrorSummaryVisible = True
        End If
    End Sub

    Private Sub OnCancel(ByVal value As Object)
        ' When opened from a BuildForecastModel page, navigates back to a new BuildForecastModel
        ' for the same forecast model ID; otherwise publishes the back event with Nothing.
        If ParentVM IsNot Nothing AndAlso TypeOf (ParentVM) Is BuildForecastModel Then
            EventAggregatorservice.EventService.GetEvent(Of Events.NavigationManagerNavigateBackEvent).Publish(New BuildForecastModel(CType(ParentVM, BuildForecastModel).ForecastModel.ID))
            Exit Sub
        End If
        EventAggregatorservice.EventService.GetEvent(Of Events.NavigationManagerNavigateBackEvent).Publish(Nothing)
    End Sub
    ''' <summary>
    ''' Each call clears the errors of one property, applies only that property's rule, and raises
    ''' its change notification so bound views refresh the error display.
    ''' </summary>
    Private Sub Validate(propertyName As String)
        ClearValidationErrors(propertyName)
        Select Case propertyName
            Case "OverallInflationRate"

                If ForecastComponentFoodCategoryInflationHelperClassList IsNot Nothing Then
                    ' Because And binds before Or, this adds the error whenever the rate has no
                    ' value, whatever the row count.
                    If ForecastComponentFoodCategoryInflationHelperClassList.Count = 0 AndAlso Not OverallInflationRate.HasValue Or Not OverallInflationRate.HasValue Then
                        AddValidationError("OverallInflationRate", StringTable.Finance.ForecastComponents.ValidationMessages.FoodConstInflationNoOverallInflation, MessageType.Erratum)
                    End If
                Else
                    If DurationInMonths.HasValue And Not OverallInflationRate.HasValue Then
                        AddValidationError("OverallInflationRate", StringTable.Finance.ForecastComponents.ValidationMessages.FoodConstInflationDurationNoOverallInflation, MessageType.Erratum)
                    End If
                End If
            Case "DurationInMonths"

                ' A rate given without a duration is an error; DurationInMonths has no rule of its
                ' own when the rate is empty.
                If OverallInflationRate.HasValue And Not DurationInMonths.HasValue Then
                    AddValidationError("DurationInMonths", StringTable.Finance.ForecastComponents.ValidationMessages.FoodConstInflationInflationNoDuration, MessageType.Erratum)
                End If
            Case "Name"

                If String.IsNullOrWhiteSpace(Name) Then
                    AddValidationError("Name", StringTable.Finance.ForecastComponents.ValidationMessages.FoodConstInflationNoName, MessageType.Erratum)
                End If
            Case "FirstMonthAmount"
                ' Only a missing amount is flagged here; amounts of zero or below pass validation,
                ' but OnCalculate then skips the calculation.
                If IsNothing(FirstMonthAmount) Then
                    AddValidationError("FirstMonthAmount", StringTable.Finance.ForecastComponents.ValidationMessages.FirstMonthAmount, MessageType.Erratum)
                End If

            Case "SecondMonthAmount"
                If IsNothing(SecondMonthAmount) Then
                    AddValidationError("SecondMonthAmount", StringTable.Finance.ForecastComponents.ValidationMessages.SecondMonthAmount, MessageType.Erratum)
                End If

        End Select
        RaisePropertyChanged(propertyName)
    End Sub


#End Region

End Class
