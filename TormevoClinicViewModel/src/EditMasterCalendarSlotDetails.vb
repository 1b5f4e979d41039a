' Lets a user edit the details of one master calendar slot at a time, out of a set loaded by ID:
' its spoken languages, its online and high-risk flags, and which quarter-hours are blocked or
' open access. The constructor keeps unedited snapshots of the loaded slots and shows a sorted
' list of working copies. Choosing a slot rebuilds the language lists, the morning and afternoon
' quarter-hour items and the appointment types from a fresh copy of its snapshot. Edits to
' quarter-hour items come back through their IsUpdated event and are written into the selected
' slot's availability and open-access bits. Any edit sets PageIsDirty, so switching slots or
' cancelling prompts to save first. A save runs the three validators, stores the slot and replaces
' its snapshot.
Imports System.ComponentModel
Imports System.Collections.ObjectModel
Imports System.Text
Imports System.Windows.Input
Imports Tormevo.Framework
Imports Tormevo.Model

Public Class EditMasterCalendarSlotDetails
    Inherits ViewModelBase
    Implements ISavable

#Region "Private Properties"

    ''' <summary>
    ''' Unedited snapshots of the loaded slots. Selecting a slot copies from here, so discarded
    ''' edits never leak back. A successful save replaces the matching entry.
    ''' </summary>
    Private m_OriginalMasterCalendarSlots As List(Of MasterCalendarSlot)
    ''' <summary>
    ''' Items for the slot selector. They are built once in the constructor and are not rebuilt
    ''' after a save.
    ''' </summary>
    Private m_MasterCalendarSlots As List(Of MasterCalendarSlotListItem)
    ''' <summary>
    ''' The selection the user asked for while the page was dirty. It is held until the save prompt
    ''' is answered.
    ''' </summary>
    Private m_TempSelectedMasterCalendarSlot As MasterCalendarSlotListItem
    ''' <summary>
    ''' The working copy being edited. Every property below reads and writes its MasterCalendarSlot.
    ''' </summary>
    Private m_SelectedMasterCalendarSlot As MasterCalendarSlotListItem
    Private m_AppointmentTypes As List(Of AppointmentType)
    Private m_DisplayTime As String

    Private m_Languages As ObservableCollection(Of Object)
    Private m_SelectedLanguages As ObservableCollection(Of Object)
    Private m_MorningSlotTimes As ObservableCollection(Of EditableMasterCalendarSlotTime)
    Private m_AfterNoonSlotTimes As ObservableCollection(Of EditableMasterCalendarSlotTime)

    Private m_ShowPopup As Boolean

    Private m_IsSelectAllMorningSlotTimesToOpenAccess As Boolean
    Private m_IsSelectAllMorningSlotTimesToBeBlocked As Boolean
    Private m_IsSelectAllAfterNoonSlotTimesToOpenAccess As Boolean
    Private m_IsSelectAllAfterNoonSlotTimesToBeBlocked As Boolean

    ''' <summary>
    ''' A quarter-hour whose end is later than this goes to the afternoon list. So 11:45–12:00 is
    ''' morning and 12:00–12:15 is afternoon.
    ''' </summary>
    Private Shared m_NoonTimeSpanValue As TimeSpan = New TimeSpan(12, 0, 0)

#End Region

#Region "Event Declarations"
    ''' <summary>
    ''' Raised only after the store accepts a save.
    ''' </summary>
    Public Event EditMasterCalendarSlotDetailsSaveClicked()
    ''' <summary>
    ''' Raised when the editor should close, either straight away when nothing is dirty or after the
    ''' cancel prompt.
    ''' </summary>
    Public Event EditMasterCalendarSlotDetailsCancelled()


#End Region


#Region "Constructors"

    Public Sub New(MasterCalendarSlotIDs As List(Of Integer))

        ' The IDs must yield at least one slot, because First below throws on an empty list.
        m_OriginalMasterCalendarSlots = (From _S In GetMasterCalendarSlots(MasterCalendarSlotIDs) Select _S).ToList()


        ' Working copies are sorted by start, then by end. Each one wraps CopyValues of its
        ' snapshot, so editing never touches m_OriginalMasterCalendarSlots.
        m_MasterCalendarSlots = (From _S In m_OriginalMasterCalendarSlots
                                Order By _S.StartTime, _S.EndTime, (_S.EndTime - _S.StartTime).TotalMinutes Descending
                                Select New MasterCalendarSlotListItem(_S.CopyValues())).ToList()

        m_SelectedMasterCalendarSlot = m_MasterCalendarSlots.First()
        ' The first slot in sort order is opened. Its fields are set directly, because no
        ' PropertyChanged is needed before a view binds.
        OnSelectedMasterCalendarTimeSlotChanged(m_SelectedMasterCalendarSlot.MasterCalendarSlot)

        ' OnSelectedMasterCalendarTimeSlotChanged resets the four select-all flags to False. This
        ' call derives them from the freshly built quarter-hour items.
        SetSelectAllOpenAccessAndBlockedOptions()

    End Sub

#End Region


