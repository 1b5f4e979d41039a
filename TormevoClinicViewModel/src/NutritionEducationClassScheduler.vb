' Finds nutrition education class slots for a family's topics and enrolls each topic's individuals
' in a chosen slot. NutritionEducationSchedule holds a map from topic to individuals. OnSearch
' queries class availability for all those topics and builds one
' NutritionEducationClassScheduleItem per topic, each wrapping its upcoming start times as
' NutritionEducationClassScheduleItemAvailableTime entries with the earliest preselected.
' OnSchedule depends on a prior successful search, because it looks up the chosen class in the
' results that search stored, then saves new or reactivated attendees and may queue a
' communication. Cancel either closes the popup or, once confirmed, runs the same scheduling path.
Imports System.Collections.Generic

Public Class NutritionEducationSchedule
    Inherits ViewModelBase

    Private m_NECSearchOptions As NutritionEducationClassSearch
    Private m_ShowPopup As Boolean
    Private m_Family As Model.Family
    ''' <summary>
    ''' Each key is a topic to schedule and its value is the individuals to enroll in that topic's
    ''' class; OnSchedule matches keys back by topic ID.
    ''' </summary>
    Private m_NutritionEducationTopicsForIndividuals As Dictionary(Of Model.NutritionEducationTopic, List(Of Model.Individual))
    ''' <summary>
    ''' Raw results of the last search, kept so OnSchedule can map a picked date and time back to a
    ''' class record and its attendees.
    ''' </summary>
    Private m_NutritionEducationClassResults As List(Of Model.NutritionEducationClass)
    ''' <summary>
    ''' One entry per topic key after a search with results, and Nothing after a search that found
    ''' none.
    ''' </summary>
    Private m_NutritionEducationClassScheduleItems As List(Of NutritionEducationClassScheduleItem)
    Public Event RefreshNutritionEducationContact()
    ''' <summary>
    ''' The three flags below together decide whether OnSchedule queues a communication; it is
    ''' queued only when all three allow it.
    ''' </summary>
    Private m_IsCommunication As Boolean = True
    Private m_IsCommunicationEnabled As Boolean = True
    Private m_IsConfidentiality As Boolean = False
#Region "Constructors"
    Public Sub New(ByVal NutritionEducationTopicsForIndividuals As Dictionary(Of Model.NutritionEducationTopic, List(Of Model.Individual)), ByVal Family As Model.Family)
        m_NutritionEducationTopicsForIndividuals = NutritionEducationTopicsForIndividuals
        m_Family = Family
        ' A preferred contact method of 4 only disables communication, while a confidential family
        ' both disables it and sets the confidentiality flag. The fields are set directly, so no
        ' change notification is raised during construction.
        If (m_Family.PreferredMethodOfContactID.HasValue AndAlso m_Family.PreferredMethodOfContactID.Value = 4) Then
            m_IsCommunicationEnabled = False
        Else
            If (m_Family.IsConfidentiality) Then
                m_IsCommunicationEnabled = False
                m_IsConfidentiality = True
            Else
                m_IsCommunicationEnabled = True
            End If

        End If

    End Sub
#End Region

#Region "Properties"
    Public Property IsConfidentiality As Boolean
        Get
            Return m_IsConfidentiality
        End Get
        Set(value As Boolean)
            m_IsConfidentiality = value
            RaisePropertyChanged("IsConfidentiality")
        End Set
    End Property

    Public Property IsCommunicationEnabled As Boolean
        Get
            Return m_IsCommunicationEnabled
        End Get
        Set(value As Boolean)
            m_IsCommunicationEnabled = value
            RaisePropertyChanged("IsCommunicationEnabled")
        End Set
    End Property

    Public Property IsCommunication As Boolean
        Get
            Return m_IsCommunication
        End Get
        Set(value As Boolean)
            m_IsCommunication = value
            RaisePropertyChanged("IsCommunication")
        End Set
    End Property

    ''' <summary>
    ''' Created lazily, so OnSearch can call Validate and PopulateCriteria even if the view never
    ''' assigned search options.
    ''' </summary>
    Public Property NECSearchOptions As NutritionEducationClassSearch
        Get
            If m_NECSearchOptions Is Nothing Then
                m_NECSearchOptions = New NutritionEducationClassSearch()
            End If
            Return m_NECSearchOptions
        End Get
        Set(ByVal value As NutritionEducationClassSearch)
            m_NECSearchOptions = value
            RaisePropertyChanged("NECSearchOptions")
        End Set
    End Property

    Public Property ShowPopup As Boolean
        Get
            Return m_ShowPopup
        End Get
        Set(ByVal value As Boolean)
            m_ShowPopup = value
            RaisePropertyChanged("ShowPopup")
        End Set
    End Property

    ''' <summary>
    ''' The list is replaced rather than changed in place, so OnSearch raises the change
    ''' notification itself after rebuilding it.
    ''' </summary>
    Public ReadOnly Property NutritionEducationClassScheduleItems As List(Of NutritionEducationClassScheduleItem)
        Get
            Return m_NutritionEducationClassScheduleItems
        End Get
    End Property

    Public ReadOnly Property LanguagesSpoken As IList(Of Lookup.LanguageSpoken)
        Get
            Return ConfigurationVM.LanguagesSpoken
        End Get
    End Property

