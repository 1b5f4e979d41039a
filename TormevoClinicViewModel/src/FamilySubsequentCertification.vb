' Builds the subsequent certification screen for the current family: it filters the living
' individuals by WIC status, application state and dates, then wraps each one kept in a
' participant view model that formats its display fields and category flags. A participant's
' reapply command first checks the recertification window, then raises ReApplyClicked. The family
' view model answers by showing a reapplication confirmation popup. When that popup's
' ReApplicationCommand fires, it stores a woman's returned category, publishes the individual as
' the current applicant and removes the participant from the list. One MessageBoxVM, created
' during initialization, is shared by the family view model and every participant, and the
' family's read-only flag is pushed down to each participant.
Imports Tormevo.Model
Imports Tormevo.Clinic.ViewModel.Events
Imports Microsoft.Practices.Composite.Events
Imports System.Collections.ObjectModel
Imports System.Reflection
Imports System.Windows
Imports System.Windows.Input

''' <summary>
''' The participant list is filled only in Initialize and afterwards only shrinks, one entry per
''' completed reapplication.
''' </summary>
Public Class FamilySubsequentCertification
    Inherits ViewModelBase

#Region "Variables"

    Private m_Family As Model.Family
    Private m_Participants As New ObservableCollection(Of SubsequentCertificationEligibleParticipant)
    ''' <summary>
    ''' Last popup created by OnReApply; OnReApplyPopupClosed reads its IndividualID and
    ''' WicCategory, so it must be set before that handler runs.
    ''' </summary>
    Private m_ReApplicationConfirmation As ReApplicationConfirmation
    ''' <summary>
    ''' Stays Nothing while participants are listed; once the list is or becomes empty it holds the
    ''' empty-list message and is never cleared.
    ''' </summary>
    Private m_AlternateMessage As String
#End Region

#Region " Constructors "
    Sub New()
        ' Takes the navigation manager's current family, so a family must already be selected when
        ' this constructor runs.
        MyClass.New(ParticipantServicesNavigationManager.Current.CurrentFamily)
    End Sub

    ''' <summary>
    ''' Initialize a new parent/family view model.
    ''' </summary>
    ''' <param name="familyObj">Parent to base view model</param>
    Sub New(familyObj As Model.Family)
        m_Family = familyObj
        Initialize(m_Family)
    End Sub