#Region "Public Properties"

    Public ReadOnly Property MasterCalendarSlots As List(Of MasterCalendarSlotListItem)
        Get
            Return m_MasterCalendarSlots
        End Get
    End Property

    Public Property SelectedMasterCalendarSlot As MasterCalendarSlotListItem
        Get
            Return m_SelectedMasterCalendarSlot

        End Get
        Set(value As MasterCalendarSlotListItem)

            ' When the page is clean, the selection always opens a new copy of the snapshot, found
            ' by ID. Single requires that ID to appear exactly once among the snapshots.
            If Not PageIsDirty Then
                m_SelectedMasterCalendarSlot = New MasterCalendarSlotListItem(m_OriginalMasterCalendarSlots.
                    Single(Function(_S) _S.ID = value.MasterCalendarSlot.ID).CopyValues())
                OnSelectedMasterCalendarTimeSlotChanged(m_SelectedMasterCalendarSlot.MasterCalendarSlot)
                ' Every property that depends on the selected slot is announced, so the bound view
                ' refreshes all sections at once.
                RaisePropertyChanged("SelectedMasterCalendarSlot", "DisplayTime", "AppointmentTypes", "CanHandleHighRisk", "CanBeBookedOnline", "MorningSlotTimes", "AfterNoonSlotTimes", "IsMorningSlotsAvailable", "IsAfterNoonSlotsAvailable", "SelectedLanguages", "IsSelectAllMorningSlotTimesToBeBlocked", "IsSelectAllMorningSlotTimesToOpenAccess", "IsSelectAllAfterNoonSlotTimesToBeBlocked", "IsSelectAllAfterNoonSlotTimesToOpenAccess", "IsOverbookingSlot")

            Else
                ' When the page is dirty, the selection is not changed yet.
                ' OnSaveTimeSlotConfirmation either applies this stored target or reverts the
                ' view.
                m_TempSelectedMasterCalendarSlot = value
                ShowMessageBox("Do you want to save the modified slot details before continuing?", "Save Calendar Slot?", MessageBoxButton.YesNoCancel, MessageBoxImage.Question, AddressOf OnSaveTimeSlotConfirmation, True)
            End If

        End Set
    End Property

    Public ReadOnly Property AppointmentTypes As List(Of AppointmentType)
        Get
            Return m_AppointmentTypes
        End Get
    End Property

    Public ReadOnly Property DisplayTime As String
        Get
            Return m_DisplayTime
        End Get
    End Property


    Public Property IsSelectAllMorningSlotTimesToOpenAccess As Boolean
        Get
            Return m_IsSelectAllMorningSlotTimesToOpenAccess
        End Get
        Set(value As Boolean)
            m_IsSelectAllMorningSlotTimesToOpenAccess = value
            ' The value is pushed to each morning item. ToList takes a snapshot so ForEach can run
            ' over the ObservableCollection.
            m_MorningSlotTimes.ToList().ForEach(Sub(_ST) _ST.IsOpenAccess = value)
            RaisePropertyChanged("IsSelectAllMorningSlotTimesToOpenAccess")
        End Set
    End Property

    Public Property IsSelectAllMorningSlotTimesToBeBlocked As Boolean
        Get
            Return m_IsSelectAllMorningSlotTimesToBeBlocked
        End Get
        Set(value As Boolean)
            m_IsSelectAllMorningSlotTimesToBeBlocked = value
            m_MorningSlotTimes.ToList().ForEach(Sub(_ST) _ST.IsBlocked = value)
            RaisePropertyChanged("IsSelectAllMorningSlotTimesToBeBlocked")
        End Set
    End Property

    Public Property IsSelectAllAfterNoonSlotTimesToOpenAccess As Boolean
        Get
            Return m_IsSelectAllAfterNoonSlotTimesToOpenAccess
        End Get
        Set(value As Boolean)
            m_IsSelectAllAfterNoonSlotTimesToOpenAccess = value
            m_AfterNoonSlotTimes.ToList().ForEach(Sub(_ST) _ST.IsOpenAccess = value)
            RaisePropertyChanged("IsSelectAllAfterNoonSlotTimesToOpenAccess")
        End Set
    End Property

    Public Property IsSelectAllAfterNoonSlotTimesToBeBlocked As Boolean
        Get
            Return m_IsSelectAllAfterNoonSlotTimesToBeBlocked
        End Get
        Set(value As Boolean)
            m_IsSelectAllAfterNoonSlotTimesToBeBlocked = value
            m_AfterNoonSlotTimes.ToList().ForEach(Sub(_ST) _ST.IsBlocked = value)
            RaisePropertyChanged("IsSelectAllAfterNoonSlotTimesToBeBlocked")
        End Set
    End Property

    Public Property CanHandleHighRisk As Boolean
        Get
            Return m_SelectedMasterCalendarSlot.MasterCalendarSlot.CanHandleHighRisk
        End Get
        Set(value As Boolean)
            m_SelectedMasterCalendarSlot.MasterCalendarSlot.CanHandleHighRisk = value
            ' The high-risk flag runs no validator here. The summary is hidden and any conflict
            ' shows up on the next Validate.
            IsValidationErrorSummaryVisible = False
            PageIsDirty = True

            If ValidationErrors.Count = 0 Then
                IsValidationErrorSummaryVisible = False
            End If

            RaisePropertyChanged("CanHandleHighRisk")
        End Set
    End Property

    Public Property CanBeBookedOnline As Boolean
        Get
            Return m_SelectedMasterCalendarSlot.MasterCalendarSlot.CanBeBookedOnline
        End Get
        Set(value As Boolean)
            m_SelectedMasterCalendarSlot.MasterCalendarSlot.CanBeBookedOnline = value
            PageIsDirty = True

            ' Unlike the high-risk flag, the online flag is validated immediately. Turning it on
            ' reports any linked appointment type that is not available online.
            ValidateCanBeBookedOnline()

            If ValidationErrors.Count = 0 Then
                IsValidationErrorSummaryVisible = False
            End If

            RaisePropertyChanged("CanBeBookedOnline")
        End Set
    End Property

    Public Property Languages() As ObservableCollection(Of Object)
        Get
            Return m_Languages
        End Get
        Set(ByVal Value As ObservableCollection(Of Object))
            m_Languages = Value
            RaisePropertyChanged("Languages")
        End Set
    End Property

    Public Property SelectedLanguages() As ObservableCollection(Of Object)
        Get
            Return Me.m_SelectedLanguages
        End Get
        Set(ByVal Value As ObservableCollection(Of Object))
            m_SelectedLanguages = Value
            RaisePropertyChanged("SelectedLanguages")
        End Set
    End Property

    Public Property ShowPopup() As Boolean
        Get
            Return m_ShowPopup
        End Get
        Set(ByVal value As Boolean)
            m_ShowPopup = value
            RaisePropertyChanged("ShowPopup")
        End Set
    End Property

    Public ReadOnly Property MorningSlotTimes As ObservableCollection(Of EditableMasterCalendarSlotTime)
        Get
            Return m_MorningSlotTimes
        End Get
    End Property

    Public ReadOnly Property AfterNoonSlotTimes As ObservableCollection(Of EditableMasterCalendarSlotTime)
        Get
            Return m_AfterNoonSlotTimes
        End Get
    End Property

    Public ReadOnly Property IsMorningSlotsAvailable As Boolean
        Get
            ' Nothing or an empty list both count as not available. With Nothing, the morning
            ' section is hidden without touching the collection.
            Return m_MorningSlotTimes IsNot Nothing AndAlso m_MorningSlotTimes.Count() > 0
        End Get
    End Property

    Public ReadOnly Property IsAfterNoonSlotsAvailable As Boolean
        Get
            Return m_AfterNoonSlotTimes IsNot Nothing AndAlso m_AfterNoonSlotTimes.Count() > 0
        End Get
    End Property

    Public ReadOnly Property IsOverbookingSlot As Boolean
        Get
            ' Guarded against no selection, because the view may read this before a slot is
            ' chosen.
            Return m_SelectedMasterCalendarSlot IsNot Nothing AndAlso m_SelectedMasterCalendarSlot.MasterCalendarSlot.IsOverbooking
        End Get
    End Property

