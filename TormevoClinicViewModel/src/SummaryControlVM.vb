' Backs one summary entry for a participant or a family by holding a ContactSummary whose URL key
' names a target screen and exposing a Navigate command for it. The command's can-execute check
' maps that URL key to a security task and asks SecurityManager for access. The execute handler
' maps the command parameter to one private helper. Each helper checks
' ParticipantServicesNavigationManager.Current for a current individual or family, sometimes also
' IsChild or IsWoman, and if the check passes it publishes a view name through the event
' aggregator. Each constructor sets only one of the selected applicant or family and leaves the
' other Nothing.
Imports System.Windows.Input
Imports System.Windows
Imports Microsoft.Practices.Composite.Events
Imports Tormevo.Framework
Imports Tormevo.Clinic.ViewModel.Events
Imports Tormevo.Model

Public Class SummaryControlVM
    Inherits ViewModelBase


#Region "ContactSummaryObject"
    ''' <summary>
    ''' Starts as a new instance so CanExecuteNavigateCommand has an object to read IsURLAvailable
    ''' from before any summary is assigned.
    ''' </summary>
    Private m_ContactSummary As New ContactSummary

    Public Property ContactSummary As ContactSummary
        Get
            Return m_ContactSummary
        End Get
        Set(ByVal value As ContactSummary)
            m_ContactSummary = value
        End Set
    End Property
#End Region

#Region "CurrentIndividualProperty"
    ''' <summary>
    ''' Set only by the Individual constructor. The navigation helpers below read the navigation
    ''' manager's current individual, not this field.
    ''' </summary>
    Private m_SelectedApplicant As Tormevo.Model.Individual = Nothing
    Public ReadOnly Property SelectedApplicant() As Tormevo.Model.Individual
        Get
            Return m_SelectedApplicant
        End Get
    End Property
#End Region

#Region "CurrentFamilyProperty"
    ''' <summary>
    ''' Set only by the Family constructor and, like the applicant field, not read by any navigation
    ''' helper.
    ''' </summary>
    Private m_SelectedFamily As Tormevo.Model.Family = Nothing
    Public ReadOnly Property SelectedFamily() As Tormevo.Model.Family
        Get
            Return m_SelectedFamily
        End Get
    End Property
#End Region

#Region "Constructors"
    ''' <summary>
    ''' A view model built this way has SelectedFamily as Nothing.
    ''' </summary>
    Public Sub New(ByVal _Individual As Individual)
        m_SelectedApplicant = _Individual
    End Sub

    ''' <summary>
    ''' A view model built this way has SelectedApplicant as Nothing.
    ''' </summary>
    Public Sub New(ByVal _Family As Family)
        m_SelectedFamily = _Family
    End Sub

