' A view model for a screen that finds, compares, edits and deletes potential eligible data sets.
' The constructor loads the data levels from configuration. Search fills EligibleDataList with
' PotentialEligibleData wrappers for the chosen level and date range. Selecting a row recomputes
' CompareData, and changing the level clears the selection. Add and Edit navigate by publishing
' events through the event aggregator. Delete first makes the clicked row the selection, asks for
' confirmation, and only then removes the row.
Imports System.Collections.ObjectModel
Imports System.Windows.Input
Imports Tormevo.Clinic.ViewModel.Events
Imports Tormevo.Model

Public Class ManageCaseloadEligibilityData
    Inherits ViewModelBase
#Region "Constructors"
    Public Sub New()
        ' When configuration has no types, m_DataLevels stays Nothing rather than holding an empty
        ' list.
        Dim potentialEligibleTypes = Configuration.Current.PotentialEligibleType.ToList
        If (potentialEligibleTypes IsNot Nothing AndAlso potentialEligibleTypes.Count <> 0) Then
            Me.m_DataLevels = potentialEligibleTypes
        End If
        HelpLink = Help.Manage_Eligibility_Data
    End Sub
#End Region
#Region "Fields"
    Private m_DataLevels As List(Of Model.Lookup.PotentialEligibleType)
    ''' <summary>
    ''' The list starts empty so bindings have a collection before the first search. Search replaces
    ''' the whole instance instead of clearing it, which is why the setter raises PropertyChanged.
    ''' </summary>
    Private m_EligibleDataList As ObservableCollection(Of PotentialEligibleData) = New ObservableCollection(Of PotentialEligibleData)
    Private m_SelectedEligibleDataList As PotentialEligibleData
    Private m_SelectedDataLevel As Model.Lookup.PotentialEligibleType
    Private m_StartDate As Date?
    Private m_EndDate As Date?
    Private m_CompareHistoricalCaseloadDataVM As CompareHistoricalCaseloadData
    Private m_CompareData As Boolean
#End Region

#Region "Public Properties"

    ''' <summary>
    ''' This is set from the SelectedEligibleDataList setter.
    ''' </summary>
    Public Property CompareData As Boolean
        Get
            Return m_CompareData
        End Get
        Set(value As Boolean)
            m_CompareData = value
            RaisePropertyChanged("CompareData")
        End Set
    End Property

    Public Property CompareHistoricalCaseloadDataVM As CompareHistoricalCaseloadData
        Get
            Return m_CompareHistoricalCaseloadDataVM
        End Get
        Set(value As CompareHistoricalCaseloadData)
            m_CompareHistoricalCaseloadDataVM = value
            RaisePropertyChanged("CompareHistoricalCaseloadDataVM")
        End Set
    End Property

    Public Property EligibleDataList As ObservableCollection(Of PotentialEligibleData)
        Get
            Return m_EligibleDataList
        End Get
        Set(ByVal value As ObservableCollection(Of PotentialEligibleData))
            m_EligibleDataList = value
            RaisePropertyChanged("EligibleDataList")
        End Set
    End Property
    Public Property SelectedEligibleDataList As PotentialEligibleData
        Get
            Return m_SelectedEligibleDataList
        End Get
        Set(ByVal value As PotentialEligibleData)

            m_SelectedEligibleDataList = value
            ' Type IDs 6, 7 and 8 set CompareData to False, any other ID sets it to True, and no
            ' selection sets it to False. For example, a row with type ID 3 gives True and one
            ' with ID 7 gives False. CompareData's change notification is raised before
            ' SelectedEligibleDataList's own.
            If m_SelectedEligibleDataList IsNot Nothing Then
                Select Case m_SelectedEligibleDataList.PotentialEligible.PotentialEligibleTypeID
                    Case 8
                        CompareData = False
                    Case 7
                        CompareData = False
                    Case 6
                        CompareData = False
                    Case Else
                        CompareData = True
                End Select
            Else
                CompareData = False
            End If
            RaisePropertyChanged("SelectedEligibleDataList")
        End Set
    End Property
    Public Property DataLevels As List(Of Model.Lookup.PotentialEligibleType)
        Get
            Return m_DataLevels
        End Get
        Set(value As List(Of Model.Lookup.PotentialEligibleType))
            m_DataLevels = value
            RaisePropertyChanged("DataLevels")
        End Set

    End Property
    Public Property SelectedDataLevel As Model.Lookup.PotentialEligibleType
        Get
            Return m_SelectedDataLevel
        End Get
        Set(value As Model.Lookup.PotentialEligibleType)
            m_SelectedDataLevel = value
            ' Clearing the selection here also resets CompareData to False, and this happens
            ' before SelectedDataLevel's notification is raised.
            CleanSelection()
            RaisePropertyChanged("SelectedDataLevel")
        End Set
    End Property
    Public Property StartDate As Date?
        Get
            Return m_StartDate
        End Get
        Set(value As Date?)
            m_StartDate = value
            RaisePropertyChanged("StartDate")
        End Set
    End Property
    Public Property EndDate As Date?
        Get
            Return m_EndDate
        End Get
        Set(value As Date?)
            m_EndDate = value
            RaisePropertyChanged("EndDate")
        End Set
    End Property
#End Region

#Region "Commands"
    ''' <summary>
    ''' Each Get builds a new RelayCommand. These first four commands have no CanExecute check.
    ''' </summary>
    Public ReadOnly Property CompareCaseloadDataCommand As ICommand
        Get
            Return New RelayCommand(AddressOf OnNewCompareCaseloadData)
        End Get
    End Property
    Public ReadOnly Property AddEligibilityDatasetCommand As ICommand
        Get
            Return New RelayCommand(AddressOf OnNewEligibilityDataset)
        End Get
    End Property
    Public ReadOnly Property SearchCommand As ICommand
        Get
            Return New RelayCommand(AddressOf OnSearch)
        End Get
    End Property
    Public ReadOnly Property CancelCommand As ICommand
        Get
            Return New RelayCommand(AddressOf OnCancel)
        End Get
    End Property
    Public ReadOnly Property EditDataSetCommand As ICommand
        Get
            ' Edit and Delete can run only while SecurityManager reports update access to
            ' POPCaseload.
            Return New RelayCommand(AddressOf OnEdit, Function() SecurityManager.HasUpdateAccess(SecureFeature.POPCaseload, True))
        End Get
    End Property
    Public ReadOnly Property DeleteDataSetCommand As ICommand
        Get
            Return New RelayCommand(AddressOf OnDelete, Function() SecurityManager.HasUpdateAccess(SecureFeature.POPCaseload, True))
        End Get
    End Property