#End Region


#Region "Commands "

    Public ReadOnly Property UpdateSlotCommand As ICommand
        Get
            ' Each read creates a new RelayCommand that wraps OnSave.
            Return New RelayCommand(AddressOf OnSave)
        End Get
    End Property

    Public ReadOnly Property BPCancelCommand As ICommand
        Get
            Return New RelayCommand(AddressOf OnCancel)
        End Get
    End Property


#End Region

#Region "Protected Methods"

    Protected Overridable Sub OnSelectedLanguagesCollectionChanged(ByVal sender As Object, ByVal e As System.Collections.Specialized.NotifyCollectionChangedEventArgs)
        ' Only the SelectedLanguages errors are cleared. Errors from the other validators stay
        ' until the next full Validate.
        Me.ClearValidationErrors("SelectedLanguages")
        Select Case e.Action
            ' Add, Remove and Reset mark the page dirty. Other actions, such as Move and Replace,
            ' do not.
            Case Specialized.NotifyCollectionChangedAction.Add
                Me.PageIsDirty = True
            Case Specialized.NotifyCollectionChangedAction.Remove
                Me.PageIsDirty = True
            Case Specialized.NotifyCollectionChangedAction.Reset
                Me.PageIsDirty = True
        End Select

        If ValidationErrors.Count = 0 Then
            IsValidationErrorSummaryVisible = False
        End If

        Me.RaisePropertyChanged("SelectedLanguages")
    End Sub

#End Region


