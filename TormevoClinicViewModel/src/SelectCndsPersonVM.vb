' View model behind a popup that finds a CNDS person record and links it to the current
' Individual, or creates a new CNDS record from that individual. A search runs either by a typed
' CNDSID, checked against a pattern, or by the individual's own data, and fills
' CndsPersonSearchResults for the view. Selecting or creating first asks for confirmation, and the
' message box callbacks do the real work. Linking first checks for a differing participant ID, an
' ID owned by another individual, and duplicate links before it offers a merge. Results leave
' through the event aggregator as SelectCndsButtonClicked or CreateCndsButtonClicked, and the
' popup is closed by setting ShowCndsPopup to False, so CurrentIndividual must be set before any
' command runs.
Imports System.Collections.ObjectModel
Imports Tormevo.Model
Imports System.Windows.Input
Imports Microsoft.Practices.Composite.Presentation.Events
Imports Tormevo.Clinic.ViewModel.Events

Public Class SelectCndsPersonVM
    Inherits ViewModelBase

#Region "Variables"
    Private m_CndsPersonSearchResults As ObservableCollection(Of CndsPerson)

    Private m_IsCreateCndsVisible As Boolean
    Private m_IsCancelVisible As Boolean
    Private m_IsCndsResultsPopupResultValid As Boolean


    Private m_ShowCndsPopup As Boolean

    Private m_SelectedCndsPerson As CndsPerson

    Private m_Individual As Individual

    Private m_CNDSID As String

    Private m_SearchByCNDSID As Boolean

    ''' <summary>
    ''' Anchored pattern of exactly nine digits then one letter: "123456789A" matches, while
    ''' "12345678A" and "123456789AB" fail.
    ''' </summary>
    Private m_CndsIdFormat As String = "^\d{9}[A-Za-z]{1}$"

    Friend OriginalFirstName As String

#End Region

