' Backs a screen that lists the forecast components of one type and sends the user on to add,
' edit, copy or delete them. The type ID given to the constructor is stored in
' SelectedForecastComponenTypetId. Initialize and the edit, add, copy and delete handlers all
' switch on that ID to pick the model class, loader, delete call and target view. Initialize wraps
' each loaded model object in a MaintainForecastComponentsHelperClass row, and the handlers cast
' the row's ForecastComponentBaseClass back to the concrete type for that ID. Screen changes are
' published as NavigationManagerNavigateEvent through EventService. Delete is split between
' OnDelete and the DeleteConfirmation callback, which share the chosen row through
' SelectedForecastComponentsHelperClass, and a successful delete reloads the list by navigating to
' a fresh instance of this view model.
Imports System.Collections.ObjectModel
Imports System.Windows
Imports Tormevo.Clinic.ViewModel.Events
Imports Tormevo.Clinic.ViewModel.Reports
Imports Tormevo.Model
Imports Tormevo.Model.Lookup

Public Class MaintainForecastComponents
    Inherits ViewModelBase
    ''' <summary>
    ''' Backing field for the bound list; Initialize replaces it with a new collection each time it
    ''' runs.
    ''' </summary>
    Private m_MaintainForecastComponentsHelperClassList As ObservableCollection(Of MaintainForecastComponentsHelperClass)
    ''' <summary>
    ''' Holds the Integer value of a ForecastComponentTypeEnum member chosen at construction. It
    ''' must agree with the model type of every row's ForecastComponentBaseClass, or the DirectCast
    ''' calls in the handlers throw InvalidCastException.
    ''' </summary>
    Public Property SelectedForecastComponenTypetId As Integer
    ''' <summary>
    ''' Row chosen for deletion. OnDelete sets it, and DeleteConfirmation reads it later, because
    ''' the message box callback receives only the button result and not the row.
    ''' </summary>
    Public Property SelectedForecastComponentsHelperClass As MaintainForecastComponentsHelperClass
    Private m_IsCopyVisible As Boolean
    ''' <summary>
    ''' True only while the screen shows rebate contract change components, the only type OnCopy
    ''' acts on. Initialize resets it to False before it looks at the type.
    ''' </summary>
    Public Property IsCopyVisible As Boolean
        Get
            Return m_IsCopyVisible
        End Get
        Set(value As Boolean)
            m_IsCopyVisible = value
            RaisePropertyChanged("IsCopyVisible")
        End Set
    End Property

    ''' <summary>
    ''' Rows shown by the screen, one helper per model object loaded by Initialize. The edit, delete
    ''' and copy handlers receive one of these helpers as their command parameter.
    ''' </summary>
    Public Property MaintainForecastComponentsHelperClassList As ObservableCollection(Of MaintainForecastComponentsHelperClass)
        Get
            Return m_MaintainForecastComponentsHelperClassList
        End Get
        Set(value As ObservableCollection(Of MaintainForecastComponentsHelperClass))
            m_MaintainForecastComponentsHelperClassList = value
        End Set
    End Property
    ''' <summary>
    ''' Each read returns a new RelayCommand whose CanExecute checks update access for the
    ''' FinanceForecastAccess privilege. The edit, double-click, delete, copy and add commands all
    ''' use this same check, so a user without that access can only use cancel on this screen.
    ''' </summary>
    Public ReadOnly Property EditCommand() As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(AddressOf OnEdit, Function(e) SecurityManager.HasUpdateAccess(CInt(SecurityPrivileges.FinanceForecastAccess)))
        End Get

    End Property
    ''' <summary>
    ''' This command uses the same CanExecute function as EditCommand, so a double-click runs
    ''' OnEdit only for users with update access.
    ''' </summary>
    Public ReadOnly Property ExecuteDoubleClickCommand As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(AddressOf OnEdit, Function(e) SecurityManager.HasUpdateAccess(CInt(SecurityPrivileges.FinanceForecastAccess)))
        End Get
    End Property

    ''' <summary>
    ''' The command parameter must be the row's MaintainForecastComponentsHelperClass, because
    ''' OnDelete casts it with DirectCast.
    ''' </summary>
    Public ReadOnly Property DeleteCommand() As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(AddressOf OnDelete, Function(e) SecurityManager.HasUpdateAccess(CInt(SecurityPrivileges.FinanceForecastAccess)))
        End Get

    End Property
    ''' <summary>
    ''' Copy acts only on rebate contract change rows; for any other selected type OnCopy does
    ''' nothing. This matches IsCopyVisible, which is True only for that type.
    ''' </summary>
    Public ReadOnly Property CopyCommand() As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(AddressOf OnCopy, Function(e) SecurityManager.HasUpdateAccess(CInt(SecurityPrivileges.FinanceForecastAccess)))
        End Get

    End Property

    ''' <summary>
    ''' OnAddNew ignores the command parameter and decides only from
    ''' SelectedForecastComponenTypetId.
    ''' </summary>
    Public ReadOnly Property AddNewCommand() As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(AddressOf OnAddNew, Function(e) SecurityManager.HasUpdateAccess(CInt(SecurityPrivileges.FinanceForecastAccess)))
        End Get

    End Property
    ''' <summary>
    ''' Built without a CanExecute function, so cancel stays available whether or not the user has
    ''' update access.
    ''' </summary>
    Public ReadOnly Property CancelCommand() As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(AddressOf OnCancel)
        End Get

    End Property
    ''' <summary>
    ''' When the parent view model is a BuildForecastModel, the back navigation carries a new
    ''' BuildForecastModel built from the parent's ForecastModel.ID, not the parent instance itself.
    ''' With any other parent, or with no parent, the payload is Nothing.
    ''' </summary>
    Private Sub OnCancel(ByVal value As Object)
        If Me.ParentVM IsNot Nothing AndAlso TypeOf Me.ParentVM Is BuildForecastModel Then
            EventService.GetEvent(Of NavigationManagerNavigateBackEvent).Publish(New BuildForecastModel(DirectCast(ParentVM, BuildForecastModel).ForecastModel.ID))
        Else
            EventService.GetEvent(Of NavigationManagerNavigateBackEvent).Publish(Nothing)

        End If


    End Sub
    ''' <summary>
    ''' The getter creates an empty DefineFoodCostInflationForecastComponent on first read, so
    ''' reading it before any edit or add returns an empty editor instead of Nothing. OnEdit and
    ''' OnAddNew replace it through the setter, which raises the change notification.
    ''' </summary>
    Public Property DefineFoodCategoryCostInflationForecastComponentVM() As DefineFoodCostInflationForecastComponent
        Get
            If m_DefineFoodCategoryCostInflationForecastComponentVM Is Nothing Then m_DefineFoodCategoryCostInflationForecastComponentVM = New DefineFoodCostInflationForecastComponent()
            Return m_DefineFoodCategoryCostInflationForecastComponentVM
        End Get
        Set(value As DefineFoodCostInflationForecastComponent)
            m_DefineFoodCategoryCostInflationForecastComponentVM = value
            RaisePropertyChanged("DefineFoodCategoryCostInflationForecastComponentVM")
        End Set
    End Property

    ''' <summary>
    ''' This property is not created on first read. It stays Nothing until OnEdit or OnAddNew builds
    ''' a chart view model for the food cost inflation or participation trend types.
    ''' </summary>
    Public Property ForecastComponentChartControlVM() As ForecastComponentChartControl
        Get
            Return m_ForecastComponentChartControlVM
        End Get
        Set(value As ForecastComponentChartControl)
            m_ForecastComponentChartControlVM = value
            RaisePropertyChanged("ForecastComponentChartControlVM")
        End Set
    End Property


    Private m_DefineFoodCategoryCostInflationForecastComponentVM As DefineFoodCostInflationForecastComponent
    Private m_ForecastComponentChartControlVM As ForecastComponentChartControl
    ''' <summary>
    ''' Stores the row before showing the Yes/No box. DeleteConfirmation is passed as the callback,
    ''' gets only the button result, and reads the row from SelectedForecastComponentsHelperClass.
    ''' </summary>
    Private Sub OnDelete(ByVal value As Object)
        SelectedForecastComponentsHelperClass = DirectCast(value, MaintainForecastComponentsHelperClass)

        ShowMessageBox(StringTable.Finance.ForecastComponents.InformationMessages.ForecastcomponentDeleteConfirmationmessage, "Delete Confirmation", MessageBoxButton.YesNo, MessageBoxImage.Question, AddressOf DeleteConfirmation, False)
    End Sub
    ''' <summary>
    ''' Builds an unsaved copy of a rebate contract change row and opens it in the
    ''' DefineRebateContract editor. Only RebateContractID and the component type ID come from the
    ''' source row; no other field of it is carried over here.
    ''' </summary>
    Private Sub OnCopy(ByVal value As Object)
        Dim maintainForecastComponentsHelperClassObject As MaintainForecastComponentsHelperClass = DirectCast(value, MaintainForecastComponentsHelperClass)
        Select Case SelectedForecastComponenTypetId

            Case ForecastComponentTypeEnum.RebateContractChange
                Dim rebateContractChange As ForecastComponentRebateContractChange = DirectCast(maintainForecastComponentsHelperClassObject.ForecastComponentBaseClass, ForecastComponentRebateContractChange)
                ' The copy is made on new objects, so the row in the list keeps its IDs and name.
                rebateContractChange = New ForecastComponentRebateContractChange With {.RebateContractID = rebateContractChange.RebateContractID,
                                                                                      .ForecastComponent = New ForecastComponent With {.ctForecastComponentTypeID = rebateContractChange.ForecastComponent.ctForecastComponentTypeID}}
                ' Both the copy's own ID and its parent ForecastComponent ID are zeroed,
                ' along with ForecastComponentID and the name. The define screen then receives
                ' the copy with no stored identity and a blank name.
                rebateContractChange.ID = 0
                rebateContractChange.ForecastComponent.ID = 0
                rebateContractChange.ForecastComponentID = 0
                rebateContractChange.ForecastComponent.Name = Nothing
                ' The new DefineRebateContract is built on the copy. The row in this list is left
                ' as it was and the list is not reloaded here.
                EventService.GetEvent(Of NavigationManagerNavigateEvent).Publish(New NavMgrNavigationPayload With {.View = "DefineRebateContract",
                                                                                                                                     .ViewModel = New DefineRebateContract(rebateContractChange)})

        End Select
    End Sub
    ''' <summary>
    ''' Runs as the message box callback; any answer other than Yes changes nothing. On Yes it casts
    ''' the stored row to the model class for the current type and calls that class's delete by ID.
    ''' It then either posts a status message and reloads through Navigateback, or shows an error
    ''' box. A type with no case below, such as ParticipationGrowth, does nothing even on Yes.
    ''' </summary>
    Private Sub DeleteConfirmation(ByVal ButtonPressed As MessageBoxButtonPressedEventArgs)
        If ButtonPressed.Result = MessageBoxResult.Yes Then
            ' Declared once for all branches. It holds the result of the delete call, and each
            ' branch treats True as success.
            Dim deletionStatus As Boolean
            Select Case SelectedForecastComponenTypetId
                Case ForecastComponentTypeEnum.ParticipationTrendByMonth
                    ' DirectCast throws InvalidCastException if the stored row's model object is
                    ' not the class implied by SelectedForecastComponenTypetId.
                    Dim participationTrendByMonth As ForecastComponentParticipationTrendByMonth = DirectCast(SelectedForecastComponentsHelperClass.ForecastComponentBaseClass, ForecastComponentParticipationTrendByMonth)
                    deletionStatus = ForecastComponentParticipationTrendByMonth.DeleteForecastComponentParticipationTrendByMonthbyId(participationTrendByMonth.ID)
                    ' The first three branches test for failure first and the last three test for
                    ' success first; both forms show the error box on False and reload on True.
                    If deletionStatus = False Then
                        ShowMessageBox(StringTable.Finance.ForecastComponents.InformationMessages.ParticipationMonthlyTrendCannotbedeleted, "Deletion Unsuccessful", MessageBoxButton.OK, MessageBoxImage.Error, Nothing, False)
                    Else
                        PostStatusMessage(StringTable.Finance.ForecastComponents.InformationMessages.ParticipationMonthlyTrendDeletedSucessfully)
                        ' On success the list is reloaded by navigating to a new instance of this
                        ' view model, not by removing the row from the current list.
                        Navigateback()

                    End If

                Case ForecastComponentTypeEnum.FoodCostInflation
                    Dim foodCostInflation As ForecastComponentSeasonalityFoodCost = DirectCast(SelectedForecastComponentsHelperClass.ForecastComponentBaseClass, ForecastComponentSeasonalityFoodCost)
                    deletionStatus = ForecastComponentSeasonalityFoodCost.DeleteForecastComponentSeasonalityFoodCostbyId(foodCostInflation.ID)
                    If deletionStatus = False Then
                        ShowMessageBox(StringTable.Finance.ForecastComponents.InformationMessages.FoodcostSeasonalityCannotbedeleted, "Deletion Unsuccessful", MessageBoxButton.OK, MessageBoxImage.Error, Nothing, False)
                    Else
                        PostStatusMessage(StringTable.Finance.ForecastComponents.InformationMessages.FoodcostSeasonalityDeletedSucessfully)
                        Navigateback()

                    End If

                Case ForecastComponentTypeEnum.FoodCategoryCostInflation
                    Dim foodCostInflation As ForecastComponentFoodCostInflation = DirectCast(SelectedForecastComponentsHelperClass.ForecastComponentBaseClass, ForecastComponentFoodCostInflation)
                    deletionStatus = ForecastComponentFoodCostInflation.DeleteForecastComponentFoodCostInflation(foodCostInflation.ID)
                    If deletionStatus = False Then
                        ShowMessageBox(StringTable.Finance.ForecastComponents.InformationMessages.FoodCostInflationDeletionUnSucessfull, "Deletion Unsuccessful", MessageBoxButton.OK, MessageBoxImage.Error, Nothing, False)
                    Else
                        PostStatusMessage(StringTable.Finance.ForecastComponents.InformationMessages.FoodCostInflationDeletedSucessfully)
                        Navigateback()


                    End If


                Case ForecastComponentTypeEnum.ExternalFactorAnalysis
                    Dim externalFactor As ForecastComponentExternalFactor = DirectCast(SelectedForecastComponentsHelperClass.ForecastComponentBaseClass, ForecastComponentExternalFactor)
                    deletionStatus = ForecastComponentExternalFactor.DeleteForecastComponentExternalFactorbyId(externalFactor.ID)
                    ' A failed delete here shows a message and the list stays as it was.
                    If deletionStatus = True Then
                        PostStatusMessage(StringTable.Finance.ForecastComponents.InformationMessages.ForecastComponentExternalFactorDeletedSucessfully)
                        Navigateback()
                    Else
                        ' Unlike the other branches, this error text is a literal string rather
                        ' than a StringTable entry.
                        ShowMessageBox("The external factor forecast component could not be deleted.", "Deletion Unsuccessful", MessageBoxButton.OK, MessageBoxImage.Error, Nothing, False)
                    End If

                Case ForecastComponentTypeEnum.RebateContractChange
                    Dim rebateContractChange As ForecastComponentRebateContractChange = DirectCast(SelectedForecastComponentsHelperClass.ForecastComponentBaseClass, ForecastComponentRebateContractChange)
                    deletionStatus = ForecastComponentRebateContractChange.DeleteForecastComponentRebateContractChangebyId(rebateContractChange.ID)
                    If deletionStatus = True Then
                        PostStatusMessage(StringTable.Finance.ForecastComponents.InformationMessages.ForecastComponentRebateContractChangeDeletedSucessfylly)
                        Navigateback()
                    Else
                        ShowMessageBox(StringTable.Finance.ForecastComponents.InformationMessages.ForecastComponentRebateContractChangeDeletedUnSucessfylly, "Deletion Unsuccessful", MessageBoxButton.OK, MessageBoxImage.Error, Nothing, False)

                    End If

                Case ForecastComponentTypeEnum.WaitlistPlacementDistribution
                    Dim waitList As ForecastComponentWaitList = DirectCast(SelectedForecastComponentsHelperClass.ForecastComponentBaseClass, ForecastComponentWaitList)
                    deletionStatus = ForecastComponentWaitList.DeleteWaitlistForecastComponentbyId(waitList.ID)
                    If deletionStatus = True Then
                        PostStatusMessage(StringTable.Finance.ForecastComponents.InformationMessages.ForecastComponentWaitlistDeletedSucessfylly)
                        Navigateback()

                    Else
                        ShowMessageBox(StringTable.Finance.ForecastComponents.InformationMessages.ForecastComponentWaitlistDeletedUnSucessfylly, "Deletion Unsuccessful", MessageBoxButton.OK, MessageBoxImage.Error, Nothing, False)

                    End If
            End Select


        End If

    End Sub

    ''' <summary>
    ''' Rebuilds this screen for the current type by navigating to a new MaintainForecastComponents.
    ''' The new instance's constructor loads the list again from the model classes. The six cases
    ''' differ only in the enum value passed, which in each case equals its case label.
    ''' ParticipationGrowth has no case, so nothing is published for it.
    ''' </summary>
    Private Sub Navigateback()
        Select Case SelectedForecastComponenTypetId
            Case ForecastComponentTypeEnum.FoodCategoryCostInflation
                EventService.GetEvent(Of NavigationManagerNavigateEvent).Publish(New NavMgrNavigationPayload With {.View = "MaintainForecastComponents", .ViewModel = New MaintainForecastComponents(ForecastComponentTypeEnum.FoodCategoryCostInflation)})

            Case ForecastComponentTypeEnum.ParticipationTrendByMonth
                EventService.GetEvent(Of NavigationManagerNavigateEvent).Publish(New NavMgrNavigationPayload With {.View = "MaintainForecastComponents", .ViewModel = New MaintainForecastComponents(ForecastComponentTypeEnum.ParticipationTrendByMonth)})

            Case ForecastComponentTypeEnum.FoodCostInflation
                EventService.GetEvent(Of NavigationManagerNavigateEvent).Publish(New NavMgrNavigationPayload With {.View = "MaintainForecastComponents", .ViewModel = New MaintainForecastComponents(ForecastComponentTypeEnum.FoodCostInflation)})

            Case ForecastComponentTypeEnum.ExternalFactorAnalysis
                EventService.GetEvent(Of NavigationManagerNavigateEvent).Publish(New NavMgrNavigationPayload With {.View = "MaintainForecastComponents", .ViewModel = New MaintainForecastComponents(ForecastComponentTypeEnum.ExternalFactorAnalysis)})

            Case ForecastComponentTypeEnum.RebateContractChange
                EventService.GetEvent(Of NavigationManagerNavigateEvent).Publish(New NavMgrNavigationPayload With {.View = "MaintainForecastComponents", .ViewModel = New MaintainForecastComponents(ForecastComponentTypeEnum.RebateContractChange)})

            Case ForecastComponentTypeEnum.WaitlistPlacementDistribution
                EventService.GetEvent(Of NavigationManagerNavigateEvent).Publish(New NavMgrNavigationPayload With {.View = "MaintainForecastComponents", .ViewModel = New MaintainForecastComponents(ForecastComponentTypeEnum.WaitlistPlacementDistribution)})

        End Select
    End Sub
    ''' <summary>
    ''' Opens the editor that fits the current type and hands it the row's model object cast to that
    ''' type. For food category cost inflation, food cost inflation and participation trend, the new
    ''' editor is stored in DefineFoodCategoryCostInflationForecastComponentVM or
    ''' ForecastComponentChartControlVM before it is published. The other types create their editor
    ''' inline.
    ''' </summary>
    Private Sub OnEdit(ByVal value As Object)
        ' CType and the DirectCast calls below throw InvalidCastException if the parameter is not
        ' a helper row. A Nothing parameter passes the cast but fails at the first read of
        ' ForecastComponentBaseClass; the waitlist case never reads it.
        Dim obj As MaintainForecastComponentsHelperClass = CType(value, MaintainForecastComponentsHelperClass)

        Select Case SelectedForecastComponenTypetId
            Case ForecastComponentTypeEnum.ExternalFactorAnalysis
                EventService.GetEvent(Of NavigationManagerNavigateEvent).Publish(New NavMgrNavigationPayload With {.View = "ExternalFactorAnalysis", .ViewModel = New ExternalFactorAnalysis(DirectCast(obj.ForecastComponentBaseClass, ForecastComponentExternalFactor))})


            Case ForecastComponentTypeEnum.FoodCategoryCostInflation

                DefineFoodCategoryCostInflationForecastComponentVM = New DefineFoodCostInflationForecastComponent(DirectCast(obj.ForecastComponentBaseClass, ForecastComponentFoodCostInflation))
                Dim payload = New NavMgrNavigationPayload With {.View = "DefineFoodCostInflationForecastComponent",
                    .ViewModel = DefineFoodCategoryCostInflationForecastComponentVM}
                EventService.GetEvent(Of NavigationManagerNavigateEvent).Publish(payload)

            Case ForecastComponentTypeEnum.FoodCostInflation
                ' The same ForecastComponentChartControl view and view model serve both food cost
                ' inflation and participation trend by month. Which one it edits is chosen by the
                ' constructor overload for the model type passed in.
                ForecastComponentChartControlVM = New ForecastComponentChartControl(DirectCast(obj.ForecastComponentBaseClass, ForecastComponentSeasonalityFoodCost))
                Dim payload = New NavMgrNavigationPayload With {.View = "ForecastComponentChartControl",
                    .ViewModel = ForecastComponentChartControlVM}
                EventService.GetEvent(Of NavigationManagerNavigateEvent).Publish(payload)

            Case ForecastComponentTypeEnum.ParticipationGrowth
                EventService.GetEvent(Of NavigationManagerNavigateEvent).Publish(New NavMgrNavigationPayload With {.View = "DefineParticipationGrowthForecastComponent", .ViewModel = New DefineParticipationGrowthForecastComponent(DirectCast(obj.ForecastComponentBaseClass, ForecastComponentParticipationGrowth))})


            Case ForecastComponentTypeEnum.ParticipationTrendByMonth
                ForecastComponentChartControlVM = New ForecastComponentChartControl(DirectCast(obj.ForecastComponentBaseClass, ForecastComponentParticipationTrendByMonth))
                Dim payload = New NavMgrNavigationPayload With {.View = "ForecastComponentChartControl",
                    .ViewModel = ForecastComponentChartControlVM}
                EventService.GetEvent(Of NavigationManagerNavigateEvent).Publish(payload)

            Case ForecastComponentTypeEnum.RebateContractChange
                EventService.GetEvent(Of NavigationManagerNavigateEvent).Publish(New NavMgrNavigationPayload With {.View = "DefineRebateContract", .ViewModel = New DefineRebateContract(DirectCast(obj.ForecastComponentBaseClass, ForecastComponentRebateContractChange))})


            Case ForecastComponentTypeEnum.WaitlistPlacementDistribution
                ' Publishes only the view name as the payload, so the waitlist screen gets no row
                ' from this handler. OnAddNew publishes the same string, so edit and add open that
                ' screen the same way.
                EventService.GetEvent(Of NavigationManagerNavigateEvent).Publish("WaitListDefinition")

        End Select
    End Sub
    ''' <summary>
    ''' Opens an empty editor for the current type. The payload takes one of two forms. Some types
    ''' get a view model built without a row: parameterless, by enum type, or with Nothing for
    ''' rebate contracts. Participation growth, external factor and waitlist get only the view name
    ''' string.
    ''' </summary>
    Private Sub OnAddNew(ByVal value As Object)
        Select Case SelectedForecastComponenTypetId
            Case ForecastComponentTypeEnum.FoodCategoryCostInflation
                DefineFoodCategoryCostInflationForecastComponentVM = New DefineFoodCostInflationForecastComponent()
                Dim payload = New NavMgrNavigationPayload With {.View = "DefineFoodCostInflationForecastComponent",
                    .ViewModel = DefineFoodCategoryCostInflationForecastComponentVM}
                EventService.GetEvent(Of NavigationManagerNavigateEvent).Publish(payload)

            Case ForecastComponentTypeEnum.FoodCostInflation
                ' The chart control is given only the component type because no model object
                ' exists yet. OnEdit, by contrast, passes the row's model object.
                ForecastComponentChartControlVM = New ForecastComponentChartControl(ForecastComponentTypeEnum.FoodCostInflation)
                Dim payload = New NavMgrNavigationPayload With {.View = "ForecastComponentChartControl",
                    .ViewModel = ForecastComponentChartControlVM}
                EventService.GetEvent(Of NavigationManagerNavigateEvent).Publish(payload)

            Case ForecastComponentTypeEnum.ParticipationTrendByMonth
                ForecastComponentChartControlVM = New ForecastComponentChartControl(ForecastComponentTypeEnum.ParticipationTrendByMonth)
                Dim payload = New NavMgrNavigationPayload With {.View = "ForecastComponentChartControl",
                    .ViewModel = ForecastComponentChartControlVM}
                EventService.GetEvent(Of NavigationManagerNavigateEvent).Publish(payload)

            Case ForecastComponentTypeEnum.ParticipationGrowth
                EventService.GetEvent(Of NavigationManagerNavigateEvent).Publish("DefineParticipationGrowthForecastComponent")


            Case ForecastComponentTypeEnum.ExternalFactorAnalysis
                EventService.GetEvent(Of NavigationManagerNavigateEvent).Publish("ExternalFactorAnalysis")



            Case ForecastComponentTypeEnum.RebateContractChange
                ' DefineRebateContract receives Nothing here. OnCopy hands it a prefilled copy
                ' with zeroed IDs, and OnEdit hands it the listed row.
                EventService.GetEvent(Of NavigationManagerNavigateEvent).Publish(New NavMgrNavigationPayload With {.View = "DefineRebateContract", .ViewModel = New DefineRebateContract(Nothing)})


            Case ForecastComponentTypeEnum.WaitlistPlacementDistribution
                EventService.GetEvent(Of NavigationManagerNavigateEvent).Publish("WaitListDefinition")



        End Select

    End Sub
    ''' <summary>
    ''' Rebuilds screen state for SelectedForecastComponenTypetId, so that property must be set
    ''' first, as the constructor does. IsCopyVisible is reset and a new empty list is created
    ''' before any case runs, so a type ID that matches no case leaves an empty list with copy
    ''' hidden. Each case loads every component of its type through the model class and wraps each
    ''' one in a helper row. An empty result gives an empty list.
    ''' </summary>
    Private Sub Initialize()
        IsCopyVisible = False
        MaintainForecastComponentsHelperClassList = New Collections.ObjectModel.ObservableCollection(Of MaintainForecastComponentsHelperClass)
        Select Case SelectedForecastComponenTypetId
            Case ForecastComponentTypeEnum.ExternalFactorAnalysis

                Dim forecastComponents = ForecastComponentExternalFactor.GetForecastComponentExternalFactors()
                For Each forecastComponent As ForecastComponentExternalFactor In forecastComponents
                    MaintainForecastComponentsHelperClassList.Add(New MaintainForecastComponentsHelperClass(forecastComponent))

                Next

            Case ForecastComponentTypeEnum.FoodCategoryCostInflation

                Dim forecastComponents = ForecastComponentFoodCostInflation.GetAllFoodCostInflationForecastComponents()
                For Each forecastComponent As ForecastComponentFoodCostInflation In forecastComponents
                    MaintainForecastComponentsHelperClassList.Add(New MaintainForecastComponentsHelperClass(forecastComponent))
                Next
            Case ForecastComponentTypeEnum.FoodCostInflation

                Dim forecastComponents = ForecastComponentSeasonalityFoodCost.GetForecastComponentSeasonalityFoodCostList()
                For Each forecastComponent As ForecastComponentSeasonalityFoodCost In forecastComponents
                    MaintainForecastComponentsHelperClassList.Add(New MaintainForecastComponentsHelperClass(forecastComponent))
                Next

            Case ForecastComponentTypeEnum.ParticipationGrowth

                Dim forecastComponents = ForecastComponentParticipationGrowth.GetAllParticipationGrowthForecastComponents()
                For Each forecastComponent As ForecastComponentParticipationGrowth In forecastComponents
                    MaintainForecastComponentsHelperClassList.Add(New MaintainForecastComponentsHelperClass(forecastComponent))
                Next

            Case ForecastComponentTypeEnum.ParticipationTrendByMonth

                Dim forecastComponents = ForecastComponentParticipationTrendByMonth.GetAllParticipationTrendByMonthForecastComponents()

                For Each forecastComponent As ForecastComponentParticipationTrendByMonth In forecastComponents
                    MaintainForecastComponentsHelperClassList.Add(New MaintainForecastComponentsHelperClass(forecastComponent))
                Next
            Case ForecastComponentTypeEnum.RebateContractChange
                ' Set before the load, so the copy control shows for this type even when no rows
                ' come back.
                IsCopyVisible = True

                Dim forecastComponents As IList(Of ForecastComponentRebateContractChange) = ForecastComponentRebateContractChange.GetAllRebateContractChangeForecastComponents()
                For Each forecastComponent As ForecastComponentRebateContractChange In forecastComponents
                    MaintainForecastComponentsHelperClassList.Add(New MaintainForecastComponentsHelperClass(forecastComponent))
                Next
            Case ForecastComponentTypeEnum.WaitlistPlacementDistribution

                Dim forecastComponents As IList(Of ForecastComponentWaitList) = ForecastComponentWaitList.GetAllWaitListForecastComponents()
                For Each forecastComponent As ForecastComponentWaitList In forecastComponents
                    MaintainForecastComponentsHelperClassList.Add(New MaintainForecastComponentsHelperClass(forecastComponent))
                Next

        End Select

    End Sub
    ''' <summary>
    ''' Reuses the type ID held in ForecastComponentType.SelectedForecastComponentTypeID, which the
    ''' other constructor writes. For example, after
    ''' New(ForecastComponentTypeEnum.WaitlistPlacementDistribution), calling New() loads the
    ''' waitlist components again.
    ''' </summary>
    Public Sub New()
        Me.New(ForecastComponentType.SelectedForecastComponentTypeID)
    End Sub

    ''' <summary>
    ''' Writes the ID back to ForecastComponentType.SelectedForecastComponentTypeID for the
    ''' parameterless constructor to read. It then sets SelectedForecastComponenTypetId before
    ''' calling Initialize, which depends on it. Navigateback uses this constructor to reload the
    ''' list after a delete.
    ''' </summary>
    Public Sub New(forecastComponentTypeid As Integer)
        ForecastComponentType.SelectedForecastComponentTypeID = forecastComponentTypeid
        SelectedForecastComponenTypetId = forecastComponentTypeid
        Initialize()
    End Sub
End Class
