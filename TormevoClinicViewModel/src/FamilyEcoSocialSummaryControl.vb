' Backs the eco-social assessment summary for the individual on one application, who is either a
' child or a woman. The constructor stores the application and the navigation manager's current
' family. Initilaize then chooses the social contact: it uses the application's existing one when
' SocialContactID is positive, or otherwise keeps empty placeholders for both kinds. It also sets
' IsWoman and snapshots existing values into the m_Origi fields. Editable properties write
' straight into the chosen model contact, raise PropertyChanged and set PageIsDirty, and questions
' asked of both kinds branch on IsWoman. Family-level answers go through Family, which re-reads
' the family from Model.Cache on every access.
Imports System.Collections.ObjectModel
Imports System.Windows.Input
Imports Tormevo.Clinic.ViewModel.Events

Public Class FamilyEcoSocialSummaryControl
    Inherits ViewModelBase
    ''' <summary>
    ''' Exposed through RiskContentControls; swapping the collection through its setter raises no
    ''' notification.
    ''' </summary>
    Private m_RiskContentControls As New ObservableCollection(Of RiskContentControl)
    Private m_Type As String
    Private m_URL As String
    Private m_IsContactVisible As Boolean = True
    Private m_ChildSocialContact As Model.ChildSocialContact
    Private m_WomanSocialContact As Model.WomanSocialContact
    Private m_TVVideoViewing As Lookup.TVVideoViewing
    Private m_PhysicalActivity As Lookup.PhysicalActivity
    Private m_Application As Model.Application
    Private m_Family As Model.Family
    Private m_IsWoman As Boolean = False
    Private m_ScanningDialogsVM As New ScanningDialogsControlVM
    Private m_IsValidationActive As Boolean
    Private m_SocialContactHistory As SocialContactHistoryVM
    Private m_Fosterchild As Model.Child
    Private m_Isfoster As Boolean
    Private m_ViewDocument As Boolean
    Private m_IsParticipantInDayCareNo As Boolean
    ''' <summary>
    ''' Snapshots filled by CopyValuesTo in Initilaize for an existing contact; for a new contact
    ''' they stay default-constructed.
    ''' </summary>
    Private m_OrigiChildSocialContact As New Model.ChildSocialContact()
    Private m_OrigiWomanSocialContact As New Model.WomanSocialContact()
    Private m_IsFosterFamily As Boolean
    Private m_HasWaterSupply As Boolean
    Private m_IsFoodStamps As Boolean

    Protected ReadOnly Property Family As Model.Family
        Get
            If Not m_Family Is Nothing Then
                ' Refreshes m_Family by ID on every read, so code that calls Family and then uses
                ' m_Family, as the assessment properties below do, works with the refreshed
                ' instance. With no current family this returns Nothing.
                m_Family = Model.Cache.Retrieve(Of Model.Family)(m_Family.ID)
            End If
            Return m_Family
        End Get
    End Property

    Public Property IsFoodStamps As Boolean
        Get
            Dim incomecontact As Model.IncomeContact = Nothing

            ' A foster child's own foster income contact takes priority over the family's income
            ' contact.
            If Not m_Application Is Nothing AndAlso m_Application.Individual.IsFosterChild Then
                incomecontact = m_Application.Individual.FosterIncomeContact
            ElseIf Not Family Is Nothing AndAlso Not Family.IncomeContact Is Nothing Then
                incomecontact = Family.IncomeContact
            End If

            ' Only the first adjunct detail is examined, and its program ID is compared with 1.
            ' The getter recomputes on every read and ignores m_IsFoodStamps, which only records
            ' the last computed or set value.
            If Not incomecontact Is Nothing AndAlso incomecontact.AdjunctDetails.Count > 0 Then
                m_IsFoodStamps = (incomecontact.AdjunctDetails(0).AdjunctProgramID = 1)
                Return m_IsFoodStamps
            End If
            Return False
        End Get
        Set(value As Boolean)
            m_IsFoodStamps = value
            RaisePropertyChanged("IsFoodStamps")
        End Set
    End Property

    Public Property HasWaterSupply As Boolean
        Get
            'To hide the SocialEconomic Water Suply 
            'This Question is no longer in use. Water Supply is not used as eligibility requirement.
            Return True
        End Get
        Set(value As Boolean)
            m_HasWaterSupply = value
            RaisePropertyChanged("HasWaterSupply")
        End Set
    End Property

    Public Property IsFosterFamily As Boolean
        Get
            ' Family must not be Nothing here; the setter's stored value is never read back by the
            ' getter.
            Return Family.IsFoster
        End Get
        Set(value As Boolean)
            m_IsFosterFamily = value
            RaisePropertyChanged("IsFosterFamily")
        End Set
    End Property


    Public ReadOnly Property SocialContactHistory As SocialContactHistoryVM
        Get
            Return m_SocialContactHistory
        End Get
    End Property

    Public ReadOnly Property IsWoman As Boolean
        Get
            Return m_IsWoman
        End Get
    End Property

    Public ReadOnly Property WasMotherWICParticipant As Boolean
        Get
            ' A woman always gets False; for a child the answer comes from IsDyadEstablished on
            ' the child contact.
            If IsWoman Then
                Return False
            Else
                Return m_ChildSocialContact.IsDyadEstablished
            End If
        End Get
    End Property
    Public ReadOnly Property WasMotherWICParticipantDisplay As String
        Get
            If WasMotherWICParticipant Then
                Return "Yes"
            Else
                Return "No"
            End If
        End Get
    End Property

    Public ReadOnly Property WasMotherWICEligibleButDidNotParticipateDisplay As String
        Get
            ' The exact inverse of WasMotherWICParticipant, so for a woman it always shows "Yes".
            If WasMotherWICParticipant Then
                Return "No"
            Else
                Return "Yes"
            End If
        End Get

    End Property

    Public ReadOnly Property ScanningDialogsVM As ScanningDialogsControlVM
        Get
            Return m_ScanningDialogsVM
        End Get
    End Property

    Public ReadOnly Property IsScannedDocumentListButtonEnabled As Boolean
        Get
            ' For a woman with no contact this falls through to the child contact, which
            ' Initilaize always creates.
            If IsWoman AndAlso Not m_WomanSocialContact Is Nothing Then
                Return m_WomanSocialContact.ScannedDocuments.Count > 0
            Else
                Return m_ChildSocialContact.ScannedDocuments.Count > 0
            End If
        End Get
    End Property

    Public ReadOnly Property Isfoster As Boolean
        Get
            ' For a woman m_Isfoster is never assigned in this class, so it stays False.
            If Not IsWoman Then
                m_Isfoster = m_ChildSocialContact.Child.IsFosterChild
            End If

            Return m_Isfoster
        End Get

    End Property

    ''' <summary>
    ''' The child-only questions below write into m_ChildSocialContact even for a woman, where that
    ''' object is the empty placeholder from Initilaize.
    ''' </summary>
    Public Property IsParticipantInDayCare As Boolean?
        Get
            Return m_ChildSocialContact.IsParticipantInDayCare
        End Get
        Set(value As Boolean?)
            m_ChildSocialContact.IsParticipantInDayCare = value
            RaisePropertyChanged("IsParticipantInDayCare")
            PageIsDirty = True
        End Set
    End Property

    Public Property TVVideoViewing As Lookup.TVVideoViewing
        Get
            Return m_TVVideoViewing
        End Get
        Set(value As Lookup.TVVideoViewing)
            m_TVVideoViewing = value
            ' Both the lookup wrapper and the underlying model value are stored, and setting
            ' Nothing clears both. Any earlier validation error for the field is removed once a
            ' choice is made.
            m_ChildSocialContact.TVVideoViewing = If(value Is Nothing, Nothing, value.TVVideoViewingModel)
            RaisePropertyChanged("TVVideoViewing")
            ClearValidationErrors("TVVideoViewing")
            PageIsDirty = True
        End Set
    End Property

    Public Property PhysicalActivity As Lookup.PhysicalActivity
        Get
            Return m_PhysicalActivity
        End Get
        Set(value As Lookup.PhysicalActivity)
            m_PhysicalActivity = value
            m_ChildSocialContact.PhysicalActivity = If(value Is Nothing, Nothing, value.PhysicalActivityModel)
            RaisePropertyChanged("PhysicalActivity")
            ClearValidationErrors("PhysicalActivity")
            PageIsDirty = True
        End Set
    End Property

    Public Property WasMotherWICEligibleButDidNotParticipate As Boolean?
        Get
            Return m_ChildSocialContact.WasMotherWICEligibleButDidNotParticipate
        End Get
        Set(value As Boolean?)
            m_ChildSocialContact.WasMotherWICEligibleButDidNotParticipate = value
            RaisePropertyChanged("WasMotherWICEligibleButDidNotParticipate")
            PageIsDirty = True
        End Set
    End Property

    Public Property DidMotherUseAlcoholDrugAbuseDuringRecentPregnancy As Boolean?
        Get
            Return m_ChildSocialContact.DidMotherUseAlcoholDrugAbuseDuringRecentPregnancy
        End Get
        Set(value As Boolean?)
            m_ChildSocialContact.DidMotherUseAlcoholDrugAbuseDuringRecentPregnancy = value
            RaisePropertyChanged("DidMotherUseAlcoholDrugAbuseDuringRecentPregnancy")
            PageIsDirty = True
        End Set
    End Property

    Public Property WasMotherWICParticipantDuringPregnancy As Boolean?
        Get
            Return m_ChildSocialContact.WasMotherWICParticipantDuringPregnancy
        End Get
        Set(value As Boolean?)
            m_ChildSocialContact.WasMotherWICParticipantDuringPregnancy = value
            RaisePropertyChanged("WasMotherWICParticipantDuringPregnancy")
            PageIsDirty = True
        End Set
    End Property
    Public ReadOnly Property IsExposedToTobaccoSmoke As Boolean?
        Get

            ' Calling Family refreshes m_Family first, so the m_Family read below uses the cached
            ' instance. The result is Nothing when the family has no assessment contact.
            If Not Family.FamilyAssessmentContact Is Nothing Then
                Return m_Family.FamilyAssessmentContact.HasSmokerInHouse
            End If
            Return Nothing
        End Get
    End Property
    Public ReadOnly Property IsAdequateHouseholdFoodStorageAndPreparation As String
        Get
            If Not Family.FamilyAssessmentContact Is Nothing Then
                Dim FamilyStorage As Boolean?

                FamilyStorage = m_Family.FamilyAssessmentContact.HasAdequateHouseholdFoodStorageAndPreparation
                ' The Boolean? answer is treated as False by If when it is Nothing. Tracing the
                ' cases: True gives "Yes"; False gives Not False = True and so "No"; Nothing gives
                ' Not Nothing = Nothing and so "Yes". With no assessment contact the result is
                ' also "Yes".
                If FamilyStorage Then
                    Return "Yes"
                Else
                    FamilyStorage = m_Family.FamilyAssessmentContact.HasAdequateHouseholdFoodStorageAndPreparation
                    FamilyStorage = Not FamilyStorage
                    If FamilyStorage Then
                        Return "No"
                    Else
                        Return "Yes"
                    End If

                End If
            Else
                Return "Yes"
            End If
        End Get
    End Property
    Public ReadOnly Property IsHouseholdFoodInsecurity As String
        Get
            If Not Family.FamilyAssessmentContact Is Nothing Then
                Dim HouseHoldInsecurity As Boolean?
                HouseHoldInsecurity = m_Family.FamilyAssessmentContact.HasHouseholdFoodInsecurity

                ' Same pattern with a different default: True gives "Yes", while False, Nothing
                ' and a missing assessment contact all give "No".
                If HouseHoldInsecurity Then
                    Return "Yes"
                Else
                    HouseHoldInsecurity = m_Family.FamilyAssessmentContact.HasHouseholdFoodInsecurity
                    HouseHoldInsecurity = Not HouseHoldInsecurity
                    If HouseHoldInsecurity Then
                        Return "No"
                    Else
                        Return "No"
                    End If

                End If
            Else
                Return "No"
            End If
        End Get
    End Property
    Public ReadOnly Property Woman As Model.Woman
        Get
            ' For a child this returns the Woman of the placeholder woman contact.
            Return m_WomanSocialContact.Woman
        End Get
    End Property
    Public Property IsDietarySupplementTakenDuringPregnancy As Boolean
        Get
            Return m_WomanSocialContact.IsDietarySupplementTakenDuringPregnancy
        End Get
        Set(value As Boolean)
            m_WomanSocialContact.IsDietarySupplementTakenDuringPregnancy = value
            RaisePropertyChanged("IsDietarySupplementTakenDuringPregnancy")
            PageIsDirty = True
        End Set
    End Property
    Public Property IsParticipantAbused As Boolean
        Get
            ' For a woman whose contact is Nothing the getter returns False, but the setter does
            ' not check for Nothing before writing.
            If IsWoman Then
                If Not m_WomanSocialContact Is Nothing Then
                    Return m_WomanSocialContact.IsParticipantAbused
                End If
            Else
                Return m_ChildSocialContact.IsParticipantAbused
            End If
            Return False
        End Get
        Set(value As Boolean)
            If IsWoman Then
                m_WomanSocialContact.IsParticipantAbused = value
            Else
                m_ChildSocialContact.IsParticipantAbused = value
            End If
            RaisePropertyChanged("IsParticipantAbused")
            PageIsDirty = True
        End Set

    End Property
    Public Property IsMaternalIntellectualDisability As Boolean
        Get
            If IsWoman Then
                If Not m_WomanSocialContact Is Nothing Then
                    Return m_WomanSocialContact.IsMaternalIntellectualDisability
                End If
            Else
                Return m_ChildSocialContact.IsMaternalIntellectualDisability
            End If
            Return False
        End Get
        Set(value As Boolean)
            If IsWoman Then
                m_WomanSocialContact.IsMaternalIntellectualDisability = value
            Else
                m_ChildSocialContact.IsMaternalIntellectualDisability = value
            End If
            RaisePropertyChanged("IsMaternalIntellectualDisability")
            PageIsDirty = True
        End Set

    End Property

    Public Property IsParticipantLimitedInAbilityToFeed As Boolean
        Get
            If IsWoman Then
                If Not m_WomanSocialContact Is Nothing Then
                    Return m_WomanSocialContact.IsParticipantLimitedInAbilityToFeed
                End If
            Else
                Return m_ChildSocialContact.IsParticipantLimitedInAbilityToFeed
            End If
            Return False
        End Get
        Set(value As Boolean)
            If IsWoman Then
                m_WomanSocialContact.IsParticipantLimitedInAbilityToFeed = value
            Else
                m_ChildSocialContact.IsParticipantLimitedInAbilityToFeed = value
            End If
            RaisePropertyChanged("IsParticipantLimitedInAbilityToFeed")
            PageIsDirty = True
        End Set

    End Property
    ''' <summary>
    ''' This reads and writes the same IsParticipantLimitedInAbilityToFeed field as the property
    ''' above. Changing either one changes both, yet only the name being set is raised.
    ''' </summary>
    Public Property IsParentGaurdianLimitedInAbilityTofeed As Boolean
        Get
            If Not IsWoman Then
                If Not m_ChildSocialContact Is Nothing Then
                    Return m_ChildSocialContact.IsParticipantLimitedInAbilityToFeed
                End If
            Else
                Return m_WomanSocialContact.IsParticipantLimitedInAbilityToFeed
            End If
            Return False
        End Get
        Set(value As Boolean)
            If IsWoman Then
                m_WomanSocialContact.IsParticipantLimitedInAbilityToFeed = value
            Else
                m_ChildSocialContact.IsParticipantLimitedInAbilityToFeed = value
            End If
            RaisePropertyChanged("IsParentGaurdianLimitedInAbilityTofeed")
            PageIsDirty = True
        End Set
    End Property
    Public ReadOnly Property IsFamilyMigrant As Boolean?
        Get
            ' True whenever any migrant status object is present, whatever its value, and never
            ' Nothing despite the nullable type; IsFamilyHomeless follows the same rule.
            Return Not IsNothing(Family.MigrantStatus)
        End Get
    End Property

    Public ReadOnly Property IsFamilyHomeless As Boolean?
        Get
            Return Not IsNothing(Family.HomelessStatus)
        End Get
    End Property
    Private ReadOnly Property SocialContact As Model.SocialContact
        Get
            If IsWoman Then
                Return m_WomanSocialContact
            Else
                Return m_ChildSocialContact
            End If
        End Get
    End Property
    ''' <summary>
    ''' Type, URL and IsVisible raise no change notification. URL decides whether the Navigate
    ''' command can execute.
    ''' </summary>
    Public Property Type As String
        Get
            Return m_Type
        End Get
        Set(value As String)
            m_Type = value
        End Set
    End Property

    Public Property URL As String
        Get
            Return m_URL
        End Get
        Set(value As String)
            m_URL = value
        End Set
    End Property

    Public Property IsVisible As Boolean
        Get
            Return m_IsContactVisible
        End Get
        Set(value As Boolean)
            m_IsContactVisible = value
        End Set
    End Property

    Public Property RiskContentControls As ObservableCollection(Of RiskContentControl)
        Get
            Return m_RiskContentControls
        End Get
        Set(value As ObservableCollection(Of RiskContentControl))
            m_RiskContentControls = value
        End Set
    End Property

    Public Sub New(CurrentApplication As Model.Application)
        HelpLink = Help.EcoSocial_Assessment
        ' m_Application must be set before Initilaize runs, since every branch there reads it.
        m_Application = CurrentApplication
        m_Family = ParticipantServicesNavigationManager.Current.CurrentFamily

        m_SocialContactHistory = New SocialContactHistoryVM(m_Application, Nothing)
        Initilaize()

    End Sub

    Private Sub Initilaize()
        m_ChildSocialContact = New Model.ChildSocialContact
        m_WomanSocialContact = New Model.WomanSocialContact

        ' A positive SocialContactID marks an existing contact. That object is then used directly,
        ' so edits through this view model change the application's contact itself.
        If m_Application.SocialContactID.HasValue AndAlso m_Application.SocialContactID.Value > 0 Then
            If m_Application.Individual.IsChild Then
                m_ChildSocialContact = m_Application.SocialContact
                m_ChildSocialContact.Child = m_Application.Individual
                ' Wrapping the stored model values lets the PhysicalActivity and TVVideoViewing
                ' getters start with the saved answers; for a new contact they stay Nothing.
                m_PhysicalActivity = New Lookup.PhysicalActivity(m_ChildSocialContact.PhysicalActivity)
                m_TVVideoViewing = New Lookup.TVVideoViewing(m_ChildSocialContact.TVVideoViewing)
                ' The snapshot is taken after Child is linked, so the copy reflects the contact as
                ' loaded for this individual.
                m_ChildSocialContact.CopyValuesTo(m_OrigiChildSocialContact)
            Else
                m_WomanSocialContact = m_Application.SocialContact
                m_WomanSocialContact.Woman = m_Application.Individual
                m_IsWoman = True
                m_WomanSocialContact.CopyValuesTo(m_OrigiWomanSocialContact)
            End If
        Else

            ' For a new contact only the individual link is set, and any individual that is not a
            ' child is handled as a woman.
            If (m_Application.Individual.IsChild) Then
                m_ChildSocialContact.Child = m_Application.Individual
            Else
                m_WomanSocialContact.Woman = m_Application.Individual
                m_IsWoman = True
            End If
        End If

    End Sub
    Public ReadOnly Property Navigate() As ICommand
        Get
            ' A new RelayCommand is created on every read of Navigate.
            Return New RelayCommand((New System.Action(Of Object)(AddressOf OnNavigate)), AddressOf CanExecuteNavigateCommand)
        End Get
    End Property

    Private Function CanExecuteNavigateCommand(ByVal Path As Object) As Boolean
        ' Path is ignored; only a URL of "FamilyView" combined with FamilyView access enables the
        ' command, and any other or empty URL disables it.
        If Not String.IsNullOrEmpty(URL) Then
            Select Case URL
                Case "FamilyView"
                    Return SecurityManager.HasAccess(Lookup.Securables.FamilyView, True)
                Case Else
                    Return False
            End Select
        Else
            Return False
        End If
    End Function

    Private Sub OnNavigate(ByVal Path As Object)
        ' ToString is called on Path, so a Nothing parameter throws; any value other than
        ' "RiskContact" does nothing.
        Select Case Path.ToString
            Case "RiskContact"
                OnRiskContact()
        End Select
    End Sub

    Private Sub OnRiskContact()
        ' With no current individual nothing is published; otherwise "RiskContactView" is sent
        ' through the event aggregator for the participant services navigation to handle.
        If ParticipantServicesNavigationManager.Current.CurrentIndividual Is Nothing Then
            Return
        End If
        EventAggregatorservice.EventService.GetEvent(Of ParticipantServicesNavigateAndForwardBackEvent).Publish("RiskContactView")
    End Sub

End Class
