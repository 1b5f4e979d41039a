' Supports a summary panel that shows when various contacts were last recorded and lets the user
' jump to the screen behind each one. ContactDetail is a plain row object whose Status setter also
' picks a display color. ContactSummaryControlVM exposes one Navigate command. Its can-execute
' side checks SecurityManager access for the route named by ContactSummary.URL, while its execute
' side maps the command parameter to a handler. Most handlers first publish the selected applicant
' through UpdateCurrentApplicantEvent, then publish a view name to navigate to, but only when the
' navigation manager has a current individual or family.
Imports System.Windows
Imports System.Printing
Imports Tormevo.Clinic.Model
Imports Tormevo.Model
Imports Tormevo.Framework

''' <summary>
''' This is just the model in the MVVM pattern for an individual or family contact
''' </summary>
Public Class ContactDetail
#Region "Private Variables"

  Private m_RiskFactor As String
  Private m_Detail As String
  Private m_Status As String
  ''' <summary>
  ''' Color name used until Status is assigned, and the fallback for any status not listed.
  ''' </summary>
  Private m_StatusColor As String = "Black"

#End Region

#Region "Public Properties"

  Public Property RiskFactor() As String
    Get
      Return m_RiskFactor
    End Get
    Set(ByVal Value As String)
      m_RiskFactor = Value
    End Set
  End Property

  Public Property Detail() As String
    Get
      Return m_Detail
    End Get
    Set(ByVal Value As String)
      m_Detail = Value
    End Set
  End Property

  ''' <summary>
  ''' The value is stored wrapped in parentheses for display, while the color is chosen from the raw
  ''' value. "Kept" is stored as "(Kept)" with DarkGreen, "Not Kept" gives Red, and anything
  ''' unlisted, such as "Pending", gives Black. Reading Status back returns the wrapped form, so
  ''' assigning that read value again lands in Case Else.
  ''' </summary>
  Public Property Status() As String
    Get
      Return m_Status
    End Get
    Set(ByVal Value As String)
      m_Status = "(" + Value + ")"
      Select Case Value
        Case "Kept"
          StatusColor = "DarkGreen"
        Case "Not Kept"
          StatusColor = "Red"
        Case "Scheduled"
          StatusColor = "DarkBlue"
        Case "Completed"
          StatusColor = "DarkGreen"
        Case "Refused"
          StatusColor = "Red"
        Case "Missed"
          StatusColor = "Red"
        Case "Assigned"
          StatusColor = "DarkBlue"
        Case "Progressing"
          StatusColor = "DarkBlue"
        Case "Completed (Inappropriate)"
          StatusColor = "DarkGreen"

        Case Else
          StatusColor = "Black"
      End Select

    End Set
  End Property

  ''' <summary>
  ''' Because the setter always adds parentheses, this is true after any assignment to Status. That
  ''' includes Nothing or an empty string, both of which are stored as "()".
  ''' </summary>
  Public ReadOnly Property IsStatusSet() As Boolean
    Get
      Return Not (String.IsNullOrEmpty(m_Status))
    End Get
  End Property

  ''' <summary>
  ''' Unlike IsStatusSet, this reflects the raw value, so it is false for Nothing or an empty
  ''' string.
  ''' </summary>
  Public ReadOnly Property IsRiskFactorSet() As Boolean
    Get
      Return Not (String.IsNullOrEmpty(m_RiskFactor))
    End Get
  End Property

  Public Property StatusColor() As String
    Get
      Return m_StatusColor
    End Get
    Set(ByVal value As String)
      m_StatusColor = value
    End Set
  End Property

#End Region
End Class

''' <summary>
''' This is the view model for the contact summary control which displays the last
''' time various things were done (contacts)
''' </summary>
Public Class ContactSummaryControlVM
  Inherits ViewModelBase
#Region " Private Variables "
  ''' <summary>
  ''' Source of the URL that CanExecuteNavigateCommand checks. It starts as a new instance, so that
  ''' check meets Nothing only if the setter assigns it.
  ''' </summary>
  Private m_ContactSummary As New ContactSummary
  ''' <summary>
  ''' Only one of these two is set, by whichever constructor was used; the parameterless constructor
  ''' leaves both Nothing.
  ''' </summary>
  Private m_SelectedApplicant As Individual = Nothing
  Private m_SelectedFamily As Model.Family = Nothing

#End Region