#End Region

    ''' <summary>
    ''' Each read of this property builds a new RelayCommand. The can-execute check ignores its
    ''' parameter and reads ContactSummary.URL, but OnNavigate acts on the parameter, so the bound
    ''' parameter and the URL must hold the same key for the permission check to guard the action
    ''' that runs.
    ''' </summary>
    Public ReadOnly Property Navigate() As ICommand
        Get
            Return New RelayCommand(New Action(Of Object)(AddressOf Me.OnNavigate), New Predicate(Of Object)(AddressOf Me.CanExecuteNavigateCommand))
        End Get
    End Property

    ''' <summary>
    ''' Returns False when no URL is available or the URL matches none of the twelve keys below.
    ''' Otherwise the result comes from SecurityManager.HasAccess for the matching task.
    ''' </summary>
    Private Function CanExecuteNavigateCommand(ByVal Path As Object) As Boolean
        If Me.ContactSummary.IsURLAvailable Then
            Select Case Me.ContactSummary.URL
                ' Anthropometric and BioChemical check the same task, and both of their helpers
                ' publish LabView.
                Case "Anthropometric"
                    Return SecurityManager.HasAccess(SecurityTask.ClinicalAnthropometricVitals, True)
                Case "BioChemical"
                    Return SecurityManager.HasAccess(SecurityTask.ClinicalAnthropometricVitals, True)
                Case "DietaryContact"
                    Return SecurityManager.HasAccess(SecurityTask.Diet24Hour, True)
                Case "SocialContact"
                    Return SecurityManager.HasAccess(SecurityTask.Acculturation, True)
                Case "ReferralContact"
                    Return SecurityManager.HasAccess(SecurityTask.Referral, True)
                Case "EditNutritionalEducation"
                    Return SecurityManager.HasAccess(SecurityTask.NutritionalEducation, True)
                Case "CarePlanGoals"
                    Return SecurityManager.HasAccess(SecurityTask.CarePlanGoals, True)
                ' Example: the URL "IncomeContact" is allowed through AlterAddFamilyData, and the
                ' parameter "IncomeContact" runs VerifyIncome, which publishes IncomeOverview.
                Case "IncomeContact"
                    Return SecurityManager.HasAccess(SecurityTask.AlterAddFamilyData, True)
                Case "Pregnancy"
                    Return SecurityManager.HasAccess(SecurityTask.IndividualMedical, True)
                Case "PregnancyOutcome"
                    Return SecurityManager.HasAccess(SecurityTask.Health, True)
                Case "RiskContact"
                    Return SecurityManager.HasAccess(SecurityTask.ClinicalRisk, True)
                Case "ImmunizationContact"
                    Return SecurityManager.HasAccess(SecurityTask.NICWICImmunization, True)
            End Select
        End If

        ' Reached when IsURLAvailable is False or the URL has no case, so the command stays
        ' disabled.
        Return False

    End Function

    ''' <summary>
    ''' Path.ToString throws if the parameter is Nothing. A string that matches no case falls to
    ''' Case Else and does nothing.
    ''' </summary>
    Private Sub OnNavigate(ByVal Path As Object)
        ' Call into the NavManager to change our current page
        Select Case Path.ToString()
            Case "Anthropometric"
                EditAnthropometric()
            Case "BioChemical"
                OnBioChemicalContacts()
            Case "DietaryContact"
                OnDietaryContact()
            Case "SocialContact"
                OnSocialContact()
            Case "ReferralContact"
                OnReferralContact()
            Case "EditNutritionalEducation"
                EditNutritionalEducation()
            Case "CarePlanGoals"
                CarePlanGoals()
            Case "IncomeContact"
                VerifyIncome()
            Case "Pregnancy"
                EditPregnancy()
            Case "PregnancyOutcome"
                ChildHealth()
            Case "RiskContact"
                OnRiskContact()
            Case "ImmunizationContact"
                OnImmunizationContact()
            Case Else
                ' no op
        End Select
    End Sub

    ''' <summary>
    ''' Publishes only when a current individual exists and IsChild is true. Otherwise it returns
    ''' silently, so executing the command has no visible effect.
    ''' </summary>
    Private Sub ChildHealth()
        ' AndAlso short-circuits, so IsChild is never read when there is no current individual.
        If ParticipantServicesNavigationManager.Current.CurrentIndividual IsNot Nothing AndAlso ParticipantServicesNavigationManager.Current.CurrentIndividual().IsChild Then
            ' Uses the navigate-and-forward-back event, unlike the referral, education and goals
            ' helpers, which use ParticipantServicesNavigateEvent.
            EventAggregatorservice.EventService.GetEvent(Of ParticipantServicesNavigateAndForwardBackEvent)().Publish(CType("ChildHealthView", NavMgrNavigationPayload))
        Else
            Return
        End If
    End Sub

    ''' <summary>
    ''' Same pattern as ChildHealth, but gated on IsWoman instead of IsChild.
    ''' </summary>
    Private Sub EditPregnancy()
        If ParticipantServicesNavigationManager.Current.CurrentIndividual IsNot Nothing AndAlso ParticipantServicesNavigationManager.Current.CurrentIndividual().IsWoman Then
            EventAggregatorservice.EventService.GetEvent(Of ParticipantServicesNavigateAndForwardBackEvent)().Publish(CType("PregnancyView", NavMgrNavigationPayload))
        Else
            Return
        End If
    End Sub


    ''' <summary>
    ''' Gated on IsChild, like ChildHealth, so an adult current individual produces no navigation.
    ''' </summary>
    Private Sub OnImmunizationContact()
        If ParticipantServicesNavigationManager.Current.CurrentIndividual IsNot Nothing AndAlso ParticipantServicesNavigationManager.Current.CurrentIndividual().IsChild Then
            EventAggregatorservice.EventService.GetEvent(Of ParticipantServicesNavigateAndForwardBackEvent)().Publish(CType("ImmunizationContactView", NavMgrNavigationPayload))
        Else
            Return
        End If
    End Sub

    ''' <summary>
    ''' Needs only a current individual, with no age or sex condition.
    ''' </summary>
    Private Sub OnRiskContact()
        If ParticipantServicesNavigationManager.Current.CurrentIndividual IsNot Nothing Then
            EventAggregatorservice.EventService.GetEvent(Of ParticipantServicesNavigateAndForwardBackEvent)().Publish(CType("RiskContactView", NavMgrNavigationPayload))
        Else
            Return
        End If
    End Sub


    ''' <summary>
    ''' Publishes LabView, the same target as OnBioChemicalContacts.
    ''' </summary>
    Private Sub EditAnthropometric()
        If ParticipantServicesNavigationManager.Current.CurrentIndividual IsNot Nothing Then
            EventAggregatorservice.EventService.GetEvent(Of ParticipantServicesNavigateAndForwardBackEvent)().Publish(CType("LabView", NavMgrNavigationPayload))
        Else
            Return
        End If
    End Sub

    ''' <summary>
    ''' Identical in effect to EditAnthropometric: both publish LabView.
    ''' </summary>
    Private Sub OnBioChemicalContacts()
        If ParticipantServicesNavigationManager.Current.CurrentIndividual IsNot Nothing Then
            EventAggregatorservice.EventService.GetEvent(Of ParticipantServicesNavigateAndForwardBackEvent)().Publish(CType("LabView", NavMgrNavigationPayload))
        Else
            Return
        End If
    End Sub

    ''' <summary>
    ''' Publishes "DietaryContact" as the view name, without the View suffix most other targets
    ''' carry.
    ''' </summary>
    Private Sub OnDietaryContact()
        If ParticipantServicesNavigationManager.Current.CurrentIndividual IsNot Nothing Then
            EventAggregatorservice.EventService.GetEvent(Of ParticipantServicesNavigateAndForwardBackEvent)().Publish(CType("DietaryContact", NavMgrNavigationPayload))
        Else
            Return
        End If

    End Sub

    Private Sub OnSocialContact()
        If ParticipantServicesNavigationManager.Current.CurrentIndividual IsNot Nothing Then
            EventAggregatorservice.EventService.GetEvent(Of ParticipantServicesNavigateAndForwardBackEvent)().Publish(CType("SocialContactView", NavMgrNavigationPayload))
        Else
            Return
        End If

    End Sub

    ''' <summary>
    ''' Checks CurrentFamily rather than CurrentIndividual, and publishes through
    ''' ParticipantServicesNavigateEvent instead of the forward/back event.
    ''' </summary>
    Private Sub OnReferralContact()
        If ParticipantServicesNavigationManager.Current.CurrentFamily IsNot Nothing Then
            Dim navigateEvent As ParticipantServicesNavigateEvent = EventAggregatorservice.EventService.GetEvent(Of ParticipantServicesNavigateEvent)()
            navigateEvent.Publish(CType("ReferralContact", NavMgrNavigationPayload))
        Else
            Return
        End If
    End Sub

    ''' <summary>
    ''' Checks an individual but publishes through the plain ParticipantServicesNavigateEvent, like
    ''' the referral and goals helpers.
    ''' </summary>
    Private Sub EditNutritionalEducation()
        If ParticipantServicesNavigationManager.Current.CurrentIndividual IsNot Nothing Then
            Dim navigateEvent As ParticipantServicesNavigateEvent = EventAggregatorservice.EventService.GetEvent(Of ParticipantServicesNavigateEvent)()
            navigateEvent.Publish(CType("NutritionEducationContactView", NavMgrNavigationPayload))
        Else
            Return
        End If

    End Sub

    ''' <summary>
    ''' Family-gated like OnReferralContact, and publishes MaintainGoals through the plain navigate
    ''' event.
    ''' </summary>
    Private Sub CarePlanGoals()
        If ParticipantServicesNavigationManager.Current.CurrentFamily IsNot Nothing Then
            Dim navigateEvent As ParticipantServicesNavigateEvent = EventAggregatorservice.EventService.GetEvent(Of ParticipantServicesNavigateEvent)()
            navigateEvent.Publish(CType("MaintainGoals", NavMgrNavigationPayload))
        Else
            Return
        End If
    End Sub

    ''' <summary>
    ''' Its permission check uses the family-data task, but the guard here tests only for a current
    ''' individual before it publishes IncomeOverview.
    ''' </summary>
    Private Sub VerifyIncome()
        If ParticipantServicesNavigationManager.Current.CurrentIndividual IsNot Nothing Then
            EventAggregatorservice.EventService.GetEvent(Of ParticipantServicesNavigateAndForwardBackEvent)().Publish(CType("IncomeOverview", NavMgrNavigationPayload))
        Else
            Return
        End If
    End Sub

End Class
