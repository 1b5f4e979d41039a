' Drives a dialog that records the death of one or more family members. Construction wraps each
' living individual of a family in a selectable Participant, and the view binds to the selection,
' the deceased date and the two commands. Saving validates first. Then, for each selected member,
' it ends a certification or expires an open application, may notify EBT, records the death and
' moves the member to the family's deceased list. Afterwards it publishes update events, posts a
' status message and either shows an EBT response popup or raises PopupClosed, so the host hears
' of closing through that one event.
Imports System.ComponentModel


Public Class ReportingDeathInFamily
    Inherits ViewModelBase

    Public Sub New()
        ' Uses whatever family the navigation manager holds as current when the dialog is created.
        MyClass.New(ParticipantServicesNavigationManager.Current.CurrentFamily)
        Initialize()
    End Sub

    Public Sub New(Family As Model.Family)
        m_Family = Family
        ' The participant list is a snapshot taken here; later changes to LivingIndividuals do not
        ' add or remove entries.
        For Each I As Model.Individual In m_Family.LivingIndividuals
            Dim P As New Participant(I)
            m_ParticipantList.Add(P)
        Next
        Initialize()
    End Sub

#Region "Destructors"
#End Region

#Region "Friends"
#End Region

#Region "Delegates"
#End Region

#Region "Events"

    Public Event PopupClosed()

#End Region

#Region "Type Definitions"
#End Region

#Region "Constants"
#End Region

#Region "Properties"
#End Region

#Region "Variables"

    Private m_Family As Model.Family
    Private m_ParticipantList As New List(Of Participant)
    Private m_DeceasedDate As Nullable(Of Date)
    Private m_IsSelectAllFamilyMember As Boolean
    Private m_ShowPopup As Boolean
    Private m_AlternateMessage As String
    Private m_ResponseMessagePopup As EBTResponseMessagePopup

#End Region

#Region "Functions"

    Public Sub Initialize()
        HelpLink = Help.Reporting_Death_in_Family
    End Sub

#End Region

#Region "Subs"

#Region "Public Subs"
    Public Property ShowPopup() As Boolean
        Get
            Return m_ShowPopup
        End Get
        Set(ByVal value As Boolean)
            ' Closing means a change from True to False. Setting False when it is already False
            ' raises no PopupClosed, but PropertyChanged is still raised.
            Dim IsClosing = m_ShowPopup And Not value
            m_ShowPopup = value
            If IsClosing Then
                RaiseEvent PopupClosed()
            End If
            RaisePropertyChanged("ShowPopup")
        End Set
    End Property

    Public ReadOnly Property ParticipantList() As List(Of Participant)
        Get
            Return m_ParticipantList
        End Get
    End Property

    Public Property DeceasedDate As Nullable(Of Date)
        Get
            Return m_DeceasedDate
        End Get
        Set(ByVal value As Nullable(Of Date))
            m_DeceasedDate = value
            ' Errors for this field are cleared before revalidation so that a fixed date does not
            ' keep a stale message.
            ClearValidationErrors("DeceasedDate")
            ValidateDeceasedDate()
            RaisePropertyChanged("DeceasedDate")
        End Set
    End Property

    Public Property IsSelectAllFamilyMember() As Boolean
        Get
            Return m_IsSelectAllFamilyMember
        End Get
        Set(ByVal value As Boolean)
            m_IsSelectAllFamilyMember = value
            ' Pushes the new value to every participant, overwriting any selections made one by
            ' one.
            OnSelectAllFamilyMember(value)
            RaisePropertyChanged("IsSelectAllFamilyMember")
        End Set
    End Property

    Public ReadOnly Property AlternateMessage() As String
        Get
            Return m_AlternateMessage
        End Get
    End Property

    Public Property ResponseMessagePopup As EBTResponseMessagePopup
        Get
            Return m_ResponseMessagePopup
        End Get
        Set(value As EBTResponseMessagePopup)
            ' The reference check skips the notification when the same popup instance is assigned
            ' again.
            If m_ResponseMessagePopup IsNot value Then
                m_ResponseMessagePopup = value
                RaisePropertyChanged("ResponseMessagePopup")
            End If
        End Set
    End Property
#End Region