#End Region

#Region "Commands"

    ''' <summary>
    ''' Each read returns a new RelayCommand bound to the handler; the commands keep no state of
    ''' their own.
    ''' </summary>
    Public ReadOnly Property SearchCommand As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(AddressOf OnSearch)
        End Get
    End Property

    Public ReadOnly Property ScheduleCommand As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(AddressOf OnSchedule)
        End Get
    End Property

    Public ReadOnly Property BPCancelCommand As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(AddressOf OnCancel)
        End Get
    End Property

#End Region

    ''' <summary>
    ''' Only the start and end dates are validated before searching; IsValid comes from the base
    ''' class and reflects those checks.
    ''' </summary>
    Private Sub OnSearch(ByVal Param As Object)
        NECSearchOptions.Validate("StartDate")
        NECSearchOptions.Validate("EndDate")
        If IsValid Then
            IsValidationErrorSummaryVisible = False
            NECSearchOptions.PopulateCriteria()
            ' The topic filter is rebuilt from the dictionary keys on every search, replacing
            ' whatever PopulateCriteria left there.
            NECSearchOptions.Criteria.EducationTopicIDs = New List(Of Integer)
            For Each keyPairValue As KeyValuePair(Of Model.NutritionEducationTopic, List(Of Model.Individual)) In m_NutritionEducationTopicsForIndividuals.ToList
                Dim NutritionEducationTopic As Model.NutritionEducationTopic = keyPairValue.Key
                NECSearchOptions.Criteria.EducationTopicIDs.Add(NutritionEducationTopic.ID)
            Next

            NECSearchOptions.Criteria.NotFetchClosedClass = True

            ' The stored results are overwritten on every valid search, including with Nothing,
            ' which is what OnSchedule later searches.
            m_NutritionEducationClassResults = Model.AppointmentModule.SearchNutritionEducationClassAvailability(ClinicMasterCalendarSearchEngine.ConvertToModelNutritionEducationClassSearchCriteria(NECSearchOptions.Criteria))
            If Not m_NutritionEducationClassResults Is Nothing AndAlso m_NutritionEducationClassResults.Count > 0 Then
                m_NutritionEducationClassScheduleItems = New List(Of NutritionEducationClassScheduleItem)
                For Each keyPairValue As KeyValuePair(Of Model.NutritionEducationTopic, List(Of Model.Individual)) In m_NutritionEducationTopicsForIndividuals.ToList
                    Dim NutritionEducationTopic As Model.NutritionEducationTopic = keyPairValue.Key
                    ' Each topic gets an item even when none of the results match it. In that case
                    ' its time list is empty and nothing gets preselected, so Validate later
                    ' reports a missing date.
                    Dim generateNutritionEducationClassResults = m_NutritionEducationClassResults.Where(Function(_I) _I.TopicID = NutritionEducationTopic.ID)
                    ' Start moments are built by adding the start time's ticks to the date's
                    ' ticks. A class stays offered until six minutes after it starts, so a 9:00
                    ' class is listed up to 9:06 and dropped after that. The times are ordered
                    ' earliest first.
                    Dim distinctDates = From _C In generateNutritionEducationClassResults
                                        Where Model.TormevoDateTime.Now < New DateTime(_C.ScheduledDate.Ticks + _C.ScheduledStartTime.Ticks).AddMinutes(6)
                                        Order By _C.ScheduledDate.Ticks + _C.ScheduledStartTime.Ticks
                                        Select New DateTime(_C.ScheduledDate.Ticks + _C.ScheduledStartTime.Ticks)
                    Dim availableTimes As List(Of DateTime) = distinctDates.ToList()
                    m_NutritionEducationClassScheduleItems.Add(New NutritionEducationClassScheduleItem(NutritionEducationTopic, availableTimes))
                Next
            Else
                ' Clearing the items makes OnSchedule find nothing to schedule until a search
                ' succeeds.
                PostStatusMessage("No Availability found")
                m_NutritionEducationClassScheduleItems = Nothing
            End If
            RaisePropertyChanged("NutritionEducationClassScheduleItems")
        Else
            IsValidationErrorSummaryVisible = True
        End If
    End Sub

    ''' <summary>
    ''' Clears earlier errors first, so the summary reflects only the current selection. A missing
    ''' selection stops the per-item check, and the started-class check stops at its first failure.
    ''' </summary>
    Private Sub Validate()
        ClearAllValidationErrors()
        IsValidationErrorSummaryVisible = False
        If Not m_NutritionEducationClassScheduleItems Is Nothing AndAlso m_NutritionEducationClassScheduleItems.Any(Function(_I) _I.SelectedAvailableDateTime Is Nothing) Then
            AddValidationError("GeneralValidation", StringTable.NutritionalEducation.ValidationErrorMessages.NutritionEducationClassScheduleDate, MessageType.Erratum)
            IsValidationErrorSummaryVisible = True
        End If

        If Not m_NutritionEducationClassScheduleItems Is Nothing Then
            If m_NutritionEducationClassScheduleItems.Any(Function(_I) _I.SelectedAvailableDateTime Is Nothing) Then
                AddValidationError("GeneralValidation", StringTable.NutritionalEducation.ValidationErrorMessages.NutritionEducationClassScheduleDate, MessageType.Erratum)
                IsValidationErrorSummaryVisible = True
            Else
                For Each NutritionEducationClassScheduleItem As NutritionEducationClassScheduleItem In m_NutritionEducationClassScheduleItems
                    Dim selectedAvailableDateTime = NutritionEducationClassScheduleItem.SelectedAvailableDateTime.AvailableDateTime
                    ' Uses the same six-minute grace as the search, because a slot listed earlier
                    ' may have started while the popup was open.
                    If Model.TormevoDateTime.Now > selectedAvailableDateTime.AddMinutes(6) Then
                        AddValidationError("GeneralValidation", StringTable.NutritionalEducation.ValidationErrorMessages.NutritionEducationClassStarted, MessageType.Erratum)
                        IsValidationErrorSummaryVisible = True
                        Exit For
                    End If
                Next
            End If
        End If
    End Sub

    ''' <summary>
    ''' Attendees are gathered across all topics and saved in one call, so either every collected
    ''' change is submitted or none is.
    ''' </summary>
    Private Sub OnSchedule(ByVal Param As Object)
        Validate()
        If IsValid Then
            Dim attendees As New List(Of Model.NutritionEducationClassAttendee)
            If Not m_NutritionEducationClassScheduleItems Is Nothing AndAlso m_NutritionEducationClassScheduleItems.Count > 0 Then
                For Each NutritionEducationClassScheduleItem As NutritionEducationClassScheduleItem In m_NutritionEducationClassScheduleItems
                    Dim nutritionEducationTopicID = NutritionEducationClassScheduleItem.NutritionEducationTopic.ID
                    ' Single throws unless exactly one key in the map has the topic ID.
                    Dim nutritionEducationTopicForIndividual = m_NutritionEducationTopicsForIndividuals.Single(Function(_I) _I.Key.ID = nutritionEducationTopicID)
                    Dim Individuals As List(Of Model.Individual) = nutritionEducationTopicForIndividual.Value
                    Dim selectedAvailableDateTime As DateTime = NutritionEducationClassScheduleItem.SelectedAvailableDateTime.AvailableDateTime
                    ' The class is found by topic, date and start time in the results. When
                    ' the topic has more than one class in that slot, the first is taken.
                    Dim selectedNutritionEducationClass = m_NutritionEducationClassResults.First(Function(_C) _C.TopicID = nutritionEducationTopicID AndAlso _C.ScheduledDate = selectedAvailableDateTime.Date AndAlso _C.ScheduledStartTime = selectedAvailableDateTime.TimeOfDay)
                    ' When the class has no attendee collection, its individuals are skipped and
                    ' nothing is added for that topic.
                    If Not selectedNutritionEducationClass.NutritionEducationClassAttendees Is Nothing Then
                        For Each Individual In Individuals
                            Dim individualForClass As Model.Individual = Individual
                            ' An individual already listed on the class is not added again. A new
                            ' attendee record is created only when no match is found.
                            Dim attendee As Model.NutritionEducationClassAttendee = selectedNutritionEducationClass.NutritionEducationClassAttendees.Where(Function(attdee) attdee.IndividualID = individualForClass.ID).FirstOrDefault()
                            If attendee Is Nothing Then
                                Dim attendeeClass As New Model.NutritionEducationClassAttendee
                                attendeeClass.Individual = individualForClass
                                attendeeClass.NutritionEducationClassID = selectedNutritionEducationClass.ID
                                attendeeClass.ctNutritionEducationStatusID = 1
                                attendeeClass.FamilyID = m_Family.ID
                                ' The date added is taken from TormevoDate.Today.
                                attendeeClass.DateAdded = Model.TormevoDate.Today
                                attendees.Add(attendeeClass)
                            Else
                                ' Only an existing attendee with status 5 is set back to status 1
                                ' and resubmitted. Any other existing status leaves the attendee
                                ' as it is.
                                If attendee.ctNutritionEducationStatusID = 5 Then
                                    attendee.ctNutritionEducationStatusID = 1
                                    attendees.Add(attendee)
                                End If
                            End If
                        Next
                    End If

                Next
            End If

            ' With nothing to save, no message is posted and the popup stays open.
            If attendees.Count > 0 Then
                Dim bSave As Boolean = Model.NutritionEducationClass.SaveOrUpdateNutritionEducationClassAttendee(attendees)
                If bSave = True Then
                    Dim bNutAdd As Boolean
                    ' Communication is queued only after a successful save, and a failed queue
                    ' attempt does not change the success message.
                    If m_IsCommunication And m_IsCommunicationEnabled And Not m_IsConfidentiality Then
                        bNutAdd = Model.CommunicationQueue.AddOrUpdateNutritionEducationToCommunicationQueue(attendees)
                    End If
                    PostStatusMessage(StringTable.Appointment.Scheduling.NutritionEducationClassSchedule.InformationMessages.ClassScheduleSuccess)
                    ' Closing the popup and raising RefreshNutritionEducationContact happen only
                    ' on a successful save, so a failed save keeps the selection for another try.
                    ShowPopup = False
                    RaiseEvent RefreshNutritionEducationContact()
                Else
                    PostStatusMessage(StringTable.Appointment.Scheduling.NutritionEducationClassSchedule.InformationMessages.ClassScheduleFail)
                End If

            End If
        End If
    End Sub

    ''' <summary>
    ''' A clean page skips the prompt by feeding a synthetic No result into the same confirmation
    ''' handler, which closes the popup.
    ''' </summary>
    Private Sub OnCancel(ByVal NavigateTo As Object)
        If PageIsDirty Then
            ShowMessageBox(StringTable.GeneralCancelMessage, "Confirm Save", MessageBoxButton.YesNoCancel, MessageBoxImage.Exclamation, AddressOf OnCancelConfirmation, False)
        Else
            Dim button As MessageBoxButtonPressedEventArgs = New MessageBoxButtonPressedEventArgs(MessageBoxResult.No)
            OnCancelConfirmation(button)
        End If
    End Sub

    ''' <summary>
    ''' Yes saves through OnSchedule and leaves the popup open if validation fails. No closes it
    ''' without saving, and Cancel does nothing.
    ''' </summary>
    Private Sub OnCancelConfirmation(ByVal Param As MessageBoxButtonPressedEventArgs)
        If Param.Result = MessageBoxResult.Yes Then
            OnSchedule(Nothing)
        ElseIf Param.Result = MessageBoxResult.No Then
            ShowPopup = False
        End If
    End Sub