#Region " On Command Methods "

    Private Sub OnSave(NavigateTo As Object)
        ' A failed validation leaves the page dirty and shows the error summary. Nothing is
        ' stored.
        If Validate() Then
            Save()
        Else
            IsValidationErrorSummaryVisible = True
        End If
    End Sub

    Public Function Save() As Boolean Implements ISavable.Save
        'Save MasterCalendarSlotLanguage
        Dim _Languages As New List(Of MasterCalendarSlotLanguage)
        For Each i In SelectedLanguages

            Dim _Language As MasterCalendarSlotLanguage = Nothing
            ' A language the slot already had keeps its existing row ID. A newly added one gets a
            ' row with no ID set. Languages removed from the selection are simply left out of the
            ' new list.
            _Language = (From _Lang In m_SelectedMasterCalendarSlot.MasterCalendarSlot.Languages
                                    Where _Lang.lkLanguageSpokenID = CType(i, Lookup.LanguageSpoken).ID).FirstOrDefault()

            Dim _MCSLang As New MasterCalendarSlotLanguage

            If (_Language IsNot Nothing) Then
                With _MCSLang
                    .ID = _Language.ID
                    .lkLanguageSpokenID = CType(i, Lookup.LanguageSpoken).ID
                    .MasterCalendarSlotID = m_SelectedMasterCalendarSlot.MasterCalendarSlot.ID
                End With
            Else
                With _MCSLang
                    .lkLanguageSpokenID = CType(i, Lookup.LanguageSpoken).ID
                    .MasterCalendarSlotID = m_SelectedMasterCalendarSlot.MasterCalendarSlot.ID
                End With
            End If

            _Languages.Add(_MCSLang)

        Next
        m_SelectedMasterCalendarSlot.MasterCalendarSlot.Languages = _Languages

        ' When the store call fails, the method returns False. PageIsDirty stays True and the
        ' snapshot is left unchanged.
        If AddOrUpdateMasterCalendarSlot(m_SelectedMasterCalendarSlot.MasterCalendarSlot, Nothing) Then

            Dim originalMasterCalendarSlot = m_OriginalMasterCalendarSlots.SingleOrDefault(Function(_MCS) _MCS.ID = m_SelectedMasterCalendarSlot.ID)

            If (originalMasterCalendarSlot IsNot Nothing) Then
                ' The new snapshot takes the identity and linked records (ID, day, appointments
                ' and appointment types) from the old snapshot. It takes the edited values from
                ' the working copy.
                Dim copiedMasterCalendarSlot = New MasterCalendarSlot() With {.ID = originalMasterCalendarSlot.ID, .MasterCalendarDay = originalMasterCalendarSlot.MasterCalendarDay}

                copiedMasterCalendarSlot.MasterCalendarDayID = originalMasterCalendarSlot.MasterCalendarDayID
                copiedMasterCalendarSlot.Appointments = originalMasterCalendarSlot.Appointments
                copiedMasterCalendarSlot.AppointmentTypes = originalMasterCalendarSlot.AppointmentTypes
                copiedMasterCalendarSlot.StartTime = m_SelectedMasterCalendarSlot.MasterCalendarSlot.StartTime
                copiedMasterCalendarSlot.EndTime = m_SelectedMasterCalendarSlot.MasterCalendarSlot.EndTime
                copiedMasterCalendarSlot.AvailabilityBits = m_SelectedMasterCalendarSlot.MasterCalendarSlot.AvailabilityBits
                copiedMasterCalendarSlot.CanBeBookedOnline = m_SelectedMasterCalendarSlot.MasterCalendarSlot.CanBeBookedOnline
                copiedMasterCalendarSlot.CanHandleHighRisk = m_SelectedMasterCalendarSlot.MasterCalendarSlot.CanHandleHighRisk
                copiedMasterCalendarSlot.IsOverbooking = m_SelectedMasterCalendarSlot.MasterCalendarSlot.IsOverbooking
                copiedMasterCalendarSlot.Languages = m_SelectedMasterCalendarSlot.MasterCalendarSlot.Languages
                copiedMasterCalendarSlot.GenericStaffRoleID = m_SelectedMasterCalendarSlot.MasterCalendarSlot.GenericStaffRoleID
                copiedMasterCalendarSlot.WICStaffID = m_SelectedMasterCalendarSlot.MasterCalendarSlot.WICStaffID
                copiedMasterCalendarSlot.OpenAccessBits = m_SelectedMasterCalendarSlot.MasterCalendarSlot.OpenAccessBits

                ' The new snapshot goes to the end of the list. The snapshot list has no order of
                ' its own, and lookups always go by ID.
                m_OriginalMasterCalendarSlots.Remove(originalMasterCalendarSlot)
                m_OriginalMasterCalendarSlots.Add(copiedMasterCalendarSlot)
            End If

            PageIsDirty = False
            PostStatusMessage(m_SelectedMasterCalendarSlot.DisplayValue + " was saved successfully")

            ' The working copy is replaced with a copy of what was just stored. This rebuilds the
            ' quarter-hour items and language lists from the saved state and resets the select-all
            ' flags to False.
            m_SelectedMasterCalendarSlot = New MasterCalendarSlotListItem(m_SelectedMasterCalendarSlot.MasterCalendarSlot.CopyValues())
            OnSelectedMasterCalendarTimeSlotChanged(m_SelectedMasterCalendarSlot.MasterCalendarSlot)
            RaisePropertyChanged("SelectedMasterCalendarSlot", "DisplayTime", "AppointmentTypes", "CanHandleHighRisk", "CanBeBookedOnline", "MorningSlotTimes", "AfterNoonSlotTimes", "IsMorningSlotsAvailable", "IsAfterNoonSlotsAvailable", "SelectedLanguages", "IsSelectAllMorningSlotTimesToBeBlocked", "IsSelectAllMorningSlotTimesToOpenAccess", "IsSelectAllAfterNoonSlotTimesToBeBlocked", "IsSelectAllAfterNoonSlotTimesToOpenAccess", "IsOverbookingSlot")

            RaiseEvent EditMasterCalendarSlotDetailsSaveClicked()

            Return True
        End If

        Return False

    End Function

    Private Sub OnCancel(NavigateTo As Object)

        ' When the page is dirty, the user is asked to save first, and OnCancelConfirmation
        ' decides whether to close.
        If PageIsDirty Then
            ShowMessageBox(StringTable.GeneralCancelMessage, "Confirm Save", MessageBoxButton.YesNoCancel, MessageBoxImage.Exclamation, AddressOf OnCancelConfirmation, False)
        Else
            RaiseEvent EditMasterCalendarSlotDetailsCancelled()
        End If

    End Sub