#End Region

    ''' <summary>
    ''' The parameter shadows the field of the same name; the constructor passes the field, so both
    ''' refer to the same family.
    ''' </summary>
    Private Sub Initialize(m_Family As Model.Family)
        m_Participants = New ObservableCollection(Of SubsequentCertificationEligibleParticipant)
        ' The same MessageBoxVM instance goes to every participant below, so all their messages
        ' surface in this view model's box.
        Dim mbVM As New MessageBoxVM
        Me.MessageBoxVM = mbVM

        'need to trim status available for subsequcertification as participants can be directly
        'certified w/o being added to service cart. Needs to populate the status.
        Dim indHeaderDetailsColl As List(Of IndividualHeaderDetails) = ParticipantServicesNavigationManager.Current.CurrentFamilyAllIndividualHeaderDetails

        For Each i In m_Family.LivingIndividuals
            Dim individual = i
            ' Single throws unless the header details hold exactly one entry for each living
            ' individual's ID.
            Dim indHeaderDetails = indHeaderDetailsColl.Single(Function(_I) _I.IndividualID = individual.ID)

            'If women participant application is pending certification/or closed then don't show on subsequent certification participant list
            'Deleted participants which are previously added to SC for certification should not be listed in sub. cert. screen
            Dim blnHasCertToProcess = False
            If individual.IsWoman Then
                ' Women whose status is pending certification, closed or deleted leave
                ' blnHasCertToProcess False and are not listed.
                If Not ((indHeaderDetails.Status = WicStatus.PendingCertification) OrElse (indHeaderDetails.Status = WicStatus.Closed) OrElse (indHeaderDetails.Status = WicStatus.Deleted)) Then
                    ' A woman temp-certified today is skipped; CertificationStartDate is read with
                    ' Value, so it must be set whenever the status is CertifiedTemped.
                    If indHeaderDetails.Status = WicStatus.CertifiedTemped AndAlso indHeaderDetails.CertificationStartDate.Value.Date = TormevoDate.Today.Date Then
                        blnHasCertToProcess = False
                    Else
                        'Not retrive participant if still in wait list state.
                        If individual.Application.ApplicationStatusID = ApplicationStatusType.InEligible AndAlso individual.Application.InEligibilityDeterminationDate.HasValue Then
                            ' An ineligible application with a determination date is hidden only
                            ' when that date is today: determined today means hidden, determined
                            ' yesterday means listed.
                            blnHasCertToProcess = Not (individual.Application.InEligibilityDeterminationDate.Value = TormevoDate.Today.Date)
                        Else
                            blnHasCertToProcess = True
                        End If
                    End If
                End If
            Else ' For child/infant
                ' Every individual that is not a woman is converted to Model.Child, so this branch
                ' relies on non-women being Child instances.
                Dim child As Model.Child = individual
                'added a or condition to incluse difference of one day
                If child.IsCategorilyEligible AndAlso Not ((indHeaderDetails.Status = WicStatus.PendingCertification) OrElse (indHeaderDetails.Status = WicStatus.Closed) OrElse (indHeaderDetails.Status = WicStatus.Deleted)) Then
                    ' DateDiff returns the fifth birthday minus the day after certification end.
                    ' If the certification ends the day before the fifth birthday, the result is 0
                    ' and the child is skipped; if the birthday is two days after the end, the
                    ' result is 1 and this clause does not skip the child.
                    If indHeaderDetails.Status = WicStatus.CertifiedTemped AndAlso (indHeaderDetails.CertificationStartDate.Value.Date = TormevoDate.Today.Date OrElse DateDiff(DateInterval.Day, indHeaderDetails.CertificationEndDate.Value.AddDays(1), child.DateOfBirth.AddYears(5)) <= 0) Then
                        blnHasCertToProcess = False
                    Else
                        'Not retrive participant if still in wait list state.
                        If child.Application.ApplicationStatusID = ApplicationStatusType.InEligible AndAlso child.Application.InEligibilityDeterminationDate.HasValue Then
                            blnHasCertToProcess = Not (child.Application.InEligibilityDeterminationDate.Value = TormevoDate.Today.Date)
                        Else
                            blnHasCertToProcess = True
                        End If
                    End If
                End If
            End If
            ' Only individuals with something to process get a view model and a ReApplyClicked
            ' subscription; the rest never appear on screen.
            If (blnHasCertToProcess) Then
                Dim participant = New SubsequentCertificationEligibleParticipant(i, m_Family, indHeaderDetails)
                participant.MessageBoxVM = mbVM

                AddHandler participant.ReApplyClicked, AddressOf OnReApply
                m_Participants.Add(participant)
            End If
        Next

        If m_Participants.Count = 0 Then
            m_AlternateMessage = StringTable.FamilySubsequentCertification.InformationMessages.ParticipantListEmpty
        End If

        HelpLink = Help.Subsequent_Certification
    End Sub

    Public ReadOnly Property IsAnyOneEligibleForSubsequentCertification As Boolean
        Get
            Return m_Participants IsNot Nothing AndAlso m_Participants.Count > 0
        End Get
    End Property

    Public ReadOnly Property Participants As ObservableCollection(Of SubsequentCertificationEligibleParticipant)
        Get
            Return m_Participants
        End Get
    End Property

    Public ReadOnly Property AlternateMessage As String
        Get
            Return m_AlternateMessage
        End Get
    End Property

    Public Property ReApplicationConfirmationVM As ReApplicationConfirmation
        Get
            Return m_ReApplicationConfirmation
        End Get
        Set(value As ReApplicationConfirmation)
            m_ReApplicationConfirmation = value
            RaisePropertyChanged("ReApplicationConfirmationVM")
        End Set
    End Property

    ''' <summary>
    ''' Setting the flag also pushes it to each participant, which re-raises its ReApplyCommand so
    ''' the command's availability is re-evaluated.
    ''' </summary>
    Public Overrides Property PageIsReadOnly() As Boolean
        Get
            Return MyBase.PageIsReadOnly
        End Get
        Set(value As Boolean)
            MyBase.PageIsReadOnly = value
            RaisePropertyChanged("PageIsReadOnly")
            ResetPermissionOnChildView()
        End Set
    End Property

    Private Sub OnReApply(param As SubsequentCertificationEligibleParticipant)
        ' A fresh popup is built for each reapply request, tied to that participant's individual.
        m_ReApplicationConfirmation = New ReApplicationConfirmation(param.IndividualModel)
        If (MessageBoxVM Is Nothing) Then
            MessageBoxVM = New MessageBoxVM()
        End If
        m_ReApplicationConfirmation.MessageBoxVM = MessageBoxVM
        ' Same permission code that the participant's ReApplyCommand checks before it enables the
        ' command.
        m_ReApplicationConfirmation.AppPermissionCode = 10084
        m_ReApplicationConfirmation.ShowPopup = True

        ' The field is already set; assigning it through the property raises PropertyChanged so
        ' the view picks up the popup.
        ReApplicationConfirmationVM = m_ReApplicationConfirmation
        'Subscribing ReapplyConfirmation
        AddHandler m_ReApplicationConfirmation.ReApplicationCommand, AddressOf OnReApplyPopupClosed
    End Sub

    Private Sub OnReApplyPopupClosed()

        ' The popup's IndividualID is expected to match a living individual of this family,
        ' because the result is used directly below.
        Dim _Individual = m_Family.LivingIndividuals.Where(Function(_I) _I.ID = m_ReApplicationConfirmation.IndividualID).FirstOrDefault()

        ' Only women get their category updated, and only when the popup returned a category;
        ' children keep theirs.
        If m_ReApplicationConfirmation.WicCategory IsNot Nothing Then
            If _Individual.IsWoman() Then
                'Save WIC Category ID on Appl.Individual
                CType(_Individual, Woman).WicCategoryData = m_ReApplicationConfirmation.WicCategory.CategoryCode.ToString()
                CType(_Individual, Woman).WicCategory = m_ReApplicationConfirmation.WicCategory.ID
            End If
        End If
        ' Publishes the individual whether or not a category was returned, so listeners always
        ' learn the current applicant.
        EventAggregatorservice.EventService.GetEvent(Of UpdateCurrentApplicantEvent)().Publish(_Individual)

        ' Single needs exactly one listed participant with that ID; the removed participant cannot
        ' be reapplied from this screen again.
        Dim part = m_Participants.Single(Function(_P) _P.ID = m_ReApplicationConfirmation.IndividualID)
        m_Participants.Remove(part)

        If m_Participants.Count = 0 Then
            m_AlternateMessage = StringTable.FamilySubsequentCertification.InformationMessages.ParticipantListEmpty
        End If
        ' All three bindings are refreshed together, because an emptied list changes both the
        ' message and the eligibility flag.
        RaisePropertyChanged("AlternateMessage", "IsAnyOneEligibleForSubsequentCertification", "Participants")

    End Sub

    Private Sub OnCancel(param As Object)
        ' Cancelling publishes a navigate-back event with no payload; nothing on this page is
        ' saved.
        EventAggregatorservice.EventService.GetEvent(Of NavigationManagerNavigateBackEvent)().Publish(Nothing)
    End Sub

    Public ReadOnly Property CancelCommand As ICommand
        Get
            ' Each read builds a new RelayCommand that has no can-execute check, so cancel is
            ' always available.
            Return New RelayCommand(New Action(Of Object)(AddressOf OnCancel))
        End Get
    End Property