End Class
''' <summary>
''' Pairs one topic with its selectable start times and the user's choice among them, which
''' OnSchedule reads.
''' </summary>
Public Class NutritionEducationClassScheduleItem
    Inherits ViewModelBase

    Private m_NutritionEducationTopic As Model.NutritionEducationTopic
    Private m_NutritionEducationTopicName As String
    Private m_AvailableDateTimesDisplay As List(Of NutritionEducationClassScheduleItemAvailableTime)
    Private m_SelectedAvailableDateTime As NutritionEducationClassScheduleItemAvailableTime

#Region "Constructors"
    ''' <summary>
    ''' IDs are assigned from 1 in list order, so the earliest time gets 1. The first entry is
    ''' preselected, and with no times the selection stays Nothing.
    ''' </summary>
    Public Sub New(ByVal NutritionEducationTopic As Model.NutritionEducationTopic, ByVal AvailableTimes As List(Of DateTime))
        m_NutritionEducationTopic = NutritionEducationTopic
        m_NutritionEducationTopicName = NutritionEducationTopic.Subject

        m_AvailableDateTimesDisplay = New List(Of NutritionEducationClassScheduleItemAvailableTime)

        If Not AvailableTimes Is Nothing AndAlso AvailableTimes.Count > 0 Then
            Dim counter As Integer = 1
            For Each availableTime In AvailableTimes
                Dim dateTimeItem As New NutritionEducationClassScheduleItemAvailableTime(availableTime)
                dateTimeItem.ID = counter
                m_AvailableDateTimesDisplay.Add(dateTimeItem)
                counter += 1
            Next
            m_SelectedAvailableDateTime = m_AvailableDateTimesDisplay(0)
        End If
    End Sub