#End Region

    Private Sub OnSelectedMasterCalendarTimeSlotChanged(TimeSlot As MasterCalendarSlot)

        ' These are written to the fields and not through the properties. The property setters
        ' would push the value onto every quarter-hour item and mark edits.
        m_IsSelectAllMorningSlotTimesToBeBlocked = False
        m_IsSelectAllMorningSlotTimesToOpenAccess = False
        m_IsSelectAllAfterNoonSlotTimesToBeBlocked = False
        m_IsSelectAllAfterNoonSlotTimesToOpenAccess = False

        ' Languages starts as every configured language. Each one the slot already uses is moved
        ' out of it and into the selected list, so the two lists never share an entry.
        Dim _Languages As ObservableCollection(Of Object) = New ObservableCollection(Of Object)(ConfigurationVM.LanguagesSpoken)
        Dim _SelectedLanguages As New ObservableCollection(Of Object)
        For Each i In TimeSlot.Languages
            Dim _LanguageID = i.lkLanguageSpokenID
            ' SingleOrDefault adds Nothing to the selected list when a slot language is not in the
            ' configured list.
            Dim _LanguageSelect As Lookup.LanguageSpoken = (From _LS In ConfigurationVM.LanguagesSpoken
                                                            Where _LS.ID = _LanguageID
                                                            Select _LS).SingleOrDefault()

            _SelectedLanguages.Add(_LanguageSelect)
            Dim _Language = _Languages.Where(Function(_LS) CType(_LS, Lookup.LanguageSpoken).ID = _LanguageID).FirstOrDefault()
            _Languages.Remove(_Language)
        Next

        Languages = New ObservableCollection(Of Object)(_Languages)
        m_SelectedLanguages = New ObservableCollection(Of Object)(_SelectedLanguages)

        ' The handler is attached only after the collection is filled, so loading a slot does not
        ' mark the page dirty. Each selection builds a new collection with its own handler.
        AddHandler m_SelectedLanguages.CollectionChanged, AddressOf OnSelectedLanguagesCollectionChanged

        Dim _Appointments As List(Of Tormevo.Model.Appointment) = TimeSlot.Appointments
        If _Appointments IsNot Nothing AndAlso _Appointments.Count() > 0 Then
            ' Appointments are sorted by start time. The per-quarter check below only asks whether
            ' any appointment covers a quarter-hour.
            _Appointments = (From _A In _Appointments Order By _A.ScheduledStartTime Select _A).ToList()
        End If

        m_AfterNoonSlotTimes = New ObservableCollection(Of EditableMasterCalendarSlotTime)
        m_MorningSlotTimes = New ObservableCollection(Of EditableMasterCalendarSlotTime)
        ' This is the slot's start measured in 15-minute steps from midnight. For example, 08:30
        ' gives 510 / 15 = 34, so bit i is looked up as index 34 + i. CType rounds to the nearest
        ' integer when the start is not a multiple of 15.
        Dim _Count As Integer = CType((TimeSlot.StartTime.TotalMinutes / 15), Integer)

        For i As Integer = 0 To TimeSlot.AvailabilityBits.Length - 1
            Dim _SlotValue = TimeSlot.AvailabilityBits(i)
            Dim _SlotTime As Tormevo.Model.TimeSlot = GetTimeSlotValueForAvailabilityOrOpenAccessBitIndex(i + _Count)

            ' A zero availability byte is treated as not blocked. Any other value is treated as
            ' blocked.
            Dim _TimeSlotNotBlocked = Object.Equals(_SlotValue, CByte(0))

            Dim _IsAppointment As Boolean = False
            Dim _IsOpenAccess As Boolean = False


            ' A quarter-hour is covered only when one appointment starts at or before it and ends
            ' at or after it. Covered quarter-hours get no editable item, so they cannot be
            ' blocked or opened here.
            If (_TimeSlotNotBlocked) Then
                ' slot is not blocked
                _IsAppointment = _Appointments IsNot Nothing AndAlso (From _A In _Appointments Where _A.ScheduledStartTime <= _SlotTime.StartTime AndAlso _A.ScheduledEndTime >= _SlotTime.EndTime).Any()
            End If

            ' The open-access bit is read only for blocked quarter-hours. A missing or empty
            ' OpenAccessBits array means not open access.
            If Not _IsAppointment AndAlso Not _TimeSlotNotBlocked Then
                _IsOpenAccess = (TimeSlot.OpenAccessBits IsNot Nothing _
                    AndAlso TimeSlot.OpenAccessBits.Length > 0 _
                    AndAlso Object.Equals(TimeSlot.OpenAccessBits(i), CByte(1)))
            End If

            If Not _IsAppointment Then
                Dim _ESlotTime = New EditableMasterCalendarSlotTime(_SlotTime, _IsOpenAccess, _TimeSlotNotBlocked)

                ' Every edit on an item comes back to OnMasterCalendarSlotTimeUpdated, which
                ' writes it into the selected slot's bit arrays.
                AddHandler _ESlotTime.IsUpdated, AddressOf OnMasterCalendarSlotTimeUpdated

                If _SlotTime.EndTime > m_NoonTimeSpanValue Then
                    m_AfterNoonSlotTimes.Add(_ESlotTime)
                Else
                    m_MorningSlotTimes.Add(_ESlotTime)
                End If
            End If
        Next

        ' The TimeSpan text is parsed as a time of day and shown as 12-hour clock times. For
        ' example, 08:30:00 and 13:00:00 become "08:30 AM to 01:00 PM".
        m_DisplayTime = Format(Date.Parse(TimeSlot.StartTime.ToString()), "hh:mm tt") & " to " & Format(Date.Parse(TimeSlot.EndTime.ToString()), "hh:mm tt")

        ' Only the clinic's appointment types that the slot links to by AppointmentTypeID are
        ' kept, each wrapped in a new AppointmentType item.
        m_AppointmentTypes = (From _AT In Tormevo.Model.Clinic.Current.AppointmentTypes
                            Where (From _MAT In TimeSlot.AppointmentTypes
                                    Where _MAT.AppointmentTypeID = _AT.ID
                                    Select _MAT).Any()
                            Select New AppointmentType(_AT)).ToList()


    End Sub

    Private Sub OnMasterCalendarSlotTimeUpdated(UpdateAction As MasterCalendarSlotUpdateAction, TimeValue As Model.TimeSlot)
        PageIsDirty = True

        Dim _TimeValue = TimeValue
        Dim _MasterCalendarSlot As MasterCalendarSlot = m_SelectedMasterCalendarSlot.MasterCalendarSlot
        ' This is the same seed as in OnSelectedMasterCalendarTimeSlotChanged. It lets bit index i
        ' be matched to a time span. For a 09:00 start, the seed is 540 / 15 = 36, and bit 1 is
        ' looked up as index 37.
        Dim _Seed As Integer = CType(_MasterCalendarSlot.StartTime.TotalMinutes / 15, Integer)

        Select Case UpdateAction

            Case MasterCalendarSlotUpdateAction.Blocked

                ' Blocking and unblocking are left to the slot's own methods for the span that was
                ' edited.
                _MasterCalendarSlot.MarkTimeSpanAsNotAvailable(_TimeValue.StartTime, _TimeValue.EndTime)

            Case MasterCalendarSlotUpdateAction.NormalSlot

                ' Returning to a normal slot clears every open-access bit whose quarter-hour lies
                ' entirely inside the edited span. Bits outside the span keep their value.
                For i As Integer = 0 To _MasterCalendarSlot.OpenAccessBits.Length - 1

                    Dim _NewTimeValue = GetTimeSlotValueForAvailabilityOrOpenAccessBitIndex(i + _Seed)

                    If _NewTimeValue.StartTime >= _TimeValue.StartTime AndAlso _NewTimeValue.EndTime <= _TimeValue.EndTime Then
                        _MasterCalendarSlot.OpenAccessBits(i) = 0
                    End If

                Next

            Case MasterCalendarSlotUpdateAction.OpenAccessSlot

                If _MasterCalendarSlot.OpenAccessBits IsNot Nothing AndAlso _MasterCalendarSlot.OpenAccessBits.Length > 0 Then

                    For i As Integer = 0 To _MasterCalendarSlot.OpenAccessBits.Length - 1

                        Dim _NewTimeValue = GetTimeSlotValueForAvailabilityOrOpenAccessBitIndex(i + _Seed)

                        If _NewTimeValue.StartTime >= _TimeValue.StartTime AndAlso _NewTimeValue.EndTime <= _TimeValue.EndTime Then
                            ' Open access is set only for quarter-hours that lie entirely within
                            ' the edited span.
                            _MasterCalendarSlot.OpenAccessBits(i) = 1
                        End If
                    Next
                Else
                    Dim _Bits As Byte()

                    ' When the slot has no open-access array, a new one is sized from the slot's
                    ' length. Every entry outside the edited span is then zeroed, so only the
                    ' edited quarter-hours keep their value from the helper.
                    _Bits = ConvertTimeSpanToOpenAccessBits(New TimeSpan((_MasterCalendarSlot.EndTime - _MasterCalendarSlot.StartTime).Ticks))

                    For i As Integer = 0 To _Bits.Length - 1

                        Dim _NewTimeValue = GetTimeSlotValueForAvailabilityOrOpenAccessBitIndex(i + _Seed)

                        If Not (_NewTimeValue.StartTime >= _TimeValue.StartTime AndAlso _NewTimeValue.EndTime <= _TimeValue.EndTime) Then
                            _Bits(i) = 0
                        End If
                    Next

                    _MasterCalendarSlot.OpenAccessBits = _Bits
                End If

            Case MasterCalendarSlotUpdateAction.UnBlocked
                _MasterCalendarSlot.MarkTimeSpanAsAvailable(_TimeValue.StartTime, _TimeValue.EndTime)
        End Select

        ' The slot is assigned back to the list item. The select-all checkboxes are then
        ' recomputed, so a single edit can check or uncheck them.
        m_SelectedMasterCalendarSlot.MasterCalendarSlot = _MasterCalendarSlot
        SetSelectAllOpenAccessAndBlockedOptions()
    End Sub

    Private Sub SetSelectAllOpenAccessAndBlockedOptions()

        Dim _R As Boolean

        ' Each select-all flag follows its list. It is True when every item has the state and
        ' cleared otherwise. For an empty list, All returns True, so the flag is set. When the
        ' list is Nothing, the flag is False.
        _R = If(m_MorningSlotTimes IsNot Nothing, m_MorningSlotTimes.All(Function(_S) _S.IsOpenAccess), False)
        If _R Then
            m_IsSelectAllMorningSlotTimesToOpenAccess = True
            RaisePropertyChanged("IsSelectAllMorningSlotTimesToOpenAccess")
        Else
            If m_MorningSlotTimes Is Nothing OrElse m_MorningSlotTimes.Count = 0 OrElse m_MorningSlotTimes.Any(Function(_S) _S.IsOpenAccess = False) Then
                m_IsSelectAllMorningSlotTimesToOpenAccess = False
                RaisePropertyChanged("IsSelectAllMorningSlotTimesToOpenAccess")
            End If
        End If

        _R = If(m_MorningSlotTimes IsNot Nothing, m_MorningSlotTimes.All(Function(_S) _S.IsBlocked), False)
        If _R Then
            m_IsSelectAllMorningSlotTimesToBeBlocked = True
            RaisePropertyChanged("IsSelectAllMorningSlotTimesToBeBlocked")
        Else
            If m_MorningSlotTimes Is Nothing OrElse m_MorningSlotTimes.Count = 0 OrElse m_MorningSlotTimes.Any(Function(_S) _S.IsBlocked = False) Then
                m_IsSelectAllMorningSlotTimesToBeBlocked = False
                RaisePropertyChanged("IsSelectAllMorningSlotTimesToBeBlocked")
            End If
        End If

        _R = If(m_AfterNoonSlotTimes IsNot Nothing, m_AfterNoonSlotTimes.All(Function(_S) _S.IsOpenAccess), False)
        If _R Then
            m_IsSelectAllAfterNoonSlotTimesToOpenAccess = True
            RaisePropertyChanged("IsSelectAllAfterNoonSlotTimesToOpenAccess")
        Else
            If m_AfterNoonSlotTimes Is Nothing OrElse m_AfterNoonSlotTimes.Count = 0 OrElse m_AfterNoonSlotTimes.Any(Function(_S) _S.IsOpenAccess = False) Then
                m_IsSelectAllAfterNoonSlotTimesToOpenAccess = False
                RaisePropertyChanged("IsSelectAllAfterNoonSlotTimesToOpenAccess")
            End If
        End If

        _R = If(m_AfterNoonSlotTimes IsNot Nothing, m_AfterNoonSlotTimes.All(Function(_S) _S.IsBlocked), False)
        If _R Then
            m_IsSelectAllAfterNoonSlotTimesToBeBlocked = True
            RaisePropertyChanged("IsSelectAllAfterNoonSlotTimesToBeBlocked")
        Else
            If m_AfterNoonSlotTimes Is Nothing OrElse m_AfterNoonSlotTimes.Count = 0 OrElse m_AfterNoonSlotTimes.Any(Function(_S) _S.IsBlocked = False) Then
                m_IsSelectAllAfterNoonSlotTimesToBeBlocked = False
                RaisePropertyChanged("IsSelectAllAfterNoonSlotTimesToBeBlocked")
            End If
        End If
    End Sub

    ''' <summary>
    ''' Handles the prompt raised when the selection changes while the page is dirty.
    ''' m_TempSelectedMasterCalendarSlot holds the requested target.
    ''' </summary>
    Private Sub OnSaveTimeSlotConfirmation(param As MessageBoxButtonPressedEventArgs)

        Select Case param.Result

            ' Validation runs before the save. If the store call fails, the page stays dirty, and
            ' the selection is not switched.
            Case MessageBoxResult.Yes
                If Validate() AndAlso Save() Then
                    ' Save has already replaced the snapshot. It is replaced again here with a
                    ' copy of the stored slot, so a later switch back opens the saved state.
                    Dim originalMasterCalendarSlot = m_OriginalMasterCalendarSlots.Single(Function(_S) _S.ID = m_SelectedMasterCalendarSlot.MasterCalendarSlot.ID)
                    m_OriginalMasterCalendarSlots.Remove(originalMasterCalendarSlot)
                    m_OriginalMasterCalendarSlots.Add(m_SelectedMasterCalendarSlot.MasterCalendarSlot.CopyValues())
                    ' Save cleared PageIsDirty, so this assignment takes the clean branch of the
                    ' setter and opens the requested slot.
                    SelectedMasterCalendarSlot = m_TempSelectedMasterCalendarSlot
                    m_TempSelectedMasterCalendarSlot = Nothing
                Else
                    ' The selection is re-announced unchanged, so the view's selector returns to
                    ' the slot still being edited.
                    RaisePropertyChanged("SelectedMasterCalendarSlot")
                End If

            Case MessageBoxResult.No
                ' Edits are dropped by clearing the dirty flag before the selection is assigned.
                ' The setter then loads the new slot from its snapshot.
                PageIsDirty = False
                ClearAllValidationErrors()
                IsValidationErrorSummaryVisible = False
                SelectedMasterCalendarSlot = m_TempSelectedMasterCalendarSlot

            Case MessageBoxResult.Cancel
                RaisePropertyChanged("SelectedMasterCalendarSlot")
        End Select
    End Sub

    Private Sub OnCancelConfirmation(Param As MessageBoxButtonPressedEventArgs)
        Select Case Param.Result
            Case MessageBoxResult.Yes
                ' When validation fails, the editor stays open and shows the error summary. Once
                ' validation passes, the slot is saved and the editor asks to close.
                If Validate() Then
                    Save()
                    RaiseEvent EditMasterCalendarSlotDetailsCancelled()
                Else
                    IsValidationErrorSummaryVisible = True
                End If
            Case MessageBoxResult.No
                ' Discarding closes without storing anything. The snapshots still hold the last
                ' saved state.
                PageIsDirty = False
                ClearAllValidationErrors()
                IsValidationErrorSummaryVisible = False
                RaiseEvent EditMasterCalendarSlotDetailsCancelled()
            ' Choosing Cancel leaves the editor open with its edits.
            Case MessageBoxResult.Cancel

        End Select
    End Sub