#End Region

#Region "Command Methods"
    ''' <summary>
    ''' This must run only while a row is selected, because it reads the selection's
    ''' PotentialEligible. Each run builds a new compare view model and then sets ShowPopup on it.
    ''' </summary>
    Private Sub OnNewCompareCaseloadData(Obj As Object)
        CompareHistoricalCaseloadDataVM = New CompareHistoricalCaseloadData(Me.SelectedEligibleDataList.PotentialEligible, Me.SelectedEligibleDataList.PotentialEligible.PotentialEligibilityType)
        CompareHistoricalCaseloadDataVM.ShowPopup = True
    End Sub
    Private Sub OnNewEligibilityDataset(Obj As Object)
        ' This navigates by view name alone, unlike OnEdit, which also passes a view model.
        EventAggregatorService.EventService.GetEvent(Of NavigationManagerNavigateEvent).Publish("CaseloadEligibilityDataset")
    End Sub
    Private Sub OnSearch(Obj As Object)
        ' The selection is cleared first so that no row from the old list stays selected when the
        ' list is replaced.
        CleanSelection()
        Dim searchResults As List(Of PotentialEligible)
        If Me.SelectedDataLevel IsNot Nothing Then
            ' With no level chosen, ID 0 is passed instead. StartDate and EndDate may each be
            ' Nothing.
            searchResults = PotentialEligible.SearchPotentialEligibleData(Me.SelectedDataLevel.ID, Me.StartDate, Me.EndDate)
        Else
            searchResults = PotentialEligible.SearchPotentialEligibleData(0, Me.StartDate, Me.EndDate)
        End If
        ' Each result is wrapped for display, and the list is replaced as a whole.
        Me.EligibleDataList = New ObservableCollection(Of PotentialEligibleData)(From _item As PotentialEligible In searchResults Select New PotentialEligibleData(_item))
        ' An empty search still replaces the list, leaving it empty, and adds an informational
        ' message.
        If searchResults Is Nothing OrElse searchResults.Count = 0 Then
            PostStatusMessage(StringTable.CaseLoad.InformationalMessages.NoResult, StatusMessageTypeEnum.Informational)
        End If
    End Sub
    Private Sub OnCancel(Obj As Object)
        EventAggregatorService.EventService.GetEvent(Of NavigationManagerNavigateBackEvent).Publish(Nothing)
    End Sub
    Private Sub OnDelete(Obj As Object)
        ' CType leaves a Nothing parameter as Nothing. In that case the current selection is kept
        ' and is what gets deleted.
        Dim clickedRow As PotentialEligibleData = CType(Obj, PotentialEligibleData)

        Dim message As String = "This record will be deleted permanently. Do you want to continue?"
        ' The confirmation callback deletes SelectedEligibleDataList, so the clicked row is made
        ' the selected one first.
        If clickedRow IsNot Nothing Then
            Me.SelectedEligibleDataList = clickedRow
        End If
        ' The deletion happens in OnDeleteConfirmation, which receives the button the user
        ' pressed.
        ShowMessageBox(message, "Delete Confirmation", MessageBoxButton.YesNo, MessageBoxImage.Question, AddressOf OnDeleteConfirmation, False)
    End Sub
    Private Sub OnDeleteConfirmation(ByVal e As MessageBoxButtonPressedEventArgs)
        ' A delete happens only for Yes with a selection present.
        If (e.Result = MessageBoxResult.Yes And SelectedEligibleDataList IsNot Nothing) Then
            ' The row is removed from the list only when the data layer reports success, so the
            ' grid stays in step with stored data.
            Dim DeleteSuccess As Boolean = PotentialEligible.DeletePotentialEligibleData(SelectedEligibleDataList.ID)
            If DeleteSuccess Then
                EligibleDataList.Remove(SelectedEligibleDataList)
                PostStatusMessage("Potential Eligible Data Deleted Successfully", StatusMessageTypeEnum.Informational)
            Else
                PostStatusMessage("Delete Process Failed", StatusMessageTypeEnum.Warning)
            End If
        End If
    End Sub
    Private Sub OnEdit(Obj As Object)
        ' Parameters that are not a PotentialEligibleData are ignored. The clicked row is handed
        ' to a new CaseloadEligibilityDataset view model that travels with the navigation.
        If (TypeOf Obj Is PotentialEligibleData) Then
            Dim SelectedPotentialEligible As PotentialEligibleData = CType(Obj, PotentialEligibleData)

            Dim EligibilityDatasetVM As New CaseloadEligibilityDataset(SelectedPotentialEligible)
            EventAggregatorService.EventService.GetEvent(Of NavigationManagerNavigateEvent).Publish(New NavMgrNavigationPayload With {.View = "CaseloadEligibilityDataset", .ViewModel = EligibilityDatasetVM})
        End If
    End Sub