#Region "Properties"

    Public Property CndsPersonSearchResults As ObservableCollection(Of CndsPerson)
        Get
            Return m_CndsPersonSearchResults
        End Get
        Set(value As ObservableCollection(Of CndsPerson))
            m_CndsPersonSearchResults = value
            RaisePropertyChanged("CndsPersonSearchResults")
        End Set
    End Property

    Public Property IsCreateCndsVisible As Boolean
        Get
            Return m_IsCreateCndsVisible
        End Get
        Set(value As Boolean)
            m_IsCreateCndsVisible = value
            RaisePropertyChanged("IsCreateCndsVisible")
        End Set
    End Property

    Public Property IsCancelVisible As Boolean
        Get
            Return m_IsCancelVisible
        End Get
        Set(value As Boolean)
            m_IsCancelVisible = value
            RaisePropertyChanged("IsCancelVisible")
        End Set
    End Property

    Public Property ShowCndsPopup As Boolean
        Get
            Return m_ShowCndsPopup
        End Get
        Set(value As Boolean)
            m_ShowCndsPopup = value
            RaisePropertyChanged("ShowCndsPopup")
        End Set
    End Property

    ''' <summary>
    ''' Unlike the other properties, the setter raises no PropertyChanged, so setting it from code
    ''' does not refresh bindings; SelectCndsPerson and OnContinueWithMerging read it.
    ''' </summary>
    Public Property SelectedCndsPerson As CndsPerson
        Get
            Return m_SelectedCndsPerson
        End Get
        Set(value As CndsPerson)
            m_SelectedCndsPerson = value
        End Set
    End Property

    Public Property IsCndsResultsPopupResultValid As Boolean
        Get
            Return m_IsCndsResultsPopupResultValid
        End Get
        Set(value As Boolean)
            m_IsCndsResultsPopupResultValid = value
            RaisePropertyChanged("IsCndsResultsPopupResultValid")
        End Set
    End Property

    Public Property CurrentIndividual As Individual
        Get
            Return m_Individual
        End Get
        Set(value As Individual)
            m_Individual = value
            RaisePropertyChanged("CurrentIndividual")
        End Set
    End Property

    Public ReadOnly Property IsSSNVisible As Boolean
        Get
            ' Read from the global configuration on every get, with no change notification of its
            ' own.
            Return SystemConfiguration.Current.IsSSNVisible
        End Get
    End Property
    ''' <summary>
    ''' CNDSID for Search
    ''' </summary>
    Public Property CNDSID As String
        Get
            Return m_CNDSID
        End Get
        Set(value As String)
            m_CNDSID = value
            ' Validation runs on every change so errors track typing, but it only adds errors
            ' while SearchByCNDSID is True.
            ValidateCNDSID()
            RaisePropertyChanged("CNDSID")
        End Set
    End Property

    Public Property SearchByCNDSID As Boolean
        Get
            Return m_SearchByCNDSID
        End Get
        Set(value As Boolean)
            m_SearchByCNDSID = value
            ' Turning ID search off re-validates, which clears old errors and adds none because
            ' SearchByCNDSID is now False; turning it on waits for the next CNDSID change or
            ' search.
            If value = False Then
                ValidateCNDSID()
            End If
            RaisePropertyChanged("SearchByCNDSID")
        End Set
    End Property
#End Region

    Public Sub New()
        Initialize()
    End Sub

    Private Sub Initialize()
    End Sub


#Region "Commands"

    ''' <summary>
    ''' Each read builds a new RelayCommand around the handler, so no command state is kept between
    ''' reads.
    ''' </summary>
    Public ReadOnly Property BPCancelCommand() As ICommand
        Get
            Return New RelayCommand(AddressOf OnCancel)
        End Get
    End Property

    Public ReadOnly Property SelectCommand() As ICommand
        Get
            Return New RelayCommand(AddressOf OnPersonSelect)
        End Get
    End Property

    Public ReadOnly Property CndsCreateCommand() As ICommand
        Get
            Return New RelayCommand(AddressOf OnCndsCreate)
        End Get
    End Property

    Public ReadOnly Property SearchCommand() As ICommand
        Get
            Return New RelayCommand(AddressOf OnSearchCNDS)
        End Get
    End Property

    Public ReadOnly Property ClearCommand() As ICommand
        Get
            Return New RelayCommand(AddressOf OnClearCriteria)
        End Get
    End Property

#End Region

#Region "Methods"
    Private Sub OnCancel(ByVal param As Object)
        ShowCndsPopup = False
    End Sub

    Private Sub OnPersonSelect(ByVal param As Object)
        ' The link logic runs only in the callback SelectCndsPerson(e), after the user answers
        ' this prompt.
        ShowMessageBox(StringTable.Family.InformationMessages.SelectCndsPerson,
                       "Link CNDS Person?",
                       MessageBoxButton.OkCancel,
                       MessageBoxImage.Information,
                       AddressOf SelectCndsPerson,
                       True)
    End Sub


    Private Sub DoNavigate(ByVal NavigateTo As Object)
        DoNavigation(Nothing)
    End Sub

    ''' <summary>
    ''' Publishes NavigationManagerNavigateBackEvent with no payload, ignoring args; DoNavigate
    ''' simply forwards Nothing here.
    ''' </summary>
    Private Sub DoNavigation(ByVal args As MessageBoxButtonPressedEventArgs)
        EventAggregatorservice.EventService.GetEvent(Of NavigationManagerNavigateBackEvent).Publish(Nothing)
    End Sub

    Private Sub OnCndsCreate(ByVal param As Object)
        ShowMessageBox(StringTable.Family.InformationMessages.CreatePersonInCnds, "Create Person In CNDS?", MessageBoxButton.OkCancel, MessageBoxImage.Information, AddressOf CreateCndsPerson, True)
    End Sub

    ''' <summary>
    ''' Message box callback in which only Ok proceeds. When ValidateIndividual fails, it has
    ''' already shown the error summary, so this just returns. The popup closes only after a
    ''' successful create; on failure it stays open behind the error box.
    ''' </summary>
    Private Sub CreateCndsPerson(e As MessageBoxButtonPressedEventArgs)
        If e.Result = MessageBoxResult.Ok Then
            If ValidateIndividual() Then
                Dim response As CreateCndsPersonResponse = CurrentIndividual.CreatePersonInCnds

                If response.IsSuccess Then
                    ' Stamps the local individual ID on the created person before publishing, so
                    ' subscribers can tie it back to CurrentIndividual.
                    response.CreatedPerson.IndividualId = CurrentIndividual.ID
                    EventAggregatorservice.EventService.GetEvent(Of CreateCndsButtonClicked).Publish(response.CreatedPerson)
                    ShowCndsPopup = False
                Else
                    ShowMessageBox(response.Message, "Error while creating person in CNDS", MessageBoxButton.OK, MessageBoxImage.Error, Nothing, False)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Decision tree for linking. An equal participant ID links at once, an ID owned by someone
    ''' else is refused, and duplicate links only warn. When the existing ID is well formed, the
    ''' user may merge before linking; otherwise the link happens without a merge.
    ''' </summary>
    Private Sub SelectCndsPerson(ByVal e As MessageBoxButtonPressedEventArgs)
        If e.Result = MessageBoxResult.Ok AndAlso SelectedCndsPerson IsNot Nothing Then
            ' The stored participant ID is compared case-insensitively with the selected one.
            Dim participantIDForExistingPerson As String = Family.GetIndividualParticipantIDByID(CurrentIndividual.ID)

            ' Compare both CNDS ID before merging
            If String.Compare(participantIDForExistingPerson, SelectedCndsPerson.ParticipantId, True) <> 0 Then
                ' Check whether CNDSID entered/selected for linking is being used by another person.
                Dim iPersonId As Integer
                ' Looks up which individual already holds the selected participant ID; 0 means
                ' nobody does.
                iPersonId = Individual.GetIDByParticipantID(SelectedCndsPerson.ParticipantId)

                ' The check passes when nobody holds the ID or the holder is this individual. If
                ' the current ID is 42 and the lookup returns 57, the duplicate message shows and
                ' nothing is linked.
                If iPersonId <> 0 Then
                    If iPersonId <> CurrentIndividual.ID Then
                        ShowMessageBox(StringTable.Participant.Cnds.MergeFunction.DuplicateCndsId, "Duplicate Cnds Id", MessageBoxButton.OK, MessageBoxImage.Information, Nothing, False)
                        Exit Sub
                    End If
                End If

                ' Check whether existing person has an o-demand or linked presence
                Dim ObjDupLinks As List(Of DuplicateIndividualLink) = DuplicateIndividualLink.GetDuplicateIndividualLinksByIndividualID(CurrentIndividual.ID, False)
                ' The True flag makes this a count of links that carry a CNDS ID, unlike the list
                ' fetched above with False.
                Dim iCount As Integer = DuplicateIndividualLink.GetDuplicateIndividualLinksWithCndsIdCountByIndividualID(CurrentIndividual.ID, True)
                ' The Integer count converts to Boolean, so any nonzero count takes this branch.
                If ObjDupLinks.Count Then
                    ' DuplicateLink has o-demand presence
                    If System.Text.RegularExpressions.Regex.IsMatch(participantIDForExistingPerson, EditWoman.CndsIdFormat) Then
                        ' Both warnings route to OnCloseSelectCndsPersonPopup, where Cancel closes
                        ' the popup and Continue leaves it open without linking.
                        ShowMessageBox(StringTable.Participant.Cnds.MergeFunction.DuplicateIndividual, "Secondary Participant", MessageBoxButton.ContinueCancel,
                                       MessageBoxImage.Information, AddressOf OnCloseSelectCndsPersonPopup, False)
                    Else
                        ShowMessageBox(StringTable.Participant.Cnds.MergeFunction.DuplicateIndividualHasNoCndsId, "Secondary Participant", MessageBoxButton.ContinueCancel,
                                       MessageBoxImage.Information, AddressOf OnCloseSelectCndsPersonPopup, False)
                    End If
                Else
                    ' Integer And Boolean is bitwise here, with True as -1. If iCount is 2 and the
                    ' pattern fails, this is 2 And -1 = 2, which is True. If the pattern matches,
                    ' it is 2 And 0 = 0, which is False.
                    If iCount And Not System.Text.RegularExpressions.Regex.IsMatch(participantIDForExistingPerson, EditWoman.CndsIdFormat) Then
                        ShowMessageBox(StringTable.Participant.Cnds.MergeFunction.DuplicateIndividualHasCndsId, "Primary Participant", MessageBoxButton.ContinueCancel,
                                       MessageBoxImage.Information, AddressOf OnCloseSelectCndsPersonPopup, False)
                    Else
                        ' If the existing participant's CNDS ID has a valid format,
                        ' then show option to Merge or not to merge the two persons
                        If System.Text.RegularExpressions.Regex.IsMatch(participantIDForExistingPerson, EditWoman.CndsIdFormat) Then
                            ' Yes merges and then links, No links without merging, and Cancel does
                            ' nothing, all inside OnContinueWithMerging.
                            ShowMessageBox(StringTable.Participant.Cnds.MergeFunction.MergePerson, "Merge Person", MessageBoxButton.YesNoCancel, MessageBoxImage.Question, AddressOf OnContinueWithMerging, False)
                        Else
                            ' The existing ID is not well formed, so there is nothing to merge and
                            ' the link proceeds directly.
                            SelectCndsPerson()
                        End If
                    End If
                End If
            Else
                ' Both records already share the participant ID, so no duplicate or merge checks
                ' are needed.
                SelectCndsPerson()
            End If
        End If
    End Sub

    ''' <summary>
    ''' On Yes, the current participant is merged with the selected one and linking runs only if the
    ''' merge succeeds. A failure replaces the service message with MergeCannotOccur formatted with
    ''' both IDs and leaves the popup open. Cancel leaves the popup open.
    ''' </summary>
    Private Sub OnContinueWithMerging(e As MessageBoxButtonPressedEventArgs)
        If e.Result = MessageBoxResult.Yes Then
            Dim response As MergeCndsPersonResponse = Individual.MergePersonInCnds(CurrentIndividual.ParticipantID, SelectedCndsPerson.ParticipantId, CurrentIndividual.ID)
            If response.IsSuccess Then
                SelectCndsPerson()
            Else
                response.Message = String.Format(StringTable.Participant.Cnds.MergeFunction.MergeCannotOccur, CurrentIndividual.ParticipantID, SelectedCndsPerson.ParticipantId)
                ShowMessageBox(response.Message, "Merge Person", MessageBoxButton.OK, MessageBoxImage.Error, Nothing, False)
            End If
        ElseIf e.Result = MessageBoxResult.No Then
            ' Individual should not be processed with Merging
            SelectCndsPerson()
        Else
            Exit Sub
        End If
    End Sub

    ''' <summary>
    ''' Shared tail of every link path. It stamps IndividualId before publishing so subscribers see
    ''' which individual the person belongs to, then closes the popup.
    ''' </summary>
    Private Sub SelectCndsPerson()
        IsCndsResultsPopupResultValid = True
        SelectedCndsPerson.IndividualId = CurrentIndividual.ID
        EventAggregatorservice.EventService.GetEvent(Of SelectCndsButtonClicked).Publish(SelectedCndsPerson)
        ShowCndsPopup = False
    End Sub

    Private Sub OnSearchCNDS(ByVal param As Object)
        ' A fresh collection each time clears earlier results, even when the search below fails.
        CndsPersonSearchResults = New ObservableCollection(Of CndsPerson)
        If SearchByCNDSID Then
            ' An invalid ID leaves the results empty, and ValidateCNDSID has already shown the
            ' errors.
            If ValidateCNDSID() Then
                ' The ID lookup returns at most one person in CreatedPerson, so a success with
                ' Nothing gives an empty list.
                Dim response As CreateCndsPersonResponse = Individual.LookupPersonByCndsId(CNDSID)

                If response.IsSuccess Then
                    If response.CreatedPerson IsNot Nothing Then
                        CndsPersonSearchResults.Add(response.CreatedPerson)
                    End If
                Else
                    ShowErrorOnSearch(response.Message)
                End If
            End If
        Else
            ' Searching by the individual's own data replaces the collection with the service's
            ' list through the notifying setter.
            Dim response As SearchCndsPersonResponse = CurrentIndividual.SearchPersonInCnds
            If response.IsSuccess Then
                CndsPersonSearchResults = response.MatchingPersons
            Else
                ShowErrorOnSearch(response.Message)
            End If

        End If

        RaisePropertyChanged("CndsPersonSearchResults")
    End Sub

    Public Sub ShowErrorOnSearch(message As String)
        ShowMessageBox(message, "Error while searching in CNDS", MessageBoxButton.OK, MessageBoxImage.Error, Nothing, False)
    End Sub

    ''' <summary>
    ''' Switching ID search off before clearing CNDSID means the CNDSID setter's validation adds no
    ''' required-field error for the now-empty value.
    ''' </summary>
    Public Sub OnClearCriteria(ByVal param As Object)
        ClearAllValidationErrors()
        SearchByCNDSID = False
        CNDSID = Nothing
    End Sub

    ''' <summary>
    ''' Clears every validation error first, including any left by ValidateIndividual, then checks
    ''' only in ID-search mode. An empty value adds CndsIdRequired, and a value like "12345" adds
    ''' InvalidCndsId. Returns IsValid and shows the error summary when it is False.
    ''' </summary>
    Private Function ValidateCNDSID() As Boolean
        ClearAllValidationErrors()

        If SearchByCNDSID Then
            If String.IsNullOrEmpty(CNDSID) Then
                AddValidationError("CNDSID", StringTable.Family.ErrorMessages.CndsIdRequired, MessageType.Erratum)
            Else
                If Not System.Text.RegularExpressions.Regex.IsMatch(CNDSID, m_CndsIdFormat) Then
                    AddValidationError("CNDSID", StringTable.Family.ErrorMessages.InvalidCndsId, MessageType.Erratum)
                End If
            End If
        End If
        ' Raised after the error list changes so bindings on CNDSID refresh.
        RaisePropertyChanged("CNDSID")

        IsValidationErrorSummaryVisible = Not IsValid
        Return IsValid
    End Function

    ''' <summary>
    ''' Validate individual before creating it in CNDS
    ''' </summary>
    Private Function ValidateIndividual() As Boolean
        ClearAllValidationErrors()
        Dim isIndividualValid As Boolean = True
        If String.IsNullOrEmpty(CurrentIndividual.FirstName) Then
            AddValidationError("FirstName", String.Format(StringTable.GeneralRequiredFieldMessage, "FirstName"), MessageType.Erratum)
        End If

        If String.IsNullOrEmpty(CurrentIndividual.LastName) Then
            AddValidationError("LastName", String.Format(StringTable.GeneralRequiredFieldMessage, "LastName"), MessageType.Erratum)
        End If

        If CurrentIndividual.DateOfBirth = DateTime.MinValue Then
            AddValidationError("DateOfBirth", String.Format(StringTable.GeneralRequiredFieldMessage, "DateOfBirth"), MessageType.Erratum)
        End If

        If CurrentIndividual.IndividualRaces Is Nothing OrElse CurrentIndividual.IndividualRaces.Count = 0 Then
            AddValidationError("IndividualRaces", String.Format(StringTable.GeneralRequiredFieldMessage, "Race"), MessageType.Erratum)
        End If

        If CurrentIndividual.Family.LanguageRead Is Nothing Then
            AddValidationError("Family.LanguageRead", String.Format(StringTable.GeneralRequiredFieldMessage, "LanguageRead"), MessageType.Erratum)
        End If

        If CurrentIndividual.Ethnicity Is Nothing Then
            AddValidationError("Ethnicity", String.Format(StringTable.GeneralRequiredFieldMessage, "Ethnicity"), MessageType.Erratum)
        End If

        If ValidationErrors.Count > 0 Then
            ShowValidationErrorSummaryPopup = True
            Return False
        Else
            ShowValidationErrorSummaryPopup = False
            Return True
        End If
    End Function

    ''' <summary>
    ''' Only Cancel closes the popup; Continue leaves it open and links nothing.
    ''' </summary>
    Private Sub OnCloseSelectCndsPersonPopup(e As MessageBoxButtonPressedEventArgs)
        If e.Result = MessageBoxResult.Cancel Then
            ShowCndsPopup = False
        End If
    End Sub
#End Region

End Class
#Region "Events"

''' <summary>
''' Payload is the created CndsPerson with IndividualId already set by CreateCndsPerson.
''' </summary>
Public Class CreateCndsButtonClicked
    Inherits CompositePresentationEvent(Of CndsPerson)
End Class

''' <summary>
''' Payload is the selected CndsPerson with IndividualId set to CurrentIndividual.ID by the
''' parameterless SelectCndsPerson.
''' </summary>
Public Class SelectCndsButtonClicked
    Inherits CompositePresentationEvent(Of CndsPerson)
End Class
#End Region