#Region "ISavable"

    Private Function Validate() As Boolean Implements ISavable.Validate

        ' All three validators always run, because each result is counted rather than
        ' short-circuited. The summary can therefore list every problem at once.
        Me.ClearAllValidationErrors()

        Dim _ErrorCount As Integer = 0
        _ErrorCount += If(Me.ValidateSelectedLanguages() = False, 1, 0)
        _ErrorCount += If(Me.ValidateCanBeBookedOnline() = False, 1, 0)
        _ErrorCount += If(Me.ValidateCanBeHandleHighRisk() = False, 1, 0)

        If (_ErrorCount > 0) Then

            Me.IsValidationErrorSummaryVisible = True
            Return False

        Else

            Me.IsValidationErrorSummaryVisible = False
            Return True

        End If

    End Function

    Private Function ValidateSelectedLanguages() As Boolean
        ' At least one language must be selected.
        If SelectedLanguages Is Nothing OrElse SelectedLanguages.Count = 0 Then
            Me.AddValidationError("SelectedLanguages", StringTable.Appointment.Templates.AppointmentSlotTemplate.ValidationErrorMessages.LanguageRequired, MessageType.Erratum)
            Me.RaisePropertyChanged("SelectedLanguages")
            Return False
        Else
            Dim _Appointments As List(Of Tormevo.Model.Appointment) = m_SelectedMasterCalendarSlot.MasterCalendarSlot.Appointments
            If _Appointments IsNot Nothing AndAlso _Appointments.Count() > 0 Then
                ' Each distinct language used by an existing appointment must stay selected. For
                ' example, if appointments use languages 1 and 3 and only 1 is selected, the
                ' message names language 3.
                Dim _LanguageIDs As List(Of Integer) = (From _A In _Appointments
                                                        Select _A.LanguageSpokenID).Distinct().ToList()

                Dim _LSNames As New StringBuilder
                Dim _IsLanguageConflict As Boolean = False

                For Each _LID In _LanguageIDs
                    If Not SelectedLanguages.Any(Function(_SL) CType(_SL, Tormevo.Clinic.ViewModel.Lookup.LanguageSpoken).ID = _LID) Then
                        _IsLanguageConflict = True
                        ' Single throws if an appointment's language ID is missing from the
                        ' configured list or appears there more than once.
                        _LSNames.Append(
                            (From _I In ConfigurationVM.LanguagesSpoken
                             Where _I.ID = _LID).Single().Name & ", "
                        )
                    End If
                Next

                If (_IsLanguageConflict) Then
                    ' RemoveLast is applied with the separator before the collected names go into
                    ' the message.
                    Dim _Message As String = _LSNames.ToString().RemoveLast(", ")
                    Me.AddValidationError("SelectedLanguages", String.Format(StringTable.Appointment.Scheduling.EditMasterCalendarSlotDetails.ValidationErrorMessages.LanguageConflict, _Message),
                                                MessageType.Erratum)
                    Me.RaisePropertyChanged("SelectedLanguages")

                    Return False
                End If
            End If

            Return True

        End If
    End Function

    Private Function ValidateCanBeBookedOnline() As Boolean

        ' Only this validator's own errors are cleared, because the CanBeBookedOnline setter calls
        ' it on its own.
        Me.ClearValidationErrors("CanBeBookedOnline")

        If (Me.CanBeBookedOnline) Then

            Dim _AppTypes As New StringBuilder
            Dim _IsAppTypeConflict As Boolean = False

            ' An online slot may link only appointment types that are available online. Each type
            ' that is not available online is named in the error.
            For Each TypeBinding In m_SelectedMasterCalendarSlot.MasterCalendarSlot.AppointmentTypes

                If Not TypeBinding.AppointmentType.IsAvailableOnline Then
                    _AppTypes.Append(TypeBinding.AppointmentType.Name + ", ")
                    _IsAppTypeConflict = True
                End If

            Next

            If (_IsAppTypeConflict) Then
                Dim _Message As String = _AppTypes.ToString().RemoveLast(", ")
                Me.AddValidationError("CanBeBookedOnline", String.Format(StringTable.Appointment.Templates.AppointmentSlotTemplate.ValidationErrorMessages.OnlineAppointmentFail, _Message),
                                            MessageType.Erratum)
                Me.RaisePropertyChanged("CanBeBookedOnline")
                ' The summary is shown here and not left to Validate, because the setter path has
                ' no other step that shows it.
                Me.IsValidationErrorSummaryVisible = True

                Return False
            End If

        Else
        End If

        Return True
    End Function

    Private Function ValidateCanBeHandleHighRisk() As Boolean
        Me.ClearValidationErrors("CanHandleHighRisk")

        ' Turning high risk off is refused while any existing appointment on the slot is
        ' high-risk. With no appointments, it is always allowed.
        If Not Me.CanHandleHighRisk Then

            Dim _Appointments As List(Of Tormevo.Model.Appointment) = m_SelectedMasterCalendarSlot.MasterCalendarSlot.Appointments
            If _Appointments IsNot Nothing AndAlso _Appointments.Count() > 0 Then

                Dim _IsHighRiskAppointment As Boolean = (From _A In _Appointments Where _A.IsHighRisk).Any()

                If _IsHighRiskAppointment Then
                    Me.AddValidationError("CanHandleHighRisk", StringTable.Appointment.Scheduling.EditMasterCalendarSlotDetails.ValidationErrorMessages.CanHandleHighRiskConflictWithExistingAppointments, MessageType.Erratum)
                    Me.RaisePropertyChanged("CanHandleHighRisk")

                    Return False
                End If

            End If

        End If

        Return True
    End Function

#End Region
End Class
