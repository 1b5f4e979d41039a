' Loads and exposes the comment threads recorded for one participant, split into twelve categories
' such as health, income, demographics and breastpump. Construction captures the individual and
' its family ID, then Initialize marks every category as loading and starts one asynchronous task
' per category through StartAsynchronousTasksWithCallBack. Each task asks
' Model.Family.GetParticipantComments for a single ParticipantCommentType. When data comes back,
' the task turns on that category's enabled flag and wraps each CommentThread in a
' ThreadedComments stored in the category's list field. The matching On...NotesLoaded callback
' then clears the loading flag and raises PropertyChanged for the list, the only change event the
' list properties ever get.
Imports System.ComponentModel
Imports System.Windows.Input
Imports Tormevo.Clinic.ViewModel.Events
Imports Tormevo.Model
Imports Tormevo.Web.Services
Imports Microsoft.Practices.Composite.Events

''' <summary>
''' Every category follows the same pattern: a list field, a loading flag and an enabled flag, tied
''' together by one task in Initialize and one loaded callback. Adding a category means adding all
''' four pieces and keeping their names in step.
''' </summary>
Public Class ParticipantComments : Inherits ViewModelBase
    ''' <summary>
    ''' The participant whose comments are loaded. It is set once by the constructor and read by
    ''' every task in Initialize for its ID and foster-child flag.
    ''' </summary>
    Private m_Individual As Individual
    ''' <summary>
    ''' Copied from the individual at construction, so every query in Initialize passes the same
    ''' family ID value.
    ''' </summary>
    Private m_FamilyID As Integer
    ''' <summary>
    ''' Category lists stay Nothing until their task finds at least one thread, so a bound view sees
    ''' Nothing rather than an empty list when a category has no comments. Income behaves
    ''' differently; see its task.
    ''' </summary>
    Private m_DemographicsThreadedCommentsVM As List(Of ThreadedComments)
    Private m_IncomeThreadedCommentsVM As List(Of ThreadedComments)
    Private m_FamilyAssessmentThreadedCommentsVM As List(Of ThreadedComments)
    Private m_DietaryAssessmentThreadedCommentsVM As List(Of ThreadedComments)
    Private m_HealthInformationThreadedCommentsVM As List(Of ThreadedComments)
    Private m_AnthroLabThreadedCommentsVM As List(Of ThreadedComments)
    Private m_EcoSocialThreadedCommentsVM As List(Of ThreadedComments)
    Private m_AssignedRiskThreadedCommentsVM As List(Of ThreadedComments)
    Private m_CertificationSummaryThreadedCommentsVM As List(Of ThreadedComments)
    Private m_ReferralProgramThreadedCommentsVM As List(Of ThreadedComments)
    Private m_NutritionEducationThreadedCommentsVM As List(Of ThreadedComments)
    Private m_BreastpumpThreadedCommentsVM As List(Of ThreadedComments)

    ''' <summary>
    ''' The list getters return the field as is and raise no change event themselves. The loaded
    ''' callbacks raise the event by name after the field is filled, so these property names must
    ''' match the strings used there.
    ''' </summary>
    Public ReadOnly Property DemographicsThreadedCommentsVM() As List(Of ThreadedComments)
        Get
            Return m_DemographicsThreadedCommentsVM
        End Get
    End Property

    Public ReadOnly Property IncomeThreadedCommentsVM() As List(Of ThreadedComments)
        Get
            Return m_IncomeThreadedCommentsVM
        End Get
    End Property

    Public ReadOnly Property FamilyAssessmentThreadedCommentsVM() As List(Of ThreadedComments)
        Get
            Return m_FamilyAssessmentThreadedCommentsVM
        End Get
    End Property

    Public ReadOnly Property DietaryAssessmentThreadedCommentsVM() As List(Of ThreadedComments)
        Get
            Return m_DietaryAssessmentThreadedCommentsVM
        End Get
    End Property

    Public ReadOnly Property HealthInformationThreadedCommentsVM() As List(Of ThreadedComments)
        Get
            Return m_HealthInformationThreadedCommentsVM
        End Get
    End Property

    Public ReadOnly Property AnthroLabThreadedCommentsVM() As List(Of ThreadedComments)
        Get
            Return m_AnthroLabThreadedCommentsVM
        End Get
    End Property

    Public ReadOnly Property EcoSocialThreadedCommentsVM() As List(Of ThreadedComments)
        Get
            Return m_EcoSocialThreadedCommentsVM
        End Get
    End Property

    Public ReadOnly Property AssignedRiskThreadedCommentsVM() As List(Of ThreadedComments)
        Get
            Return m_AssignedRiskThreadedCommentsVM
        End Get
    End Property

    Public ReadOnly Property CertificationSummaryThreadedCommentsVM() As List(Of ThreadedComments)
        Get
            Return m_CertificationSummaryThreadedCommentsVM
        End Get
    End Property

    Public ReadOnly Property ReferralProgramThreadedCommentsVM() As List(Of ThreadedComments)
        Get
            Return m_ReferralProgramThreadedCommentsVM
        End Get
    End Property

    Public ReadOnly Property NutritionEducationThreadedCommentsVM() As List(Of ThreadedComments)
        Get
            Return m_NutritionEducationThreadedCommentsVM
        End Get
    End Property

    Public ReadOnly Property BreastpumpThreadedCommentsVM() As List(Of ThreadedComments)
        Get
            Return m_BreastpumpThreadedCommentsVM
        End Get
    End Property

    ''' <summary>
    ''' Loading flags: each one goes True at the start of Initialize and back to False only in its
    ''' category's loaded callback, which lets a view show a busy indicator per section.
    ''' </summary>
    Private m_DemographicsIsCurrentlyRunning As Boolean
    Public Property DemographicsIsCurrentlyRunning() As Boolean
        Get
            Return m_DemographicsIsCurrentlyRunning
        End Get
        Set(ByVal p_Value As Boolean)
            m_DemographicsIsCurrentlyRunning = p_Value
            ' Notifies on every set, even when the value is unchanged. The string must match the
            ' property name or bindings will not update.
            RaisePropertyChanged("DemographicsIsCurrentlyRunning")
        End Set
    End Property

    Private m_FamilyAssessmentIsCurrentlyRunning As Boolean
    Public Property FamilyAssessmentIsCurrentlyRunning() As Boolean
        Get
            Return m_FamilyAssessmentIsCurrentlyRunning
        End Get
        Set(ByVal p_Value As Boolean)
            m_FamilyAssessmentIsCurrentlyRunning = p_Value
            RaisePropertyChanged("FamilyAssessmentIsCurrentlyRunning")
        End Set
    End Property

    Private m_IncomeIsCurrentlyRunning As Boolean
    Public Property IncomeIsCurrentlyRunning() As Boolean
        Get
            Return m_IncomeIsCurrentlyRunning
        End Get
        Set(ByVal p_Value As Boolean)
            m_IncomeIsCurrentlyRunning = p_Value
            RaisePropertyChanged("IncomeIsCurrentlyRunning")
        End Set
    End Property

    Private m_HealthInformationIsCurrentlyRunning As Boolean
    Public Property HealthInformationIsCurrentlyRunning() As Boolean
        Get
            Return m_HealthInformationIsCurrentlyRunning
        End Get
        Set(ByVal p_Value As Boolean)
            m_HealthInformationIsCurrentlyRunning = p_Value
            RaisePropertyChanged("HealthInformationIsCurrentlyRunning")
        End Set
    End Property

    Private m_AnthroLabIsCurrentlyRunning As Boolean
    Public Property AnthroLabIsCurrentlyRunning() As Boolean
        Get
            Return m_AnthroLabIsCurrentlyRunning
        End Get
        Set(ByVal p_Value As Boolean)
            m_AnthroLabIsCurrentlyRunning = p_Value
            RaisePropertyChanged("AnthroLabIsCurrentlyRunning")
        End Set
    End Property

    Private m_EcoSocialIsCurrentlyRunning As Boolean
    Public Property EcoSocialIsCurrentlyRunning() As Boolean
        Get
            Return m_EcoSocialIsCurrentlyRunning
        End Get
        Set(ByVal p_Value As Boolean)
            m_EcoSocialIsCurrentlyRunning = p_Value
            RaisePropertyChanged("EcoSocialIsCurrentlyRunning")
        End Set
    End Property

    Private m_DietaryAssessmentIsCurrentlyRunning As Boolean
    Public Property DietaryAssessmentIsCurrentlyRunning() As Boolean
        Get
            Return m_DietaryAssessmentIsCurrentlyRunning
        End Get
        Set(ByVal p_Value As Boolean)
            m_DietaryAssessmentIsCurrentlyRunning = p_Value
            RaisePropertyChanged("DietaryAssessmentIsCurrentlyRunning")
        End Set
    End Property

    Private m_AssignedRiskIsCurrentlyRunning As Boolean
    Public Property AssignedRiskIsCurrentlyRunning() As Boolean
        Get
            Return m_AssignedRiskIsCurrentlyRunning
        End Get
        Set(ByVal p_Value As Boolean)
            m_AssignedRiskIsCurrentlyRunning = p_Value
            RaisePropertyChanged("AssignedRiskIsCurrentlyRunning")
        End Set
    End Property

    Private m_CertificationSummaryIsCurrentlyRunning As Boolean
    Public Property CertificationSummaryIsCurrentlyRunning() As Boolean
        Get
            Return m_CertificationSummaryIsCurrentlyRunning
        End Get
        Set(ByVal p_Value As Boolean)
            m_CertificationSummaryIsCurrentlyRunning = p_Value
            RaisePropertyChanged("CertificationSummaryIsCurrentlyRunning")
        End Set
    End Property

    Private m_ReferralProgramIsCurrentlyRunning As Boolean
    Public Property ReferralProgramIsCurrentlyRunning() As Boolean
        Get
            Return m_ReferralProgramIsCurrentlyRunning
        End Get
        Set(ByVal p_Value As Boolean)
            m_ReferralProgramIsCurrentlyRunning = p_Value
            RaisePropertyChanged("ReferralProgramIsCurrentlyRunning")
        End Set
    End Property

    Private m_NutritionEducationIsCurrentlyRunning As Boolean
    Public Property NutritionEducationIsCurrentlyRunning() As Boolean
        Get
            Return m_NutritionEducationIsCurrentlyRunning
        End Get
        Set(ByVal p_Value As Boolean)
            m_NutritionEducationIsCurrentlyRunning = p_Value
            RaisePropertyChanged("NutritionEducationIsCurrentlyRunning")
        End Set
    End Property

    Private m_BreastpumpIsCurrentlyRunning As Boolean
    Public Property BreastpumpIsCurrentlyRunning() As Boolean
        Get
            Return m_BreastpumpIsCurrentlyRunning
        End Get
        Set(ByVal p_Value As Boolean)
            m_BreastpumpIsCurrentlyRunning = p_Value
            RaisePropertyChanged("BreastpumpIsCurrentlyRunning")
        End Set
    End Property

#Region "UI Accessor Properties"
    ''' <summary>
    ''' Enabled flags start False and are only ever set to True, by a task whose query returned a
    ''' non-empty result. Nothing in this class resets them, so once a section is enabled it stays
    ''' enabled for the life of the instance.
    ''' </summary>
    Private m_IsDemographicsEnabled As Boolean
    Public Property IsDemographicsEnabled() As Boolean
        Get
            Return m_IsDemographicsEnabled
        End Get
        Set(ByVal p_Value As Boolean)
            m_IsDemographicsEnabled = p_Value
            RaisePropertyChanged("IsDemographicsEnabled")
        End Set
    End Property
    Private m_IsFamilyAssessmentEnabled As Boolean
    Public Property IsFamilyAssessmentEnabled() As Boolean
        Get
            Return m_IsFamilyAssessmentEnabled
        End Get
        Set(ByVal p_Value As Boolean)
            m_IsFamilyAssessmentEnabled = p_Value
            RaisePropertyChanged("IsFamilyAssessmentEnabled")
        End Set
    End Property
    Private m_IsIncomeEnabled As Boolean
    Public Property IsIncomeEnabled() As Boolean
        Get
            Return m_IsIncomeEnabled
        End Get
        Set(ByVal p_Value As Boolean)
            m_IsIncomeEnabled = p_Value
            RaisePropertyChanged("IsIncomeEnabled")
        End Set
    End Property
    Private m_IsHealthInformationEnabled As Boolean
    Public Property IsHealthInformationEnabled() As Boolean
        Get
            Return m_IsHealthInformationEnabled
        End Get
        Set(ByVal p_Value As Boolean)
            m_IsHealthInformationEnabled = p_Value
            RaisePropertyChanged("IsHealthInformationEnabled")
        End Set
    End Property
    Private m_IsAnthroLabEnabled As Boolean
    Public Property IsAnthroLabEnabled() As Boolean
        Get
            Return m_IsAnthroLabEnabled
        End Get
        Set(ByVal p_Value As Boolean)
            m_IsAnthroLabEnabled = p_Value
            RaisePropertyChanged("IsAnthroLabEnabled")
        End Set
    End Property
    Private m_IsEcoSocialEnabled As Boolean
    Public Property IsEcoSocialEnabled() As Boolean
        Get
            Return m_IsEcoSocialEnabled
        End Get
        Set(ByVal p_Value As Boolean)
            m_IsEcoSocialEnabled = p_Value
            RaisePropertyChanged("IsEcoSocialEnabled")
        End Set
    End Property
    Private m_IsDietaryAssessmentEnabled As Boolean
    Public Property IsDietaryAssessmentEnabled() As Boolean
        Get
            Return m_IsDietaryAssessmentEnabled
        End Get
        Set(ByVal p_Value As Boolean)
            m_IsDietaryAssessmentEnabled = p_Value
            RaisePropertyChanged("IsDietaryAssessmentEnabled")
        End Set
    End Property
    Private m_IsCertificationSummaryEnabled As Boolean
    Public Property IsCertificationSummaryEnabled() As Boolean
        Get
            Return m_IsCertificationSummaryEnabled
        End Get
        Set(ByVal p_Value As Boolean)
            m_IsCertificationSummaryEnabled = p_Value
            RaisePropertyChanged("IsCertificationSummaryEnabled")
        End Set
    End Property
    Private m_IsReferralProgramEnabled As Boolean
    Public Property IsReferralProgramEnabled() As Boolean
        Get
            Return m_IsReferralProgramEnabled
        End Get
        Set(ByVal p_Value As Boolean)
            m_IsReferralProgramEnabled = p_Value
            RaisePropertyChanged("IsReferralProgramEnabled")
        End Set
    End Property
    Private m_IsNutritionEducationEnabled As Boolean
    Public Property IsNutritionEducationEnabled() As Boolean
        Get
            Return m_IsNutritionEducationEnabled
        End Get
        Set(ByVal p_Value As Boolean)
            m_IsNutritionEducationEnabled = p_Value
            RaisePropertyChanged("IsNutritionEducationEnabled")
        End Set
    End Property
    Private m_IsBreastpumpEnabled As Boolean
    Public Property IsBreastpumpEnabled() As Boolean
        Get
            Return m_IsBreastpumpEnabled
        End Get
        Set(ByVal p_Value As Boolean)
            m_IsBreastpumpEnabled = p_Value
            RaisePropertyChanged("IsBreastpumpEnabled")
        End Set
    End Property
    Private m_IsAssignedRiskEnabled As Boolean
    Public Property IsAssignedRiskEnabled() As Boolean
        Get
            Return m_IsAssignedRiskEnabled
        End Get
        Set(ByVal p_Value As Boolean)
            m_IsAssignedRiskEnabled = p_Value
            RaisePropertyChanged("IsAssignedRiskEnabled")
        End Set
    End Property