#Region "Private Subs"


    Private Sub ValidateDeceasedDate()
        ' The checks run in order and only the first failing one adds an error. A missing date, or
        ' one not after DateTime.MinValue, counts as absent.
        If m_DeceasedDate Is Nothing OrElse Not m_DeceasedDate.Value > DateTime.MinValue Then
            AddValidationError("DeceasedDate", StringTable.Family.ReportingDeathInFamily.ValidationErrorMessages.DeceasedDateRequired, MessageType.Erratum)
        ElseIf m_DeceasedDate.Value > Model.TormevoDate.Today.Date Then
            AddValidationError("DeceasedDate", StringTable.ValidationErrorMessages.DateFormats.CannotBeFuture, MessageType.Erratum)
        ElseIf m_ParticipantList.Any(Function(_I) _I.IsSelected AndAlso _I.DateOfBirth > m_DeceasedDate.Value) Then
            AddValidationError("DeceasedDate", StringTable.ValidationErrorMessages.DateFormats.CannotBeBeforeBirthDate, MessageType.Erratum)
        End If
        RaisePropertyChanged("DeceasedDate")
    End Sub

    Private Sub Validate()
        ' Every error is cleared, including the one DeceasedDate's setter may have added, so this
        ' call rebuilds the full error set from scratch.
        ClearAllValidationErrors()

        If Not m_ParticipantList.Any(Function(_I) _I.IsSelected) Then
            AddValidationError("ParticipantList", StringTable.Family.ReportingDeathInFamily.ValidationErrorMessages.ParticipantSelectionRequired, MessageType.Erratum)
            RaisePropertyChanged("ParticipantList")
        End If

        ValidateDeceasedDate()
    End Sub


    Private Sub OnSave(ByVal Param As Object)
        Validate()
        ' Nothing is written unless validation passed; otherwise only the error summary is shown.
        If IsValid Then
            Dim responses As New List(Of Model.EBTUpdateCertificationResponse)

            Dim SelectedParticipantList As IEnumerable(Of Participant) = m_ParticipantList.Where(Function(_P) _P.IsSelected)
            Dim UpdatedIndividual As Model.Individual = Nothing
            For Each Participant As Participant In SelectedParticipantList
                ' Each member takes at most one branch. A member who is neither certified nor at
                ' the Open application status gets no EBT call, but is still marked deceased below.
                If Participant.IndividualModel.IsCertified Then
                    Dim Termination As New Model.CertificationTermination
                    Termination.CertificationID = Participant.IndividualModel.ActiveCertification.ID
                    Termination.TerminationDate = Model.TormevoDate.Today
                    Termination.TerminatedByAppUserID = Model.AppUser.LoggedInUser.ID
                    Termination.TerminationReasonID = 5
                    ' The termination's ID is taken from the value its save call returns.
                    Termination.ID = Termination.AddOrUpdateCertificationTermination()
                    ' EBT is contacted only when a current clinic exists and the system
                    ' configuration enables EBT. The server ID is 1 when online, otherwise the
                    ' configured disconnected server ID.
                    If Model.Clinic.Current IsNot Nothing AndAlso Model.SystemConfiguration.Current.IsEBTEnabled Then
                        Dim ServerID = If(ProxyService.DisconnectedParameters.Online, 1, ProxyService.DisconnectedParameters.DisconnectedServerID)
                        responses.Add(Termination.AddOrUpdateEBTEBA(ServerID))
                    End If
                ElseIf Participant.IndividualModel.Application.ApplicationStatusID = Model.ApplicationStatusType.Open Then
                    Participant.IndividualModel.Application.ApplicationStatusID = 5
                    Participant.IndividualModel.Application.UpdateApplicationAsExpired()
                    If Model.Clinic.Current IsNot Nothing AndAlso Model.SystemConfiguration.Current.IsEBTEnabled Then
                        Dim serverID = If(ProxyService.DisconnectedParameters.Online, 1, ProxyService.DisconnectedParameters.DisconnectedServerID)

                        responses.Add(Model.CertificationTermination.InactivateEBA(m_Family, Participant.IndividualModel, serverID))
                    End If
                End If
                ' Every selected member reaches this line, whichever branch ran above.
                Participant.IndividualModel.UpdateIndividualDeceasedDate(DeceasedDate, Participant.WicCategory)


                ' The model is matched by ID because it may not be the same object the participant
                ' wraps. SingleOrDefault throws if two living individuals share the ID.
                Dim IndividualToRemove = m_Family.LivingIndividuals.SingleOrDefault(Function(_I) _I.ID = Participant.ID)
                If IndividualToRemove IsNot Nothing Then
                    IndividualToRemove.ResetCertificationStatus(Model.WICStatusChangeAction.RemoveFromFamily)
                    ' Removing from LivingIndividuals is safe inside this loop because the loop
                    ' walks SelectedParticipantList, which is drawn from m_ParticipantList, not
                    ' from the family's list.
                    m_Family.LivingIndividuals.Remove(IndividualToRemove)
                    ' The existence check keeps a repeated save from adding the same individual to
                    ' the deceased list twice.
                    If Not m_Family.DeceasedIndividuals.Exists(Function(_I) _I.ID = IndividualToRemove.ID) Then
                        m_Family.DeceasedIndividuals.Add(IndividualToRemove)
                    End If
                End If

                ' Records whether the individual the navigation manager currently holds was among
                ' those marked deceased, so the views showing that individual can be refreshed
                ' after the loop.
                Dim CurrentIndividual As Model.Individual = ParticipantServicesNavigationManager.Current.CurrentIndividual
                If CurrentIndividual IsNot Nothing Then
                    If CurrentIndividual.ID = Participant.ID Then
                        UpdatedIndividual = Participant.IndividualModel
                    End If
                End If
            Next

            If UpdatedIndividual IsNot Nothing Then
                EventAggregatorservice.EventService.GetEvent(Of Events.UpdateCurrentApplicantEvent)().Publish(UpdatedIndividual)
                EventAggregatorservice.EventService.GetEvent(Of Events.UpdateFamilyBannerSelectedMemberDataEvent)().Publish(Nothing)
            End If
            ' The family event is published on every successful save, even when no EBT call was
            ' made.
            EventAggregatorservice.EventService.GetEvent(Of Events.UpdateCurrentFamilyEvent)().Publish(m_Family)
            Dim Message As String = String.Format(StringTable.Family.ReportingDeathInFamily.InformationMessages.SaveSuccess, m_Family.ParentGuardian1.LastName)
            ' Failure texts are appended only when at least one response was not fully
            ' communicated. Each text is added at most once, however many responses failed in that
            ' way.
            If responses?.Any(Function(r) Not r.IsSuccessfullyCommunicated) Then
                If responses.Any(Function(r) Not r.IsAdjustBenefitPairsSuccessfullyCommunicated) Then
                    Message += " " + StringTable.Certification.Termination.FutureEBTVoidsFailed
                End If
                If responses.Any(Function(r) Not r.IsEBAUpdateSuccessfullyCommunicated) Then
                    Message += " " + StringTable.Certification.Termination.EBADeactivationsFailed
                End If
            End If

            PostStatusMessage(Message)
            If UpdatedIndividual IsNot Nothing Then
                ' Navigates to the family view only when the current individual was one of those
                ' marked deceased.
                EventAggregatorservice.EventService.GetEvent(Of Events.ParticipantServicesNavigateEvent)().Publish("FamilyView")
            End If
            ' This is the last step, so the closing event comes after all updates, the status
            ' message and any navigation.
            ShowEBTResponses(responses)
        Else
            IsValidationErrorSummaryVisible = True
        End If

    End Sub


    Private Sub OnCancel(ByVal param As Object)
        RaiseEvent PopupClosed()
    End Sub

    Private Sub OnSelectAllFamilyMember(ByVal NewValue As Boolean)
        For Each P As Participant In m_ParticipantList
            P.IsSelected = NewValue
        Next
    End Sub

    Private Sub ShowEBTResponses(ByVal responses As List(Of Model.EBTUpdateCertificationResponse))
        ' With no failed responses, or an empty list, the dialog closes at once. Otherwise this
        ' dialog is hidden and the EBT popup takes over.
        If responses?.Any(Function(r) Not r.IsSuccessfullyCommunicated) Then
            ShowPopup = False
            Dim requests = New List(Of Object)
            Dim responseList = New List(Of Model.EBTResponseMessage)
            ' Requests and responses from all members are flattened into two lists for a single
            ' popup.
            For Each thisResponse In responses
                requests.AddRange(thisResponse.GetRequests())
                responseList.AddRange(thisResponse.GetResponses())
            Next

            ResponseMessagePopup = New EBTResponseMessagePopup(requests, responseList)
            ' PopupClosed is raised only after the EBT popup is cancelled, so the host sees one
            ' close after the user has read the results.
            AddHandler ResponseMessagePopup.PopupCancelled, AddressOf OnCloseEBTResponses
            ResponseMessagePopup.ShowPopup = True
        Else
            OnCloseEBTResponses()
        End If
    End Sub

    Public Sub OnCloseEBTResponses()
        RaiseEvent PopupClosed()
    End Sub