#Region "Properties"

  Public Property ContactSummary() As ContactSummary
    Get
      Return m_ContactSummary
    End Get
    Set(ByVal Value As ContactSummary)
      m_ContactSummary = Value
    End Set
  End Property

  Public ReadOnly Property SelectedApplicant() As Individual
    Get
      Return m_SelectedApplicant
    End Get
  End Property

  Public ReadOnly Property SelectedFamily() As Family
    Get
      Return m_SelectedFamily
    End Get
  End Property


#End Region

#Region "Public Methods"

  Public Sub New(ByVal _Individual As Individual)
    m_SelectedApplicant = _Individual
  End Sub

  Public Sub New(ByVal _Family As Model.Family)
    m_SelectedFamily = _Family
  End Sub

  Public Sub New()
    ' Do nothing but be default constructable so I can use this in xaml.
  End Sub

#End Region

#Region "command/relaycommands"

  ''' <summary>
  ''' A new RelayCommand is created on every read, pairing OnNavigate with the permission check
  ''' below.
  ''' </summary>
  Public ReadOnly Property Navigate() As System.Windows.Input.ICommand
    Get
      Return New RelayCommand(AddressOf OnNavigate, AddressOf CanExecuteNavigateCommand)
    End Get
  End Property

  ''' <summary>
  ''' The result depends on ContactSummary.URL, not on the Path argument, so the enabled state
  ''' follows the summary whatever parameter the view passes. It is false when no URL is available,
  ''' for any URL not listed, and for EditApplicant with no selected applicant. EditApplicant checks
  ''' a different access number for a child than for anyone else. Every listed case passes True as
  ''' the second argument to SecurityManager.HasAccess.
  ''' </summary>
  Private Function CanExecuteNavigateCommand(Path As Object) As Boolean
    Dim CanExecute As Boolean


    If Me.ContactSummary.IsURLAvailable Then
      Select Case Me.ContactSummary.URL
        Case "Anthropometric"
          CanExecute = SecurityManager.HasAccess(10010, True)
        Case "BioChemical"
          CanExecute = SecurityManager.HasAccess(10010, True)
        Case "CarePlanGoals"
          CanExecute = SecurityManager.HasAccess(10021, True)
        Case "DietaryContact" ' view contacts
          CanExecute = SecurityManager.HasAccess(10012, True)
        Case "EditApplicant"
          If (m_SelectedApplicant IsNot Nothing) Then
            If (m_SelectedApplicant.IsChild) Then
              CanExecute = SecurityManager.HasAccess(10006, True)
            Else
              CanExecute = SecurityManager.HasAccess(10007, True)
            End If
          End If
        Case "EditNutritionalEducation"
          CanExecute = SecurityManager.HasAccess(10023, True)
        Case "FamilyView"
          CanExecute = SecurityManager.HasAccess(10002, True)
        Case "FamilyAssessmentContact"
          CanExecute = SecurityManager.HasAccess(10003, True)
        Case "SocialContact"  ' View Social History
          CanExecute = SecurityManager.HasAccess(10011, True)
        Case "ReferralContact"
          CanExecute = SecurityManager.HasAccess(10022, True)
        Case "IncomeContact"
          CanExecute = SecurityManager.HasAccess(10005, True)
        Case "Pregnancy"
          CanExecute = SecurityManager.HasAccess(10009, True)
        Case "PregnancyOutcome"
          CanExecute = SecurityManager.HasAccess(10008, True)
        Case "RiskContact"
          CanExecute = SecurityManager.HasAccess(10013, True)
        Case "ImmunizationContact"
          CanExecute = SecurityManager.HasAccess(10017, True)
        Case "CertificationSignature"
          CanExecute = SecurityManager.HasAccess(10113, True)
        Case Else
      End Select
    End If
    Return CanExecute
  End Function

  ''' <summary>
  ''' Path must be non-null, since ToString is called on it. Anthropometric and BioChemical both end
  ''' at LabView, and PregnancyOutcome goes through ChildHealth. Keys without a case,
  ''' CertificationSignature among them, are passed unchanged as the view name to DoNavigate.
  ''' </summary>
  Private Sub OnNavigate(ByVal Path As Object)
    Select Case Path.ToString()
      Case "Anthropometric"
        EditAnthropometric()
      Case "BioChemical"
        OnBioChemicalContacts()
      Case "CarePlanGoals"
        CarePlanGoals()
      Case "DietaryContact"
        OnDietaryContact()
      Case "EditApplicant"
        OnEditApplicant()
      Case "EditNutritionalEducation"
        EditNutritionalEducation()
      Case "FamilyView"
        OnFamilyDemographicsView()
      Case "FamilyAssessmentContact"
        OnFamilyAssessmentContact()
      Case "SocialContact"
        OnSocialContact()
      Case "ReferralContact"
        OnReferralContact()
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
        Me.DoNavigate(Path.ToString)
    End Select
  End Sub

  ''' <summary>
  ''' The selected applicant is published before a view is chosen. The child/woman choice then reads
  ''' the navigation manager's CurrentIndividual rather than m_SelectedApplicant, after that publish
  ''' has been made. Most handlers below follow the same publish-then-check order.
  ''' </summary>
  Private Sub OnEditApplicant()
    ' There is no contact for update applicant information, the last modified
    ' date is inside the individual
    EventAggregatorservice.EventService.GetEvent(Of Events.UpdateCurrentApplicantEvent).Publish(m_SelectedApplicant)

    If ParticipantServicesNavigationManager.Current.CurrentIndividual IsNot Nothing Then
      If ParticipantServicesNavigationManager.Current.CurrentIndividual.IsChild Then
        EventAggregatorservice.EventService.GetEvent(Of Events.ParticipantServicesNavigateAndForwardBackEvent).Publish("EditChild")
      Else
        EventAggregatorservice.EventService.GetEvent(Of Events.ParticipantServicesNavigateAndForwardBackEvent).Publish("EditWoman")
      End If
    End If

  End Sub

  ''' <summary>
  ''' Navigates only for a child; for anyone else the applicant is still published but no view is
  ''' requested.
  ''' </summary>
  Private Sub ChildHealth()
    EventAggregatorservice.EventService.GetEvent(Of Events.UpdateCurrentApplicantEvent).Publish(m_SelectedApplicant)

    If ParticipantServicesNavigationManager.Current.CurrentIndividual IsNot Nothing _
      AndAlso ParticipantServicesNavigationManager.Current.CurrentIndividual.IsChild Then
      EventAggregatorservice.EventService.GetEvent(Of Events.ParticipantServicesNavigateAndForwardBackEvent).Publish("ChildHealthView")
    End If
  End Sub

  ''' <summary>
  ''' Same pattern, but only a current individual flagged IsWoman reaches PregnancyView.
  ''' </summary>
  Private Sub EditPregnancy()
    ' Need to check it the current individual is a Pregnancy
    EventAggregatorservice.EventService.GetEvent(Of Events.UpdateCurrentApplicantEvent).Publish(m_SelectedApplicant)

    If ParticipantServicesNavigationManager.Current.CurrentIndividual IsNot Nothing _
      AndAlso ParticipantServicesNavigationManager.Current.CurrentIndividual.IsWoman Then
      EventAggregatorservice.EventService.GetEvent(Of Events.ParticipantServicesNavigateAndForwardBackEvent).Publish("PregnancyView")
    End If
  End Sub

  ''' <summary>
  ''' Child-only, like ChildHealth.
  ''' </summary>
  Private Sub OnImmunizationContact()
    EventAggregatorservice.EventService.GetEvent(Of Events.UpdateCurrentApplicantEvent).Publish(m_SelectedApplicant)

    If ParticipantServicesNavigationManager.Current.CurrentIndividual IsNot Nothing _
    AndAlso ParticipantServicesNavigationManager.Current.CurrentIndividual.IsChild Then
      EventAggregatorservice.EventService.GetEvent(Of Events.ParticipantServicesNavigateAndForwardBackEvent).Publish("ImmunizationContactView")
    End If

  End Sub

  ''' <summary>
  ''' Navigates for any current individual, child or not.
  ''' </summary>
  Private Sub OnRiskContact()
    EventAggregatorservice.EventService.GetEvent(Of Events.UpdateCurrentApplicantEvent).Publish(m_SelectedApplicant)

    If ParticipantServicesNavigationManager.Current.CurrentIndividual IsNot Nothing Then
      EventAggregatorservice.EventService.GetEvent(Of Events.ParticipantServicesNavigateAndForwardBackEvent).Publish("RiskContactView")
    End If
  End Sub

  ''' <summary>
  ''' Identical to OnBioChemicalContacts; both request LabView.
  ''' </summary>
  Private Sub EditAnthropometric()
    EventAggregatorservice.EventService.GetEvent(Of Events.UpdateCurrentApplicantEvent).Publish(m_SelectedApplicant)

    If ParticipantServicesNavigationManager.Current.CurrentIndividual IsNot Nothing Then
      EventAggregatorservice.EventService.GetEvent(Of Events.ParticipantServicesNavigateAndForwardBackEvent).Publish("LabView")
    End If
  End Sub

  Private Sub OnBioChemicalContacts()
    EventAggregatorservice.EventService.GetEvent(Of Events.UpdateCurrentApplicantEvent).Publish(m_SelectedApplicant)

    If ParticipantServicesNavigationManager.Current.CurrentIndividual IsNot Nothing Then
      EventAggregatorservice.EventService.GetEvent(Of Events.ParticipantServicesNavigateAndForwardBackEvent).Publish("LabView")
    End If
  End Sub

  Private Sub OnDietaryContact()
    EventAggregatorservice.EventService.GetEvent(Of Events.UpdateCurrentApplicantEvent).Publish(m_SelectedApplicant)

    If ParticipantServicesNavigationManager.Current.CurrentIndividual IsNot Nothing Then
      EventAggregatorservice.EventService.GetEvent(Of Events.ParticipantServicesNavigateAndForwardBackEvent).Publish("DietaryContact")
    End If
  End Sub

  ''' <summary>
  ''' Unlike the handlers above, no applicant is published, so the current individual is left as it
  ''' is. A current individual is still required, even though the target is family-level.
  ''' </summary>
  Private Sub OnFamilyAssessmentContact()
    If ParticipantServicesNavigationManager.Current.CurrentIndividual IsNot Nothing Then
      EventAggregatorservice.EventService.GetEvent(Of Events.ParticipantServicesNavigateAndForwardBackEvent).Publish("FamilyAssessmentContact")
    End If
  End Sub

  Private Sub OnFamilyDemographicsView()
    If ParticipantServicesNavigationManager.Current.CurrentIndividual IsNot Nothing Then
      EventAggregatorservice.EventService.GetEvent(Of Events.ParticipantServicesNavigateAndForwardBackEvent).Publish("FamilyView")
    End If
  End Sub

  Private Sub OnSocialContact()
    EventAggregatorservice.EventService.GetEvent(Of Events.UpdateCurrentApplicantEvent).Publish(m_SelectedApplicant)

    If ParticipantServicesNavigationManager.Current.CurrentIndividual IsNot Nothing Then
      EventAggregatorservice.EventService.GetEvent(Of Events.ParticipantServicesNavigateAndForwardBackEvent).Publish("SocialContactView")
    End If
  End Sub

  ''' <summary>
  ''' Requires a current family rather than an individual, and uses the plain navigate event instead
  ''' of the forward/back one, as EditNutritionalEducation and CarePlanGoals also do.
  ''' </summary>
  Private Sub OnReferralContact()
    If ParticipantServicesNavigationManager.Current.CurrentFamily IsNot Nothing Then
      With EventAggregatorservice.EventService.GetEvent(Of Events.ParticipantServicesNavigateEvent)
        .Publish("ReferralContact")
      End With
    End If

  End Sub

  Private Sub EditNutritionalEducation()

    If ParticipantServicesNavigationManager.Current.CurrentFamily IsNot Nothing Then
      With EventAggregatorservice.EventService.GetEvent(Of Events.ParticipantServicesNavigateEvent)
        .Publish("NutritionEducationContactView")
      End With

    End If
  End Sub

  Private Sub CarePlanGoals()
    If ParticipantServicesNavigationManager.Current.CurrentFamily IsNot Nothing Then
      With EventAggregatorservice.EventService.GetEvent(Of Events.ParticipantServicesNavigateEvent)
        .Publish("MaintainGoals")
      End With

    End If
  End Sub

  ''' <summary>
  ''' No applicant is published here either, and a current individual is required.
  ''' </summary>
  Private Sub VerifyIncome()

    If ParticipantServicesNavigationManager.Current.CurrentIndividual IsNot Nothing Then
      EventAggregatorservice.EventService.GetEvent(Of Events.ParticipantServicesNavigateAndForwardBackEvent).Publish("IncomeOverview")
    End If
  End Sub

  ''' <summary>
  ''' Fallback for unmatched keys: the key itself becomes the view name on the plain navigate event.
  ''' Nothing is published when there is no current individual.
  ''' </summary>
  Private Sub DoNavigate(ByVal NavigateTo As String)
    If ParticipantServicesNavigationManager.Current.CurrentIndividual IsNot Nothing Then
      EventAggregatorservice.EventService.GetEvent(Of Events.ParticipantServicesNavigateEvent).Publish(NavigateTo)
    End If
  End Sub

#End Region

End Class