#End Region

#Region "Constructor"
    ''' <summary>
    ''' Parameterless form: it takes the current individual from
    ''' ParticipantServicesNavigationManager. That navigation state must already hold an individual,
    ''' or the chained constructor fails when it reads FamilyID.
    ''' </summary>
    Public Sub New()
        ' Standard constructor will initialize using the more explicit version with the current individual
        Me.New(ParticipantServicesNavigationManager.Current.CurrentIndividual)
        Me.HelpLink = Help.Notes
    End Sub

    ''' <summary>
    ''' Starts all twelve loads immediately, because Initialize runs before the constructor returns.
    ''' Callers get an instance whose lists fill in later through property change events.
    ''' </summary>
    Public Sub New(ByVal IndividualObj As Individual)
        m_Individual = IndividualObj
        ' IndividualObj must not be Nothing; this dereference is the first place it is used.
        m_FamilyID = m_Individual.FamilyID
        ' Page loading is cleared up front, because progress is tracked per section by the
        ' IsCurrentlyRunning flags instead.
        Me.IsPageLoading = False
        Me.HelpLink = Help.Notes
        ' Must come after m_Individual and m_FamilyID are set, because every task closure in
        ' Initialize reads both.
        Initialize()
    End Sub

    ''' <summary>
    ''' Callback for the demographics task. It is handed to StartAsynchronousTasksWithCallBack
    ''' together with the action that fills m_DemographicsThreadedCommentsVM.
    ''' </summary>
    Private Sub OnDemographicsNotesLoaded()
        DemographicsIsCurrentlyRunning = False
        ' Needed because the task assigns m_DemographicsThreadedCommentsVM directly. Without this
        ' event, a bound view would keep showing the earlier value, which starts as Nothing.
        RaisePropertyChanged("DemographicsThreadedCommentsVM")
    End Sub

    Private Sub OnFamilyAssessmentNotesLoaded()
        FamilyAssessmentIsCurrentlyRunning = False
        RaisePropertyChanged("FamilyAssessmentThreadedCommentsVM")
    End Sub

    ''' <summary>
    ''' Same pattern as every other callback: clear the section's busy flag first, then announce the
    ''' list so the view re-reads it.
    ''' </summary>
    Private Sub OnIncomeNotesLoaded()
        IncomeIsCurrentlyRunning = False
        RaisePropertyChanged("IncomeThreadedCommentsVM")
    End Sub

    Private Sub OnHealthNotesLoaded()
        HealthInformationIsCurrentlyRunning = False
        RaisePropertyChanged("HealthInformationThreadedCommentsVM")
    End Sub

    Private Sub OnAnthroNotesLoaded()
        AnthroLabIsCurrentlyRunning = False
        RaisePropertyChanged("AnthroLabThreadedCommentsVM")
    End Sub

    Private Sub OnDietaryNotesLoaded()
        DietaryAssessmentIsCurrentlyRunning = False
        RaisePropertyChanged("DietaryAssessmentThreadedCommentsVM")
    End Sub

    Private Sub OnEcoSocialNotesLoaded()
        EcoSocialIsCurrentlyRunning = False
        RaisePropertyChanged("EcoSocialThreadedCommentsVM")
    End Sub

    Private Sub OnCertificationNotesLoaded()
        CertificationSummaryIsCurrentlyRunning = False
        RaisePropertyChanged("CertificationSummaryThreadedCommentsVM")
    End Sub

    Private Sub OnReferralNotesLoaded()
        ReferralProgramIsCurrentlyRunning = False
        RaisePropertyChanged("ReferralProgramThreadedCommentsVM")
    End Sub

    Private Sub OnNutritionEducationNotesLoaded()
        NutritionEducationIsCurrentlyRunning = False
        RaisePropertyChanged("NutritionEducationThreadedCommentsVM")
    End Sub

    Private Sub OnBreastpumpNotesLoaded()
        BreastpumpIsCurrentlyRunning = False
        RaisePropertyChanged("BreastpumpThreadedCommentsVM")
    End Sub

    Private Sub OnAssignedRiskNotesLoaded()
        AssignedRiskIsCurrentlyRunning = False
        RaisePropertyChanged("AssignedRiskThreadedCommentsVM")
    End Sub

#End Region
#Region "Commands"
    ''' <summary>
    ''' Builds a fresh RelayCommand on each get. The command holds no state of its own, so separate
    ''' instances behave the same.
    ''' </summary>
    Public ReadOnly Property CancelCommand() As ICommand
        Get
            Return New RelayCommand(AddressOf OnCancel)
        End Get
    End Property

    ''' <summary>
    ''' The command parameter is not used.
    ''' </summary>
    Private Sub OnCancel(ByVal e As Object)
        ' Moving back is done by publishing NavigationManagerNavigateBackEvent with no payload.
        ' Whatever subscribes to that event performs the actual navigation.
        EventAggregatorservice.EventService.GetEvent(Of NavigationManagerNavigateBackEvent).Publish(Nothing)
    End Sub

    ''' <summary>
    ''' Starts twelve independent loads, one per ParticipantCommentType. They share only
    ''' m_Individual, m_FamilyID and p_IsChild, and each writes its own fields. Nothing here orders
    ''' them relative to each other.
    ''' </summary>
    Private Async Sub Initialize()
        ' All flags are raised before the first task starts. This way a callback that runs early
        ' cannot have its False overwritten by a later True.
        DemographicsIsCurrentlyRunning = True
        FamilyAssessmentIsCurrentlyRunning = True
        IncomeIsCurrentlyRunning = True
        HealthInformationIsCurrentlyRunning = True
        AnthroLabIsCurrentlyRunning = True
        EcoSocialIsCurrentlyRunning = True
        DietaryAssessmentIsCurrentlyRunning = True
        CertificationSummaryIsCurrentlyRunning = True
        ReferralProgramIsCurrentlyRunning = True
        NutritionEducationIsCurrentlyRunning = True
        BreastpumpIsCurrentlyRunning = True
        AssignedRiskIsCurrentlyRunning = True

        ' Read once and captured by every closure, so all twelve queries use the same child flag.
        Dim p_IsChild As Boolean = m_Individual.IsChild

        ' Health Info
        StartAsynchronousTasksWithCallBack(New Action() {
                Sub()
                    ' Queries one category at a time. The same type is passed here and used as the
                    ' lookup key below, so the returned result is expected to carry that key.
                    Dim dicComments = Model.Family.GetParticipantComments(m_FamilyID, m_Individual.ID, m_Individual.IsFosterChild, p_IsChild, ParticipantCommentType.Health)
                    ' A Nothing or empty result leaves the section disabled and its list Nothing.
                    ' The OnHealthNotesLoaded callback then clears the busy flag as usual.
                    If dicComments IsNot Nothing AndAlso dicComments.Count > 0 Then
                        Dim lstComments = New List(Of Model.CommentThread)
                        ' The section is enabled as soon as the result is non-empty, before the
                        ' thread count is checked. A Health key that maps to zero threads
                        ' therefore gives an enabled section with a Nothing list.
                        IsHealthInformationEnabled = True
                        lstComments.AddRange(dicComments(ParticipantCommentType.Health))
                        ' lstComments was just created, so it is never Nothing here and only the
                        ' count matters. For example, three Health threads give a list of three
                        ' ThreadedComments, while zero threads leave the field Nothing.
                        If lstComments IsNot Nothing AndAlso lstComments.Count > 0 Then
                            ' Each CommentThread is wrapped one-to-one in the same order, and the
                            ' field is replaced with the new list rather than appended to.
                            m_HealthInformationThreadedCommentsVM = lstComments.Select(Of ThreadedComments)(Function(_CT) New ThreadedComments(_CT)).ToList()
                        End If
                    End If
                End Sub}, AddressOf OnHealthNotesLoaded)

        ' Demographics
        StartAsynchronousTasksWithCallBack(New Action() {
                Sub()
                    ' Same flow as the health task, keyed by Demographics and finished by
                    ' OnDemographicsNotesLoaded.
                    Dim dicComments = Model.Family.GetParticipantComments(m_FamilyID, m_Individual.ID, m_Individual.IsFosterChild, p_IsChild, ParticipantCommentType.Demographics)
                    If dicComments IsNot Nothing AndAlso dicComments.Count > 0 Then
                        Dim lstComments = New List(Of Model.CommentThread)
                        IsDemographicsEnabled = True
                        lstComments.AddRange(dicComments(ParticipantCommentType.Demographics))
                        If lstComments IsNot Nothing AndAlso lstComments.Count > 0 Then
                            m_DemographicsThreadedCommentsVM = lstComments.Select(Of ThreadedComments)(Function(_CT) New ThreadedComments(_CT)).ToList()
                        End If
                    End If
                End Sub}, AddressOf OnDemographicsNotesLoaded)

        'Family Assessment
        StartAsynchronousTasksWithCallBack(New Action() {
                Sub()
                    ' Same flow, keyed by FamilyAssessment; it fills the FamilyAssessment members
                    ' and ends in OnFamilyAssessmentNotesLoaded.
                    Dim dicComments = Model.Family.GetParticipantComments(m_FamilyID, m_Individual.ID, m_Individual.IsFosterChild, p_IsChild, ParticipantCommentType.FamilyAssessment)
                    If dicComments IsNot Nothing AndAlso dicComments.Count > 0 Then
                        Dim lstComments = New List(Of Model.CommentThread)
                        IsFamilyAssessmentEnabled = True
                        lstComments.AddRange(dicComments(ParticipantCommentType.FamilyAssessment))
                        If lstComments IsNot Nothing AndAlso lstComments.Count > 0 Then
                            m_FamilyAssessmentThreadedCommentsVM = lstComments.Select(Of ThreadedComments)(Function(_CT) New ThreadedComments(_CT)).ToList()
                        End If
                    End If
                End Sub}, AddressOf OnFamilyAssessmentNotesLoaded)

        ' Income
        StartAsynchronousTasksWithCallBack(New Action() {
                Sub()
                    ' Income is the one section that assigns its list without checking the thread
                    ' count first.
                    Dim dicComments = Model.Family.GetParticipantComments(m_FamilyID, m_Individual.ID, m_Individual.IsFosterChild, p_IsChild, ParticipantCommentType.Income)
                    If dicComments IsNot Nothing AndAlso dicComments.Count > 0 Then
                        Dim lstComments = New List(Of Model.CommentThread)
                        IsIncomeEnabled = True
                        lstComments.AddRange(dicComments(ParticipantCommentType.Income))
                        ' If the Income key maps to zero threads, this stores an empty list.
                        ' IncomeThreadedCommentsVM is then empty where another section would be
                        ' Nothing, so its view has to handle both cases.
                        m_IncomeThreadedCommentsVM = lstComments.Select(Of ThreadedComments)(Function(_CT) New ThreadedComments(_CT)).ToList()
                    End If
                End Sub}, AddressOf OnIncomeNotesLoaded)

        ' Anthro Lab
        StartAsynchronousTasksWithCallBack(New Action() {
            Sub()
                ' Uses ParticipantCommentType.Anthro but fills the AnthroLab members and ends in
                ' OnAnthroNotesLoaded. The enum name and the property names differ, so keep them
                ' paired when editing.
                Dim dicComments = Model.Family.GetParticipantComments(m_FamilyID, m_Individual.ID, m_Individual.IsFosterChild, p_IsChild, ParticipantCommentType.Anthro)
                If dicComments IsNot Nothing AndAlso dicComments.Count > 0 Then
                    Dim lstComments = New List(Of Model.CommentThread)
                    IsAnthroLabEnabled = True
                    lstComments.AddRange(dicComments(ParticipantCommentType.Anthro))
                    If lstComments IsNot Nothing AndAlso lstComments.Count > 0 Then
                        m_AnthroLabThreadedCommentsVM = lstComments.Select(Of ThreadedComments)(Function(_CT) New ThreadedComments(_CT)).ToList()
                    End If
                End If
            End Sub}, AddressOf OnAnthroNotesLoaded)

        ' Eco Social
        StartAsynchronousTasksWithCallBack(New Action() {
            Sub()
                ' Keyed by EcoSocial; it fills m_EcoSocialThreadedCommentsVM and enables
                ' IsEcoSocialEnabled.
                Dim dicComments = Model.Family.GetParticipantComments(m_FamilyID, m_Individual.ID, m_Individual.IsFosterChild, p_IsChild, ParticipantCommentType.EcoSocial)
                If dicComments IsNot Nothing AndAlso dicComments.Count > 0 Then
                    Dim lstComments = New List(Of Model.CommentThread)
                    IsEcoSocialEnabled = True
                    lstComments.AddRange(dicComments(ParticipantCommentType.EcoSocial))
                    If lstComments IsNot Nothing AndAlso lstComments.Count > 0 Then
                        m_EcoSocialThreadedCommentsVM = lstComments.Select(Of ThreadedComments)(Function(_CT) New ThreadedComments(_CT)).ToList()
                    End If
                End If
            End Sub}, AddressOf OnEcoSocialNotesLoaded)

        'Dietary Assessment
        StartAsynchronousTasksWithCallBack(New Action() {
            Sub()
                ' The Dietary type feeds the DietaryAssessment members, and OnDietaryNotesLoaded
                ' ends this task.
                Dim dicComments = Model.Family.GetParticipantComments(m_FamilyID, m_Individual.ID, m_Individual.IsFosterChild, p_IsChild, ParticipantCommentType.Dietary)
                If dicComments IsNot Nothing AndAlso dicComments.Count > 0 Then
                    Dim lstComments = New List(Of Model.CommentThread)
                    IsDietaryAssessmentEnabled = True
                    lstComments.AddRange(dicComments(ParticipantCommentType.Dietary))
                    If lstComments IsNot Nothing AndAlso lstComments.Count > 0 Then
                        m_DietaryAssessmentThreadedCommentsVM = lstComments.Select(Of ThreadedComments)(Function(_CT) New ThreadedComments(_CT)).ToList()
                    End If
                End If
            End Sub}, AddressOf OnDietaryNotesLoaded)

        ' Certificaiton Summary
        StartAsynchronousTasksWithCallBack(New Action() {
            Sub()
                ' The CertificationSummary type is finished by OnCertificationNotesLoaded, whose
                ' name is shorter than the property it announces.
                Dim dicComments = Model.Family.GetParticipantComments(m_FamilyID, m_Individual.ID, m_Individual.IsFosterChild, p_IsChild, ParticipantCommentType.CertificationSummary)
                If dicComments IsNot Nothing AndAlso dicComments.Count > 0 Then
                    Dim lstComments = New List(Of Model.CommentThread)
                    IsCertificationSummaryEnabled = True
                    lstComments.AddRange(dicComments(ParticipantCommentType.CertificationSummary))
                    If lstComments IsNot Nothing AndAlso lstComments.Count > 0 Then
                        m_CertificationSummaryThreadedCommentsVM = lstComments.Select(Of ThreadedComments)(Function(_CT) New ThreadedComments(_CT)).ToList()
                    End If
                End If
            End Sub}, AddressOf OnCertificationNotesLoaded)

        'Referral Program
        StartAsynchronousTasksWithCallBack(New Action() {
            Sub()
                ' The ReferralProgram type fills the ReferralProgram members; its callback is
                ' OnReferralNotesLoaded.
                Dim dicComments = Model.Family.GetParticipantComments(m_FamilyID, m_Individual.ID, m_Individual.IsFosterChild, p_IsChild, ParticipantCommentType.ReferralProgram)
                If dicComments IsNot Nothing AndAlso dicComments.Count > 0 Then
                    Dim lstComments = New List(Of Model.CommentThread)
                    IsReferralProgramEnabled = True
                    lstComments.AddRange(dicComments(ParticipantCommentType.ReferralProgram))
                    If lstComments IsNot Nothing AndAlso lstComments.Count > 0 Then
                        m_ReferralProgramThreadedCommentsVM = lstComments.Select(Of ThreadedComments)(Function(_CT) New ThreadedComments(_CT)).ToList()
                    End If
                End If
            End Sub}, AddressOf OnReferralNotesLoaded)

        'Nutrition Education
        StartAsynchronousTasksWithCallBack(New Action() {
            Sub()
                ' The NutritionEducation type, with identical names across the enum, fields and
                ' callback.
                Dim dicComments = Model.Family.GetParticipantComments(m_FamilyID, m_Individual.ID, m_Individual.IsFosterChild, p_IsChild, ParticipantCommentType.NutritionEducation)
                If dicComments IsNot Nothing AndAlso dicComments.Count > 0 Then
                    Dim lstComments = New List(Of Model.CommentThread)
                    IsNutritionEducationEnabled = True
                    lstComments.AddRange(dicComments(ParticipantCommentType.NutritionEducation))
                    If lstComments IsNot Nothing AndAlso lstComments.Count > 0 Then
                        m_NutritionEducationThreadedCommentsVM = lstComments.Select(Of ThreadedComments)(Function(_CT) New ThreadedComments(_CT)).ToList()
                    End If
                End If
            End Sub}, AddressOf OnNutritionEducationNotesLoaded)

        'Breastpump
        StartAsynchronousTasksWithCallBack(New Action() {
            Sub()
                ' Keyed by Breastpump; it follows the same enable-then-count rule as the health
                ' task.
                Dim dicComments = Model.Family.GetParticipantComments(m_FamilyID, m_Individual.ID, m_Individual.IsFosterChild, p_IsChild, ParticipantCommentType.Breastpump)
                If dicComments IsNot Nothing AndAlso dicComments.Count > 0 Then
                    Dim lstComments = New List(Of Model.CommentThread)
                    IsBreastpumpEnabled = True
                    lstComments.AddRange(dicComments(ParticipantCommentType.Breastpump))
                    If lstComments IsNot Nothing AndAlso lstComments.Count > 0 Then
                        m_BreastpumpThreadedCommentsVM = lstComments.Select(Of ThreadedComments)(Function(_CT) New ThreadedComments(_CT)).ToList()
                    End If
                End If
            End Sub}, AddressOf OnBreastpumpNotesLoaded)

        'Assigned Risk
        StartAsynchronousTasksWithCallBack(New Action() {
            Sub()
                ' Last task started. Nothing in this method waits on any of the tasks, so
                ' Initialize returns once all twelve have been handed to
                ' StartAsynchronousTasksWithCallBack.
                Dim dicComments = Model.Family.GetParticipantComments(m_FamilyID, m_Individual.ID, m_Individual.IsFosterChild, p_IsChild, ParticipantCommentType.AssignedRisk)
                If dicComments IsNot Nothing AndAlso dicComments.Count > 0 Then
                    Dim lstComments = New List(Of Model.CommentThread)
                    IsAssignedRiskEnabled = True
                    lstComments.AddRange(dicComments(ParticipantCommentType.AssignedRisk))
                    If lstComments IsNot Nothing AndAlso lstComments.Count > 0 Then
                        ' As in the other sections, a non-empty AssignedRisk result with zero
                        ' threads leaves IsAssignedRiskEnabled True and this field Nothing.
                        m_AssignedRiskThreadedCommentsVM = lstComments.Select(Of ThreadedComments)(Function(_CT) New ThreadedComments(_CT)).ToList()
                    End If
                End If
            End Sub}, AddressOf OnAssignedRiskNotesLoaded)


    End Sub
#End Region
End Class