#End Region
#Region "Methods"
    ''' <summary>
    ''' Going through the property, rather than the field, keeps CompareData and the change
    ''' notifications up to date.
    ''' </summary>
    Private Sub CleanSelection()
        Me.SelectedEligibleDataList = Nothing
    End Sub

#End Region

    ''' <summary>
    ''' A read-only row wrapper that exposes the display fields of one PotentialEligible.
    ''' </summary>
    Public Class PotentialEligibleData
#Region "Constructors"
        Public Sub New(PotentialEligible As PotentialEligible)
            ' The wrapper rejects Nothing, so every property below can dereference the wrapped
            ' row.
            If PotentialEligible Is Nothing Then
                Throw New ArgumentException("Potential Eligible cannot be nothing")
            End If

            m_PotentialEligibleData = PotentialEligible
        End Sub
#End Region

#Region "Fields"
        Private m_PotentialEligibleData As PotentialEligible
#End Region

#Region "Public Properties"
        Public ReadOnly Property PotentialEligible As PotentialEligible
            Get
                Return Me.m_PotentialEligibleData
            End Get
        End Property
        Public ReadOnly Property ID As Integer
            Get
                Return m_PotentialEligibleData.ID
            End Get
        End Property
        Public ReadOnly Property DataSetName As String
            Get
                Return m_PotentialEligibleData.Name
            End Get
        End Property
        Public ReadOnly Property DataSetComments As String
            Get
                Return m_PotentialEligibleData.Description
            End Get
        End Property
        Public ReadOnly Property DateAdded As Date
            Get
                Return m_PotentialEligibleData.UploadDate
            End Get
        End Property
        Public ReadOnly Property DataLevel As String
            Get
                ' The type name is looked up in configuration on every read. Single throws if no
                ' type, or more than one type, has this ID.
                Return (From x As Model.Lookup.PotentialEligibleType In Configuration.Current.PotentialEligibleType Where x.ID = m_PotentialEligibleData.PotentialEligibleTypeID).Single().Name
            End Get
        End Property
        Public ReadOnly Property TrackingDate As Date
            Get
                Return m_PotentialEligibleData.TrackingDate
            End Get
        End Property
        Public ReadOnly Property RepresentedYear As Integer
            Get
                Return m_PotentialEligibleData.RepresentedYear
            End Get
        End Property

#End Region
    End Class

End Class