#End Region



#End Region

#Region "Command Handlers"

    Public ReadOnly Property BPSaveCommand As System.Windows.Input.ICommand
        Get
            ' A new command is built on every read. Save can run only while the page is not
            ' read-only.
            Return New RelayCommand(AddressOf OnSave, Function() Not PageIsReadOnly)
        End Get
    End Property

    Public ReadOnly Property BPCancelCommand As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(AddressOf OnCancel)
        End Get
    End Property

#End Region

End Class

Public Class Participant
    Inherits ApplicantListMemberVM

    Public Sub New(ByVal Individual As Model.Individual)
        MyBase.New(Individual)
    End Sub

    Public Event SelectionChanged(ByVal IsSelected As Boolean)
    ''' <summary>
    ''' Participants start unselected, so a save needs an explicit choice.
    ''' </summary>
    Private m_IsSelected As Boolean = False
    Public Property IsSelected() As Boolean
        Get
            Return m_IsSelected
        End Get
        Set(ByVal value As Boolean)
            ' No equality check: every set raises both SelectionChanged and PropertyChanged, even
            ' when the value is unchanged, as happens when select-all repeats the current value.
            m_IsSelected = value
            RaiseEvent SelectionChanged(value)
            RaisePropertyChanged("IsSelected")
        End Set
    End Property

End Class
