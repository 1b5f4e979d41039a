' Drives a vendor training history search screen. It holds the filter values bound to the screen,
' and at construction it fills the lookup lists and a default date range on a background task. A
' search turns the set filters into a criteria object and runs it on another background task. The
' two event dates are validated together, and a search only starts when both pass. IsPageLoading
' is set before each background task and cleared in that task's Finally block, and the results
' replace the results collection as a whole.
Imports System.ComponentModel
Imports Tormevo.Model
Imports System.Collections.ObjectModel
Imports System.Windows.Input
Imports Tormevo.Framework

Public Class VendorTrainingHistory

    Inherits ViewModelBase
    Implements IOverrideShowVendorHeader

    ''' <summary>
    ''' Backing field for the optional start of the event date range; Nothing leaves the search
    ''' without a lower date bound.
    ''' </summary>
    Private m_TrainingEventStartDate As Nullable(Of DateTime)

    Public Property TrainingEventStartDate As Nullable(Of DateTime)
        Get
            Return m_TrainingEventStartDate
        End Get
        Set(value As Nullable(Of DateTime))
            m_TrainingEventStartDate = value

            ' Validation runs before notification, and both date names are raised because
            ' start-date errors depend on the end date too, so the view re-reads both fields.
            Validate("TrainingEventStartDate")
            RaisePropertyChanged("TrainingEventStartDate", "TrainingEventEndDate")
        End Set
    End Property
    Private m_TrainingEventEndDate As Nullable(Of DateTime)

    Public Property TrainingEventEndDate As Nullable(Of DateTime)
        Get
            Return m_TrainingEventEndDate
        End Get
        Set(value As Nullable(Of DateTime))
            m_TrainingEventEndDate = value

            ' Validating the end date clears and rebuilds the errors on both date keys, since a
            ' missing or later start date is recorded under the start date's key.
            Validate("TrainingEventEndDate")
            RaisePropertyChanged("TrainingEventEndDate", "TrainingEventStartDate")
        End Set
    End Property

    Private m_VendorWICID As String

    Public Property VendorWICID As String
        Get
            Return m_VendorWICID
        End Get
        Set(value As String)
            m_VendorWICID = value
            RaisePropertyChanged("VendorWICID")
        End Set
    End Property

    Private m_VendorName As String

    Public Property VendorName As String
        Get
            Return m_VendorName
        End Get
        Set(value As String)
            m_VendorName = value
            RaisePropertyChanged("VendorName")
        End Set
    End Property

    ''' <summary>
    ''' Built once during initialization, with one entry per value of the model status enum.
    ''' </summary>
    Private m_VendorTrainingHistoryStatuses As List(Of VendorTrainingHistoryStatus)
    Public ReadOnly Property VendorTrainingHistoryStatuses As List(Of VendorTrainingHistoryStatus)
        Get
            Return m_VendorTrainingHistoryStatuses
        End Get
    End Property

    Private m_SelectedVendorTrainingHistoryStatus As VendorTrainingHistoryStatus
    Public Property SelectedVendorTrainingHistoryStatus As VendorTrainingHistoryStatus
        Get
            Return m_SelectedVendorTrainingHistoryStatus
        End Get
        Set(value As VendorTrainingHistoryStatus)
            m_SelectedVendorTrainingHistoryStatus = value
            RaisePropertyChanged("SelectedVendorTrainingHistoryStatus")
        End Set
    End Property

    ''' <summary>
    ''' Assigned directly from the full parent list during initialization; neither this setter nor
    ''' the selection setter below raises a change notification.
    ''' </summary>
    Private m_VendorCorporations As List(Of Model.VendorParent)
    Public Property VendorCorporations As List(Of Model.VendorParent)
        Get
            Return m_VendorCorporations
        End Get
        Set(value As List(Of Model.VendorParent))
            m_VendorCorporations = value
        End Set
    End Property

    Private m_SelectedVendorCorporation As Model.VendorParent
    Public Property SelectedVendorCorporation As Model.VendorParent
        Get
            Return m_SelectedVendorCorporation
        End Get
        Set(value As Model.VendorParent)
            m_SelectedVendorCorporation = value
        End Set
    End Property


    ''' <summary>
    ''' Created empty with the instance so initialization can add trainers to it in place; the list
    ''' itself is never replaced.
    ''' </summary>
    Private m_EventTrainers As New List(Of Model.WICStaff)

    Public ReadOnly Property EventTrainers As List(Of Model.WICStaff)
        Get
            Return m_EventTrainers
        End Get
    End Property

    Private m_SelectedEventTrainer As Model.WICStaff

    Public Property SelectedEventTrainer As Model.WICStaff
        Get
            Return m_SelectedEventTrainer
        End Get
        Set(value As Model.WICStaff)
            m_SelectedEventTrainer = value
            RaisePropertyChanged("SelectedEventTrainer")
        End Set
    End Property

    ''' <summary>
    ''' Holds the configured model training event types wrapped in view-model lookups; set once
    ''' during initialization.
    ''' </summary>
    Private m_TrainingTypes As IEnumerable(Of ViewModel.Lookup.TrainingEventType)

    Public ReadOnly Property TrainingTypes As IEnumerable(Of ViewModel.Lookup.TrainingEventType)
        Get
            Return m_TrainingTypes
        End Get
    End Property

    Private m_SelectedTrainingType As Lookup.TrainingEventType
    Public Property SelectedTrainingType As Lookup.TrainingEventType
        Get
            Return m_SelectedTrainingType
        End Get
        Set(value As Lookup.TrainingEventType)
            m_SelectedTrainingType = value
            RaisePropertyChanged("SelectedTrainingType")
        End Set
    End Property

    Private m_LocalAgencies As List(Of Model.LocalAgency)
    Public Property LocalAgencies As List(Of Model.LocalAgency)
        Get
            Return m_LocalAgencies
        End Get
        Set(value As List(Of Model.LocalAgency))
            m_LocalAgencies = value
            RaisePropertyChanged("LocalAgencies")
        End Set
    End Property


    Private m_SelectedLocalAgency As Model.LocalAgency
    Public Property SelectedLocalAgency As Model.LocalAgency
        Get
            Return m_SelectedLocalAgency
        End Get
        Set(value As Model.LocalAgency)
            m_SelectedLocalAgency = value
            RaisePropertyChanged("SelectedLocalAgency")
        End Set
    End Property


    ''' <summary>
    ''' Created empty so the grid has a collection before the first search; each search assigns a
    ''' new collection through the property rather than editing this one.
    ''' </summary>
    Private m_VendorTrainingHistorySearchResults As New ObservableCollection(Of VendorTrainingHistoryVM)
    Public Property VendorTrainingHistorySearchResults As ObservableCollection(Of VendorTrainingHistoryVM)
        Get
            Return m_VendorTrainingHistorySearchResults
        End Get
        Set(value As ObservableCollection(Of VendorTrainingHistoryVM))
            m_VendorTrainingHistorySearchResults = value
            RaisePropertyChanged("VendorTrainingHistorySearchResults")
        End Set
    End Property

    Private m_DoNotShowVendorHeader As Boolean
    ''' <summary>
    ''' Exposed through IOverrideShowVendorHeader; it starts as False and nothing in this class sets
    ''' it.
    ''' </summary>
    Public Property DoNotShowVendorHeader As Boolean Implements IOverrideShowVendorHeader.DoNotShowVendorHeader
        Get
            Return m_DoNotShowVendorHeader
        End Get
        Set(value As Boolean)
            m_DoNotShowVendorHeader = value
            RaisePropertyChanged("DoNotShowVendorHeader")
        End Set
    End Property


    Public Sub New()
        Initialize()
    End Sub

    Private Sub Initialize()
        Me.HelpLink = Help.Vendor_Training_History
        ' The loading flag is raised before the background task starts, and OnThreadedInitialize
        ' clears it in its Finally block even if a lookup fails.
        IsPageLoading = True
        StartAsynchronousTasks({New Tuple(Of Action(Of Object), Object)(New Action(Of Object)(AddressOf OnThreadedInitialize), Nothing)})
    End Sub

    Private Sub OnThreadedInitialize(ByVal value As Object)
        Try
            ' Defaults the range to start on the first day of the previous month. For any day in
            ' January, one month back is December of the prior year, so the year and the month are
            ' both taken from that shifted date before day 1 is applied.
            Me.TrainingEventStartDate = New DateTime(DatePart(DateInterval.Year, DateAdd(DateInterval.Month, -1, Today), FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1), DatePart(DateInterval.Month, DateAdd(DateInterval.Month, -1, Today), FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1), 1)
            ' The end is two months after that start, so for a day in March the range runs from
            ' February 1 to April 1. Start is set first, so validating the end here sees both
            ' dates.
            Me.TrainingEventEndDate = DateAdd(DateInterval.Month, 2, TrainingEventStartDate.Value)
            ' Written to the field directly, so no change notification is raised; the same 200042
            ' access check is used again in OnThreadedSearch when no agency is selected.
            m_LocalAgencies = AppUser.LoggedInUser.GetVendorAvailableLocalAgencies(SecurityManager.HasAccess(200042, True), True)
            m_VendorCorporations = Model.VendorParent.GetvendorParentAll.ToList
            Dim tempTrainingEventTypes As IList(Of Model.Lookup.TrainingEventType) = Configuration.Current.TrainingEventTypes
            m_TrainingTypes = tempTrainingEventTypes.ConvertAll(Function(Item) New ViewModel.Lookup.TrainingEventType(Item))
            Dim TrainersWithCompleteEventPermission As List(Of AppUser) = Investigation.GetAppUsersAppPermission(200027)
            For Each User As AppUser In TrainersWithCompleteEventPermission
                ' Only users from the permission lookup whose AppUserTypeID is 2 become trainers;
                ' each one needs a separate staff lookup by the user's ID, and the staff record is
                ' added as returned.
                If User.AppUserTypeID = 2 Then
                    Dim Trainer As Model.WICStaff = DataServicesFactory.GetAppointmentDataService().GetWICStaffByID(User.ID)
                    Me.EventTrainers.Add(Trainer)
                End If
            Next
            ' Casting the enum's value array to Integer() needs the enum's underlying type to be
            ' Integer; each value becomes a status whose Name is that value's StringValue text.
            Dim statusValues As Integer() = CType([Enum].GetValues(GetType(Model.VendorTrainingHistoryStatus)), Integer())
            m_VendorTrainingHistoryStatuses = New List(Of VendorTrainingHistoryStatus)()
            For Each statusValue As Integer In statusValues
                m_VendorTrainingHistoryStatuses.Add(New VendorTrainingHistoryStatus(statusValue, CType(statusValue, Model.VendorTrainingHistoryStatus).StringValue()))
            Next

        Finally
            ' Cleared in Finally so a failed lookup does not leave the screen in its loading
            ' state.
            IsPageLoading = False
        End Try
    End Sub

    Private Sub OnSearch(ByVal value As Object)
        ' Both dates are revalidated here because OnClearAllFields writes the fields without
        ' running validation. The end date runs last, and its pass clears and rebuilds both keys,
        ' so it decides the final errors.
        Me.Validate("TrainingEventStartDate")
        Me.Validate("TrainingEventEndDate")
        ' On failure the summary is shown and no search starts, so IsPageLoading is left
        ' untouched.
        If Not IsValid Then
            IsValidationErrorSummaryVisible = True
            RaisePropertyChanged()
            Return
        End If

        ' Set here and cleared in the Finally block of OnThreadedSearch.
        IsPageLoading = True
        StartAsynchronousTasks({New Tuple(Of Action(Of Object), Object)(New Action(Of Object)(AddressOf OnThreadedSearch), Nothing)})
    End Sub

    Private Sub OnClearAllFields(ByVal value As Object)
        ' Writes the backing fields directly, which skips each setter's validation and
        ' per-property notification, and then makes a single parameterless RaisePropertyChanged
        ' call. The lookup lists and the current results are kept.
        Me.m_TrainingEventEndDate = Nothing
        Me.m_TrainingEventStartDate = Nothing
        Me.m_SelectedLocalAgency = Nothing
        Me.m_SelectedEventTrainer = Nothing
        Me.m_SelectedVendorTrainingHistoryStatus = Nothing
        Me.m_SelectedVendorCorporation = Nothing
        Me.m_SelectedTrainingType = Nothing
        Me.m_VendorWICID = Nothing
        Me.m_VendorName = Nothing
        RaisePropertyChanged()
    End Sub

    Private Sub OnThreadedSearch(ByVal value As Object)

        ' Only filters that hold a value are copied, so each empty field leaves the matching
        ' criteria member at its default and does not narrow the search.
        Dim criteria As Model.VendorTrainingHistorySearchCriteria = New Model.VendorTrainingHistorySearchCriteria()
        With criteria
            If Me.m_TrainingEventStartDate.HasValue Then .StartEventDate = Me.m_TrainingEventStartDate.Value
            If Me.m_TrainingEventEndDate.HasValue Then .EndEventDate = Me.m_TrainingEventEndDate.Value
            ' A selected agency limits the search to that one ID. With none selected, users
            ' without the 200042 access are limited to the distinct IDs of their available
            ' agencies, and users with it get no agency filter.
            If Not m_SelectedLocalAgency Is Nothing Then
                .VendorLocalAgencyIDs = {Me.m_SelectedLocalAgency.ID}.ToList
            Else
                If Not SecurityManager.HasAccess(200042, True) Then
                    .VendorLocalAgencyIDs = Me.LocalAgencies.Select(Function(la) la.ID).Distinct().ToList()
                End If
            End If
            If Not m_SelectedTrainingType Is Nothing Then .EventTypeID = m_SelectedTrainingType.ID
            If Not m_SelectedEventTrainer Is Nothing Then .TrainerID = m_SelectedEventTrainer.ID
            If Not m_SelectedVendorTrainingHistoryStatus Is Nothing Then .Status = m_SelectedVendorTrainingHistoryStatus.ID
            ' Empty and Nothing strings are both skipped, so clearing a text box removes that
            ' filter.
            If Not String.IsNullOrEmpty(m_VendorWICID) Then .VendorWICID = m_VendorWICID
            If Not String.IsNullOrEmpty(m_VendorName) Then .VendorName = m_VendorName
            If Not m_SelectedVendorCorporation Is Nothing Then .VendorCorporationID = m_SelectedVendorCorporation.ID
        End With

        Try
        Dim searchResults As List(Of Model.VendorTrainingHistorySearchResult) = DataServicesFactory.GetVendorDataservice.SearchVendorTrainingHistory(criteria)
        ' A null result list and an empty one are handled the same way: a status message and an
        ' empty collection.
        If Not searchResults Is Nothing AndAlso searchResults.Count > 0 Then
            Dim Result As New List(Of VendorTrainingHistoryVM)
            ' Each search result becomes one row view model with the same fields.
            For Each sr As VendorTrainingHistorySearchResult In searchResults
                Dim trainingHistoryVM As New VendorTrainingHistoryVM
                With trainingHistoryVM
                    .EventDate = sr.TrainingEventDate
                    .EventTitle = sr.TrainingEventTitle
                    .EventType = sr.TrainingEventType
                    .Trainer = sr.Trainer
                    .VendorWICID = sr.VendorWICID
                    .VendorName = sr.VendorName
                    .LocalAgency = sr.VendorLocalAgency
                    .Corporation = sr.VendorCorporation
                    .Status = sr.Status
                End With
                Result.Add(trainingHistoryVM)
            Next
            ' The finished list is wrapped in a new collection and assigned through the property,
            ' so the change notification is raised once rather than once per row.
            Me.VendorTrainingHistorySearchResults = New ObservableCollection(Of VendorTrainingHistoryVM)(Result)
        Else
            PostStatusMessage("No results found.")
            Me.VendorTrainingHistorySearchResults = New ObservableCollection(Of VendorTrainingHistoryVM)
        End If

        Finally
            ' Cleared in Finally so a failed service call still ends the loading state that
            ' OnSearch set.
            IsPageLoading = False
        End Try

    End Sub

    ''' <summary>
    ''' Clears and rebuilds the errors for the named date, then sets the summary visibility from
    ''' IsValid. The start case leaves the end key alone. The end case clears both keys and covers
    ''' all three invalid states: start after end and a missing start go under the start key, and a
    ''' missing end with a start present goes under the end key. Both dates empty counts as valid.
    ''' </summary>
    Private Sub Validate(ByVal PropertyName As String)
        Select Case PropertyName
            Case NameOf(TrainingEventStartDate)
                ClearValidationErrors("TrainingEventStartDate")
                If m_TrainingEventStartDate.HasValue Then
                    If m_TrainingEventEndDate.HasValue Then
                        ' This comparison is only reached with both values present, so it compares
                        ' the actual dates.
                        If m_TrainingEventStartDate > m_TrainingEventEndDate Then
                            AddValidationError("TrainingEventStartDate", StringTable.ManageVendorTraining.InformationalMessages.TrainingEventStartDateExceed, MessageType.Erratum)
                        End If
                    End If
                Else
                    If m_TrainingEventEndDate.HasValue Then
                        AddValidationError("TrainingEventStartDate", StringTable.ManageVendorTraining.InformationalMessages.TrainingEventStartDateEmpty, MessageType.Erratum)
                    End If
                End If

            Case NameOf(TrainingEventEndDate)
                ClearValidationErrors("TrainingEventEndDate")
                ClearValidationErrors("TrainingEventStartDate")
                If m_TrainingEventEndDate.HasValue Then
                    If m_TrainingEventStartDate.HasValue Then
                        If m_TrainingEventStartDate > m_TrainingEventEndDate Then
                            AddValidationError("TrainingEventStartDate", StringTable.ManageVendorTraining.InformationalMessages.TrainingEventStartDateExceed, MessageType.Erratum)
                        End If
                    Else
                        AddValidationError("TrainingEventStartDate", StringTable.ManageVendorTraining.InformationalMessages.TrainingEventStartDateEmpty, MessageType.Erratum)
                    End If
                Else
                    If m_TrainingEventStartDate.HasValue Then
                        AddValidationError("TrainingEventEndDate", StringTable.ManageVendorTraining.InformationalMessages.TrainingEventEndDateEmpty, MessageType.Erratum)
                    End If
                End If

        End Select
        ' IsValid covers every recorded error, so a leftover error on the other date keeps the
        ' summary visible.
        If Not IsValid Then
            IsValidationErrorSummaryVisible = True
        Else
            IsValidationErrorSummaryVisible = False
        End If
        RaisePropertyChanged()
    End Sub

    Private Sub OnCancel(ByVal NavigateTo As Object)
        ' Publishes the navigate-back event with no payload; the NavigateTo argument is not used.
        EventAggregatorservice.EventService().GetEvent(Of Events.NavigationManagerNavigateBackEvent).Publish(Nothing)
    End Sub

#Region " Search Command "

    Public ReadOnly Property SearchCommand As ICommand
        Get
            ' A new RelayCommand is built on each read; access code 23012 is its can-execute
            ' check, and OnSearch itself does not repeat that check.
            Return New RelayCommand(AddressOf OnSearch, Function(e) SecurityManager.HasAccess(23012, True))
        End Get
    End Property

#End Region

#Region " Clear All Fields Command "

    Public ReadOnly Property ClearAllFieldsCommand As ICommand
        Get
            ' Unlike SearchCommand, no can-execute delegate is given.
            Return New RelayCommand(AddressOf OnClearAllFields)
        End Get
    End Property

#End Region

#Region " Back Page Cancel Command (Context Independent) "

    Public ReadOnly Property BPCancelCommand As ICommand
        Get
            Return New RelayCommand(AddressOf OnCancel)
        End Get
    End Property

#End Region

End Class