#End Region

#Region "Properties"
    Public ReadOnly Property NutritionEducationTopic As Model.NutritionEducationTopic
        Get
            Return m_NutritionEducationTopic
        End Get
    End Property

    Public ReadOnly Property NutritionEducationTopicName As String
        Get
            Return m_NutritionEducationTopicName
        End Get
    End Property

    Public Property AvailableDateTimesDisplay As List(Of NutritionEducationClassScheduleItemAvailableTime)
        Get
            Return m_AvailableDateTimesDisplay
        End Get
        Set(value As List(Of NutritionEducationClassScheduleItemAvailableTime))
            m_AvailableDateTimesDisplay = value
            RaisePropertyChanged("AvailableDateTimesDisplay")
        End Set
    End Property

    Public Property SelectedAvailableDateTime As NutritionEducationClassScheduleItemAvailableTime
        Get
            Return m_SelectedAvailableDateTime
        End Get
        Set(value As NutritionEducationClassScheduleItemAvailableTime)
            m_SelectedAvailableDateTime = value
            RaisePropertyChanged("SelectedAvailableDateTime")
        End Set
    End Property
#End Region


End Class

''' <summary>
''' Wraps one class start moment with a display string fixed at construction.
''' </summary>
Public Class NutritionEducationClassScheduleItemAvailableTime
    Inherits ViewModelBase

    Private m_AvailableDateTime As DateTime
    Private m_AvailableDateTimeDisplay As String

#Region "Constructors"
    Public Sub New(ByVal AvailableDateTime As DateTime)
        m_AvailableDateTime = AvailableDateTime
        ' The "f" format gives the full date with a short time in the current culture. Because it
        ' is computed once, later culture changes do not affect it.
        m_AvailableDateTimeDisplay = AvailableDateTime.ToString("f")
    End Sub
#End Region


    ''' <summary>
    ''' Holds the position number assigned by NutritionEducationClassScheduleItem, starting at 1.
    ''' </summary>
    Public Property ID As Integer
#Region "Properties"

    Public ReadOnly Property AvailableDateTime As DateTime
        Get
            Return m_AvailableDateTime
        End Get
    End Property

    Public ReadOnly Property AvailableDateTimeDisplay As String
        Get
            Return m_AvailableDateTimeDisplay
        End Get
    End Property
#End Region

End Class