#Region "Private Functions"

    'For Permission
    Private Sub ResetPermissionOnChildView()
        ' Copies the page's current read-only state onto each participant still in the list.
        If (Participants IsNot Nothing And Participants.Count > 0) Then
            For Each participant In Participants
                participant.PageIsReadOnly = PageIsReadOnly
            Next
        End If
    End Sub
#End Region

End Class


''' <summary>
''' MemberVM for each party member displayed in the subsequent certification MainView.xaml
''' </summary>
Public Class SubsequentCertificationEligibleParticipant
    Inherits ApplicantListMemberVM

#Region "Variables"

    ''' <summary>
    ''' Kept only to supply FamilyID for display.
    ''' </summary>
    Private m_Family As Model.Family
    Private m_ParticipantAge As String
    Private m_IndividualDetails As Model.IndividualHeaderDetails
    Private m_Status As String
    Private m_CertificaitonPeriod As String
    Private m_IsWoman As Boolean
    Private m_IsFemaleChild As Boolean
    Private m_IsMaleChild As Boolean
    Private m_IsFemaleInfant As Boolean
    Private m_IsMaleInfant As Boolean
    Private m_WICCategoryDisplayText As String
    ''' <summary>
    ''' Starts empty so the view shows a blank when the header has no next issuance date.
    ''' </summary>
    Private m_NextFoodIssuanceDate As String = String.Empty

#End Region

    ''' <summary>
    ''' The family view model subscribes to this only for listed participants and answers by opening
    ''' the confirmation popup.
    ''' </summary>
    Public Event ReApplyClicked(Participant As SubsequentCertificationEligibleParticipant)

#Region "Constructors"

    ''' <summary>
    ''' All display text is computed once here and never refreshed, so later changes to the
    ''' individual do not show.
    ''' </summary>
    Sub New(Individual As Model.Individual, Family As Model.Family, IndividualDetails As Model.IndividualHeaderDetails)
        MyBase.New(Individual)

        m_Family = Family
        m_WICCategoryDisplayText = Individual.GetWICCategoryName()
        m_ParticipantAge = New Model.Age(Individual.DateOfBirth.Date).ToString()
        m_IndividualDetails = IndividualDetails
        m_Status = Model.Individual.GetWICStatusName(m_IndividualDetails.Status.ToString())

        ' For Certified or CertConflict, the period is built from the most recent certification
        ' detail as start and end in short date format, and stays Nothing if there is no detail;
        ' other statuses use the header's preformatted period.
        If m_IndividualDetails.Status = WicStatus.Certified OrElse m_IndividualDetails.Status = WicStatus.CertConflict Then
            Dim recentCertificationDetail As Model.CertificationDetail = IndividualModel.GetRecentCertificationDetails
            If recentCertificationDetail IsNot Nothing Then
                m_CertificaitonPeriod = recentCertificationDetail.StartDate.ToShortDateString() & " - " & recentCertificationDetail.EndDate.ToShortDateString()
            End If
        Else
            m_CertificaitonPeriod = m_IndividualDetails.CertificationPeriod
        End If

        If m_IndividualDetails.NextFoodIssuanceDate.HasValue Then
            ' The "d" format gives the current culture's short date pattern.
            m_NextFoodIssuanceDate = m_IndividualDetails.NextFoodIssuanceDate.Value.ToString("d")
        End If

        ' Exactly one of the five flags ends up True, so a view can choose one icon per
        ' participant.
        If (Individual.IsWoman) Then
            m_IsWoman = True
        Else
            Dim _child As Model.Child = Individual
            ' Any category other than Infant counts as a child, and any gender other than Female
            ' is treated as male.
            If (_child.WicCategory = WicCategory.Infant) Then
                If (_child.Gender = Model.Gender.Female) Then
                    m_IsFemaleInfant = True
                Else
                    m_IsMaleInfant = True
                End If
            Else
                If (_child.Gender = Model.Gender.Female) Then
                    m_IsFemaleChild = True
                Else
                    m_IsMaleChild = True
                End If
            End If
        End If
    End Sub

#End Region

#Region "Properties"

    Public ReadOnly Property Name() As String
        Get
            Return IndividualModel.FullName
        End Get
    End Property

    Public ReadOnly Property WICCategoryDisplayText() As String
        Get
            Return m_WICCategoryDisplayText
        End Get
    End Property

    Public ReadOnly Property FamilyID() As String
        Get
            Return m_Family.WicId
        End Get
    End Property

    Public ReadOnly Property ParticipantAge() As String
        Get
            Return m_ParticipantAge
        End Get
    End Property

    Public ReadOnly Property Status() As String
        Get
            Return m_Status
        End Get
    End Property

    Public ReadOnly Property CertificationPeriod() As String
        Get
            Return m_CertificaitonPeriod
        End Get
    End Property

    Public ReadOnly Property NextFoodIssuanceDate() As String
        Get
            Return m_NextFoodIssuanceDate
        End Get
    End Property

    Public ReadOnly Property IsWoman() As Boolean
        Get
            Return m_IsWoman
        End Get
    End Property

    Public ReadOnly Property IsFemaleChild() As Boolean
        Get
            Return m_IsFemaleChild
        End Get
    End Property

    Public ReadOnly Property IsMaleChild() As Boolean
        Get
            Return m_IsMaleChild
        End Get
    End Property

    Public ReadOnly Property IsFemaleInfant() As Boolean
        Get
            Return m_IsFemaleInfant
        End Get
    End Property

    Public ReadOnly Property IsMaleInfant() As Boolean
        Get
            Return m_IsMaleInfant
        End Get
    End Property

    Public Overrides Property PageIsReadOnly() As Boolean
        Get
            Return MyBase.PageIsReadOnly
        End Get
        Set(value As Boolean)
            ' ReApplyCommand is also re-raised, because its can-execute check depends on
            ' PageIsReadOnly and a new command is built on each read.
            MyBase.PageIsReadOnly = value
            RaisePropertyChanged("PageIsReadOnly")
            RaisePropertyChanged("ReApplyCommand")
        End Set
    End Property

    Public ReadOnly Property ReApplyCommand As System.Windows.Input.ICommand
        Get
            ' Enabled only when SecurityManager grants permission 10084, with editability passed
            ' as Not PageIsReadOnly.
            Return New RelayCommand(New Action(Of Object)(AddressOf OnReApply), Function(a) SecurityManager.HasAccess(10084, Not PageIsReadOnly))
        End Get
    End Property

#End Region

#Region "Method"

    ''' <summary>
    ''' For a certified child whose certification ends more than the configured number of days away,
    ''' shows the earliest acceptance date instead of raising the event. With a window of 30 days
    ''' and an end date 45 days away, 45 is greater than 30, so the message names the date 15 days
    ''' from today. With an end date exactly 30 days away, the event is raised.
    ''' </summary>
    Private Sub OnReApply(param As Object)
        'For a certified child/infant display messagebox if the certification end date is beyond the recertification window
        If Not IsWoman AndAlso IsCertified AndAlso _
            DateDiff(DateInterval.Day, TormevoDate.Today.Date, CDate(Me.CertificationEndDate)) > SystemConfiguration.Current.NoOfDaysBeforeRecertificationStarts Then
            ShowMessageBox("New application can't be accepted until " & CDate(Me.CertificationEndDate).AddDays(-SystemConfiguration.Current.NoOfDaysBeforeRecertificationStarts).Date.ToShortDateString(), "Applying for new certification - Message", MessageBoxButton.OK, MessageBoxImage.Information, Nothing, False)
        Else
            RaiseEvent ReApplyClicked(Me)
        End If
    End Sub

#End Region

End Class
