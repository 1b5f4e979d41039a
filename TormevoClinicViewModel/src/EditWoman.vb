' Backs the demographics page for a woman participant: each public property reads or writes a
' field of the Woman model held in m_Woman, validates the value as it is set, marks the page dirty
' and, for identity fields, flags that CNDS needs updating. A save runs OnSave, then Validate,
' then Save, then CheckForWicCategoryChange. That last step either asks the user to confirm a WIC
' category change, opens the CNDS search popup, pushes edits to CNDS through UpdateCnds, or goes
' straight to SaveWomanData. SaveWomanData stores the threaded comments and the woman, then
' updates ParentGuardian1 and the Application. CNDS link results arrive as event-aggregator events
' that other pages also receive, so the handlers filter on the individual ID and unsubscribe once
' done. Race checkboxes live in m_Races and are copied from and to the model by CombineRaces and
' UpdateRace, and the dirty flag also covers unsaved threaded comments.
Option Explicit On

Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Input
Imports Microsoft.Practices.Composite.Events
Imports Microsoft.Practices.Composite.Presentation.Events
Imports System.Text.RegularExpressions
Imports Tormevo.Framework
Imports Tormevo.Model
Imports System.ServiceModel
Imports System.Text
Imports Tormevo.Clinic.ViewModel.Events

''' <summary>
''' Implements ISavable through Validate and Save, so a caller can check and persist the page
''' without pressing its Save button.
''' </summary>
Public Class EditWoman
    Inherits ViewModelBase
    Implements ISavable

#Region " Member variables "

    ' The backing model object
    Private m_Woman As Tormevo.Model.Woman
    ''' <summary>
    ''' Holds the displayed date of birth apart from the model, so clearing the field shows an empty
    ''' date while m_Woman keeps its last stored date.
    ''' </summary>
    Private m_DateOfBirth As Date?
    ''' <summary>
    ''' Checkbox list with one entry per configured race, built lazily by CombineRaces from the
    ''' model's races. Validate and SyncWithCnds read its Checked flags, and UpdateRace writes the
    ''' checked entries back into the model.
    ''' </summary>
    Private m_Races As IList(Of Race)

    ''' <summary>
    ''' Lookup wrappers for the selected list items. Each matching setter stores the wrapper here
    ''' and the wrapped model object on m_Woman, so the pair always changes together, and Nothing
    ''' means no selection.
    ''' </summary>
    Private m_Ethnicity As Lookup.Ethnicity
    Private m_SpecialNeed As Lookup.SpecialNeed
    Private m_Education As Lookup.EducationLevel
    Private m_EmploymentStatus As Lookup.EmploymentStatus
    Private m_MaritalStatus As Lookup.MaritalStatus
    Private m_IdentityDocument As Lookup.IdentityDocument
    Private m_PhysicalPresenceExReason As Lookup.ExceptionReasons
    ''' <summary>
    ''' Set when the identity document changes or when a category change needs confirmation. After a
    ''' successful save, SaveWomanData uses it to decide whether the woman's Application is touched
    ''' at all.
    ''' </summary>
    Private m_SaveApplication As Boolean

    Private ReadOnly m_Age As String

    Private ReadOnly m_Properties() As String = {"FirstName", "LastName", "SSN", "DateOfBirth"}

    ''' <summary>
    ''' Both flags are False once the woman has ever been certified, and while False the WicCategory
    ''' and DateOfBirth setters ignore every incoming value.
    ''' </summary>
    Private m_CanUpdateWICCategory As Boolean

    Private m_CanUpdateDateOfBirth As Boolean

    ''' <summary>
    ''' Set by HandleWICCategoryChange for each kind of category-specific data it finds. After a
    ''' confirmed change, SaveWomanData clears exactly the items whose flag is True.
    ''' </summary>
    Private m_IsDietaryContactExists As Boolean = False
    Private m_IsPregnancyContactExists As Boolean = False
    Private m_IsPregnancyOutComeExists As Boolean = False
    Private m_IsAdjunctDependacyExists As Boolean = False

    ''' <summary>
    ''' Becomes True only when the user answers Yes in the category-change dialog. SaveWomanData
    ''' needs it and m_SaveApplication to both be True before it removes category-specific data.
    ''' </summary>
    Private m_WicCategoryChangeConfirmation As Boolean = False

    ''' <summary>
    ''' The category as loaded. CheckForWicCategoryChange compares against it to detect a change,
    ''' and a No answer in the confirmation dialog restores it.
    ''' </summary>
    Private m_InitialWICCategory As WicCategory

    ''' <summary>
    ''' Computed once in the constructor: True when pending proof is not allowed or when any
    ''' configured identity document is marked as a no-proof option. The IdentityDocument setter and
    ''' Validate apply the required and invalid rules only while it is True.
    ''' </summary>
    Private m_IsIdentityProofMandatory As Boolean
    Private m_StateAgency As StateAgency

    Private m_TelehealthPortalDataPopup As TelehealthPortalDataPopup
    Private m_TelehealthPortalDocumentPopup As TelehealthPortalDocumentPopup
    Private ReadOnly m_TelehealthDataType As TelehealthDataType = TelehealthDataType.Woman

    Private Property CreateCndsButtonClickedSubscribeToken As SubscriptionToken
    Private Property SelectCndsButtonClickedSubscribeToken As SubscriptionToken
    ''' <summary>
    ''' Set by the name, date of birth, SSN, ethnicity and race handlers when a value actually
    ''' changes. While it is True and the participant ID has CNDS form, CheckForWicCategoryChange
    ''' sends the edits to CNDS before saving. RefreshIndividualFromCnds and ResetButtonsForCnds
    ''' reset it.
    ''' </summary>
    Private m_IsEligibleForCNDSUpdate As Boolean
    Private m_SelectCndsPersonViewModel As SelectCndsPersonVM

    Private m_ShowCndsLinkButton As Boolean
    Private m_ShowRefreshFromCndsButton As Boolean
    Private m_ShowSaveButton As Boolean

    ''' <summary>
    ''' Shared by all instances: it caches the text of the BypassCnds application setting. Once it
    ''' holds a non-empty value, BypassCnds never reads the configuration again.
    ''' </summary>
    Private Shared m_bypassSetting As String

    ''' <summary>
    ''' Read by the CanExecute of LinkWithCndsCommand. The constructor allows linking when CNDS is
    ''' bypassed, when the participant ID lacks CNDS form, or when the user has update access to the
    ''' merge/link feature. Both CNDS event handlers recompute it after a link, leaving out the
    ''' bypass term.
    ''' </summary>
    Private m_AllowParticipantLinkingMerging As Boolean

    ''' <summary>
    ''' String of nine digits followed by one alphabetic character.
    ''' </summary>
    ''' <remarks>Regular expression format string to identify whether a Participant id is a valid CNDS id</remarks>
    Private Shared m_CndsIdFormat As String = "^\d{9}[A-Za-z]{1}$"

    ''' <summary>
    ''' Implements threaded commenting
    ''' </summary>
    Private m_ThreadedCommentsVM As ThreadedComments

    ''' <summary>
    ''' Raw flag set by ResetButtonsForCnds. The ShowHisButton getter also hides the button on
    ''' read-only pages.
    ''' </summary>
    Private m_ShowHisButton As Boolean

#End Region

#Region " Constructors "

    ''' <summary>
    ''' Edits whichever individual the participant navigation manager currently holds.
    ''' </summary>
    Public Sub New()
        Me.New(ParticipantServicesNavigationManager.Current.CurrentIndividual)

    End Sub
    ''' <summary>
    ''' Order matters here: everything below reads m_Woman, so the values are copied into it first,
    ''' and the lookup wrappers are built before validation listening starts.
    ''' </summary>
    Public Sub New(WomanObj As Woman)
        MyBase.New()
        HelpLink = Help.Participant_Demographics
        ' create working copies for local variables
        WomanObj.CopyValuesTo(m_Woman)

        ' Setting up populating controls values and context information
        Dim IsEverCertified As Boolean = m_Woman.IsEverCertified
        ' A woman who has ever been certified has her category and birth date locked for the
        ' lifetime of this view model, because neither flag is recomputed.
        m_CanUpdateWICCategory = Not IsEverCertified
        m_CanUpdateDateOfBirth = Not IsEverCertified
        ' Seeds the displayed date from the model. Later edits change this field first and reach
        ' the model only when they hold a value.
        m_DateOfBirth = m_Woman.DateOfBirth

        ' Store Initial WIC category
        m_InitialWICCategory = m_Woman.WicCategory

        ' Setup Ethnicity, Pysiologic State, and special need
        m_Ethnicity = If(m_Woman.EthnicityID.HasValue, New Lookup.Ethnicity(m_Woman.Ethnicity), Nothing)
        ' Each wrapper is created only when the model's foreign-key ID has a value; otherwise the
        ' selection starts as Nothing and the combo box shows no choice.
        m_PhysicalPresenceExReason = If(m_Woman.PhysicalPresencelkExceptionReasonID.HasValue, New Lookup.ExceptionReasons(m_Woman.PhysicalPresenceExReason), Nothing)
        m_SpecialNeed = If(m_Woman.lkSpecialNeedID.HasValue, New Lookup.SpecialNeed(m_Woman.SpecialNeed), Nothing)
        m_Education = If(m_Woman.EducationID.HasValue, New Lookup.EducationLevel(m_Woman.Education), Nothing)
        m_EmploymentStatus = If(m_Woman.EmploymentStatusID.HasValue, New Lookup.EmploymentStatus(m_Woman.EmploymentStatus), Nothing)
        m_MaritalStatus = If(m_Woman.MaritalStatusID.HasValue, New Lookup.MaritalStatus(m_Woman.MaritalStatus), Nothing)
        ' The identity document comes from the Application rather than the woman. It needs an ID
        ' greater than zero as well as a value, so an ID of 0 loads as no selection.
        m_IdentityDocument = If(m_Woman.Application.IdentityDocumentID.HasValue AndAlso m_Woman.Application.IdentityDocumentID.Value > 0, New Lookup.IdentityDocument(m_Woman.Application.IdentificationProof), Nothing)
        ' This flag holds whether the Application needs to be updated
        ' when the Woman is saved or not
        m_SaveApplication = False

        'Assign the flag for 'ID Proof is Mandatory'
        m_IsIdentityProofMandatory = IsPendingIdentityProofNotAllowed OrElse Configuration.IdentityDocuments.Any(Function(_ID) _ID.IsNoProof.HasValue AndAlso _ID.IsNoProof.Value)

        ' Grant access for Linking and merging participant

        m_AllowParticipantLinkingMerging = BypassCnds() OrElse Not Regex.IsMatch(m_Woman.ParticipantID, CndsIdFormat) OrElse SecurityManager.HasUpdateAccess(SecureFeatureEnum.HasAcccessOnMergeLinkButton, True)

        ' the base class will automatically validate on setting values, rather than just the page as a whole from the Save command,
        ' but it will also validated a bunch of stuff when it is initialized, so don't start listing for changes until everything is assigned.
        Me.ListenforErrorChanges = True

        'Setting up Telehealth 
        IsIndividualTelehealthDataAvailable = TelehealthPortalData.IsTelehealthDataAvailableForIndividual(m_Woman.ID, m_TelehealthDataType)
        ' Both Telehealth availability flags are evaluated once here, for the woman's ID and the
        ' Woman data type, and are not refreshed later.
        IsTelehealthDocumentsAvailable = TelehealthPortalData.IsTelehealthDocumentsAvailableForIndividual(m_Woman.ID, m_TelehealthDataType)

    End Sub

#End Region

#Region " Public properties, Selected Option lists "

    ''' <summary>
    ''' Returns the shared current configuration. Race, ethnicity and WIC category lookups in this
    ''' class resolve against it.
    ''' </summary>
    Public ReadOnly Property Configuration() As Model.Configuration
        Get
            Return Configuration.Current

        End Get

    End Property


    ''' <summary>
    ''' Re-checks the selection on every assignment. When proof is mandatory, Nothing gives a
    ''' Required error, and a no-proof document gives an Invalid error while pending proof is
    ''' disallowed. The Application is updated only later, by SaveWomanData.
    ''' </summary>
    Public Property IdentityDocument As Lookup.IdentityDocument
        Get
            Return m_IdentityDocument

        End Get
        Set(value As Lookup.IdentityDocument)
            m_IdentityDocument = value
            ClearValidationErrors(NameOf(Me.IdentityDocument))
            If m_IsIdentityProofMandatory Then
                If value Is Nothing Then
                    AddValidationError(NameOf(IdentityDocument), StringTable.Participant.ValidationErrorMessages.ProofOfIdentification.Required, MessageType.Erratum)
                ElseIf IsPendingIdentityProofNotAllowed AndAlso value.IdentityDocumentModel IsNot Nothing AndAlso value.IdentityDocumentModel.IsNoProof IsNot Nothing AndAlso value.IdentityDocumentModel.IsNoProof Then
                    AddValidationError(NameOf(IdentityDocument), StringTable.Participant.ValidationErrorMessages.ProofOfIdentification.Invalid, MessageType.Erratum)
                End If
            End If
            ' Setting this flag even for an unchanged value makes the next successful save copy
            ' the selection into the Application.
            m_SaveApplication = True
            Me.PageIsDirty = True
            RaisePropertyChanged(NameOf(Me.IdentityDocument))

        End Set
    End Property

    ''' <summary>
    ''' True when the system configuration turns off pending identity proof. In that mode a document
    ''' flagged IsNoProof is rejected as invalid.
    ''' </summary>
    Public ReadOnly Property IsPendingIdentityProofNotAllowed As Boolean
        Get
            Return Not SystemConfiguration.Current.PendingIdentityProof

        End Get

    End Property
    Public ReadOnly Property IsIdentityProofMandatory As Boolean
        Get
            Return m_IsIdentityProofMandatory

        End Get
    End Property

    ''' <summary>
    ''' Shared list of adult identity documents from the configuration view model, used as the
    ''' choices for IdentityDocument.
    ''' </summary>
    Public Shared ReadOnly Property IdentityDocuments As IList(Of Lookup.IdentityDocument)
        Get
            Return ConfigurationVM.AdultIdentityDocuments

        End Get

    End Property

    ''' <summary>
    ''' Get the Races for the individual
    ''' </summary>
    Public ReadOnly Property IndividualRaces As IList(Of Race)
        Get
            ' The first read builds the checkbox list from the model. Later model changes show up
            ' only after an explicit CombineRaces call, as the CNDS and Telehealth imports do.
            If m_Races Is Nothing Then
                CombineRaces()
            End If
            Return m_Races
        End Get
    End Property

    ''' <summary>
    ''' Returns whether to show the HIS button. Requires at least partial readonly file access.
    ''' </summary>
    Public Property ShowHisButton As Boolean
        Get
            ' The stored flag alone is not enough: a read-only page never shows the button.
            Return m_ShowHisButton AndAlso Not PageIsReadOnly
        End Get
        Set(value As Boolean)
            m_ShowHisButton = value
            RaisePropertyChanged(NameOf(ShowHisButton))
        End Set
    End Property

    Public ReadOnly Property CanUpdateWicCategory() As Boolean
        Get
            Return m_CanUpdateWICCategory
        End Get
    End Property

    Public ReadOnly Property CanUpdateDateOfBirth() As Boolean
        Get
            Return m_CanUpdateDateOfBirth
        End Get
    End Property


    Public ReadOnly Property MedicaidNumber() As String
        Get
            Return m_Woman.MedicaidNumber
        End Get
    End Property

    Public ReadOnly Property Age() As String
        Get
            Return AgeToString()
        End Get
    End Property

    ''' <summary>
    ''' The setter does no validation and does not mark the page dirty. It is driven by the CNDS
    ''' handlers, which then validate and save themselves.
    ''' </summary>
    Public Property ParticipantId() As String
        Get
            Return m_Woman.ParticipantID
        End Get
        Set(ByVal Value As String)
            m_Woman.ParticipantID = Value

        End Set
    End Property

    Public Property FirstName() As String
        Get
            Return m_Woman.FirstName

        End Get
        Set(ByVal value As String)
            ' VB string comparison treats Nothing and an empty string as equal, so clearing an
            ' already empty name does not flag a CNDS update.
            If m_Woman.FirstName <> value Then
                m_IsEligibleForCNDSUpdate = True
            End If
            ClearValidationErrors("FirstName")
            If String.IsNullOrEmpty(value) Then
                AddValidationError("FirstName", StringTable.Participant.ValidationErrorMessages.FirstName.Required, MessageType.Erratum)
            Else
                If Not BypassCnds() Then
                    ' When CNDS is active, only letters count toward the limit. For example,
                    ' "Anna-Maria Louisa" strips to "AnnaMariaLouisa", which is 15 letters, more
                    ' than 12, so an ExceedsMaxLength error is added. The value is stored even
                    ' when it is invalid.
                    Dim strFirstName As String = Regex.Replace(value, "[^A-Za-z]", "")
                    If Not String.IsNullOrEmpty(strFirstName) AndAlso strFirstName.Length > 12 Then
                        AddValidationError("FirstName", StringTable.Participant.ValidationErrorMessages.FirstName.ExceedsMaxLength, MessageType.Erratum)
                    End If
                End If
            End If
            m_Woman.FirstName = value
            Me.PageIsDirty = True
            ' Tells the family banner to refresh its selected member. The event carries no
            ' payload, so subscribers re-read the data themselves.
            EventAggregatorservice.EventService.GetEvent(Of UpdateFamilyBannerSelectedMemberDataEvent).Publish(Nothing)
            RaisePropertyChanged(NameOf(FirstName))
        End Set
    End Property

    Public Property MiddleName() As String
        Get
            Return m_Woman.MiddleName

        End Get
        Set(ByVal value As String)
            If m_Woman.MiddleName <> value Then
                m_IsEligibleForCNDSUpdate = True
            End If
            m_Woman.MiddleName = value
            Me.PageIsDirty = True
            EventAggregatorservice.EventService.GetEvent(Of UpdateFamilyBannerSelectedMemberDataEvent).Publish(Nothing)
            RaisePropertyChanged(NameOf(MiddleName))
        End Set
    End Property

    Public Property LastName() As String
        Get
            Return m_Woman.LastName

        End Get
        Set(ByVal value As String)
            If m_Woman.LastName <> value Then
                m_IsEligibleForCNDSUpdate = True
            End If
            ClearValidationErrors("LastName")
            If String.IsNullOrEmpty(value) Then
                AddValidationError("LastName", StringTable.Participant.ValidationErrorMessages.LastName.Required, MessageType.Erratum)
            Else
                If Not BypassCnds() Then
                    Dim strLastName As String = Regex.Replace(value, "[^A-Za-z]", "")
                    ' Same letters-only rule as FirstName, with a limit of 40 letters instead of
                    ' 12.
                    If Not String.IsNullOrEmpty(strLastName) AndAlso strLastName.Length > 40 Then
                        AddValidationError("LastName", StringTable.Participant.ValidationErrorMessages.LastName.ExceedsMaxLength, MessageType.Erratum)
                    End If
                End If
            End If
            m_Woman.LastName = value
            Me.PageIsDirty = True
            EventAggregatorservice.EventService.GetEvent(Of UpdateFamilyBannerSelectedMemberDataEvent).Publish(Nothing)
            RaisePropertyChanged(NameOf(LastName))
        End Set
    End Property

    Public Property Suffix() As String
        Get
            Return m_Woman.Suffix

        End Get
        Set(ByVal value As String)
            ' Suffix and MiddleName have no validation, but a change still flags a CNDS update
            ' because both are part of the name CNDS compares.
            If m_Woman.Suffix <> value Then
                m_IsEligibleForCNDSUpdate = True
            End If
            m_Woman.Suffix = value
            Me.PageIsDirty = True
            RaisePropertyChanged("Suffix")
        End Set
    End Property

    Public Property AliasName() As String
        Get
            Return m_Woman.AliasName

        End Get
        Set(ByVal value As String)
            ' Neither AliasName nor MaidenName raises PropertyChanged or flags CNDS. They only
            ' mark the page dirty and are later copied to ParentGuardian1.
            m_Woman.AliasName = value
            Me.PageIsDirty = True
        End Set
    End Property

    Public Property DateOfBirth() As Date?
        Get
            If m_DateOfBirth.HasValue Then
                Return New Date?(m_DateOfBirth.Value)
            Else
                Return Nothing
            End If

        End Get

        Set(ByVal value As Date?)
            ' While the date is locked, nothing is validated or stored, yet PropertyChanged still
            ' fires below, so the control snaps back to the stored date.
            If Me.CanUpdateDateOfBirth Then
                ClearValidationErrors("DateOfBirth")
                Dim message As String = Validations.WomanDateOfBirth(value)
                If message IsNot Nothing Then
                    AddValidationError("DateOfBirth", message, MessageType.Erratum)
                End If
                ' With a Nothing value, this lifted comparison yields Nothing, which If treats as
                ' False, so clearing the date does not flag CNDS.
                If m_Woman.DateOfBirth <> value Then
                    m_IsEligibleForCNDSUpdate = True
                End If
                m_DateOfBirth = value
                ' Only a real date reaches the model. A cleared entry changes just the displayed
                ' value and leaves the validation error from WomanDateOfBirth in place.
                If value.HasValue Then
                    m_Woman.DateOfBirth = m_DateOfBirth.Value
                    EventAggregatorservice.EventService.GetEvent(Of UpdateFamilyBannerSelectedMemberDataEvent).Publish(Nothing)
                End If
                Me.PageIsDirty = True
            End If
            ' Age depends on DateOfBirth, so both notifications are raised together.
            RaisePropertyChanged("DateOfBirth", "Age")
        End Set
    End Property

    Public ReadOnly Property DeceasedDate() As Date?
        Get
            Return m_Woman.DeceasedDate

        End Get

    End Property

    Public ReadOnly Property IsDeceasedDateVisible() As Boolean
        Get
            ' A stored deceased date both shows the field and makes Age display "Deceased".
            Return Me.DeceasedDate IsNot Nothing

        End Get

    End Property

    Public ReadOnly Property IsSSNVisible As Boolean
        Get
            Return SystemConfiguration.Current.IsSSNVisible

        End Get

    End Property

    Public Property SSN() As String
        Get
            Return m_Woman.SSN

        End Get
        Set(ByVal value As String)
            ClearValidationErrors("SSN")
            Dim validationError As Boolean = Nothing
            ' ValidateSSN reports through validationError whether the failure was in the format,
            ' which gets InvalidFormat, or in the content, which gets Invalid. The value is stored
            ' either way.
            If Not Tormevo.Framework.Formatting.US.ValidateSSN(value, validationError) Then
                If validationError Then
                    AddValidationError("SSN", StringTable.ValidationErrorMessages.SSN.InvalidFormat, MessageType.Erratum)
                Else
                    AddValidationError("SSN", StringTable.ValidationErrorMessages.SSN.Invalid, MessageType.Erratum)
                End If
            End If
            ' Reads the current SSN through the getter before overwriting it, so only a real
            ' change flags CNDS.
            If SSN <> value Then
                m_IsEligibleForCNDSUpdate = True
            End If
            m_Woman.SSN = value
            RaisePropertyChanged("SSN")
            Me.PageIsDirty = True
        End Set
    End Property

    Public Property IsRaceObserved() As Boolean?
        Get
            ' A missing value is shown as False, so the view never receives Nothing.
            Return If(m_Woman.IsRaceObserved.HasValue, m_Woman.IsRaceObserved, False)

        End Get
        Set(ByVal value As Boolean?)
            m_Woman.IsRaceObserved = value
            RaisePropertyChanged(NameOf(IsRaceObserved))
            Me.PageIsDirty = True
        End Set
    End Property

    Public Property Ethnicity() As Lookup.Ethnicity
        Get
            Return m_Ethnicity

        End Get
        Set(ByVal value As Lookup.Ethnicity)
            ' No CNDS flag is set only when both the old and new selections exist and share a
            ' Name. Any transition to or from Nothing counts as a change.
            If m_Ethnicity IsNot Nothing AndAlso value IsNot Nothing Then
                If m_Ethnicity.Name = value.Name Then
                Else
                    m_IsEligibleForCNDSUpdate = True
                End If
            Else
                m_IsEligibleForCNDSUpdate = True
            End If
            m_Ethnicity = value
            m_Woman.Ethnicity = If(m_Ethnicity Is Nothing, Nothing, m_Ethnicity.EthnicityModel)
            ' The error is cleared once the model has a positive EthnicityID, and added only when
            ' nothing is selected. Validate repeats the required check independently.
            If m_Woman.EthnicityID > 0 Then
                ClearValidationErrors(NameOf(Ethnicity))
            ElseIf m_Ethnicity Is Nothing Then
                AddValidationError(NameOf(Ethnicity), "Ethnicity is a required field.", MessageType.Erratum)
            End If
            RaisePropertyChanged(NameOf(Ethnicity))
            Me.PageIsDirty = True

        End Set

    End Property

    Public ReadOnly Property IsImmunizationConsentRequired() As Boolean
        Get
            Return SystemConfiguration.Current.IsImmunizationConsentRequired
        End Get
    End Property

    Public Property IsImmunizationConsent() As Boolean
        Get
            Return m_Woman.IsImmunizationConsent
        End Get
        Set(ByVal value As Boolean)
            ' Consent changes raise PropertyChanged but do not mark the page dirty.
            m_Woman.IsImmunizationConsent = value
            RaisePropertyChanged("IsImmunizationConsent")
        End Set
    End Property


#Region "Pageloading related"

    Public Property IsPhysicalPresence() As Boolean
        Get
            Return m_Woman.IsPhysicalPresence
        End Get
        Set(ByVal value As Boolean)
            m_Woman.IsPhysicalPresence = value
            ' Switching to physical presence clears the exception reason through its property,
            ' which also clears the reason's validation error.
            ClearControls()
            RaisePropertyChanged(NameOf(IsPhysicalPresence), NameOf(IsNotPhysicalPresence))
        End Set
    End Property

    Public ReadOnly Property IsNotPhysicalPresence() As Boolean
        Get
            Return Not IsPhysicalPresence
        End Get
    End Property

    Public Property PhysicalPresenceExReason() As Tormevo.Clinic.ViewModel.Lookup.ExceptionReasons
        Get
            Return m_PhysicalPresenceExReason
        End Get
        Set(ByVal value As Tormevo.Clinic.ViewModel.Lookup.ExceptionReasons)
            m_PhysicalPresenceExReason = value
            ' The model receives the wrapped ExceptionReasons object, or Nothing when the
            ' selection is cleared. Validate requires a reason only when physical presence is
            ' False.
            m_Woman.PhysicalPresenceExReason = If(m_PhysicalPresenceExReason Is Nothing, Nothing, m_PhysicalPresenceExReason.ExceptionReasonsModel)
            ClearValidationErrors("PhysicalPresenceExReason")
            RaisePropertyChanged(NameOf(PhysicalPresenceExReason))
            Me.PageIsDirty = True
        End Set
    End Property


    Public Property SpecialNeedList() As Tormevo.Clinic.ViewModel.Lookup.SpecialNeed
        Get
            Return m_SpecialNeed
        End Get
        Set(ByVal value As Tormevo.Clinic.ViewModel.Lookup.SpecialNeed)
            m_SpecialNeed = value
            m_Woman.SpecialNeed = If(m_SpecialNeed Is Nothing, Nothing, m_SpecialNeed.SpecialNeedModel)
            ' Like EducationList, EmploymentStatusList and MaritalStatusList, this setter copies
            ' the wrapped model object and marks the page dirty without validating or notifying.
            Me.PageIsDirty = True
        End Set
    End Property
#End Region

    Public Property WicCategory() As WicCategory?
        Get
            Return New WicCategory?(m_Woman.WicCategory)

        End Get
        Set(ByVal value As WicCategory?)
            ' Locked categories ignore the value completely, with no notification. An empty value
            ' still reaches the model after the Required error is added.
            If m_CanUpdateWICCategory Then
                ClearValidationErrors("WicCategory")
                If value Is Nothing Then
                    AddValidationError("WicCategory", StringTable.Participant.ValidationErrorMessages.Category.WicCategory, MessageType.Erratum)
                End If
                m_Woman.WicCategory = If(value.HasValue, value.Value, Nothing)
                Me.PageIsDirty = True
                EventAggregatorservice.EventService.GetEvent(Of UpdateFamilyBannerSelectedMemberDataEvent).Publish(Nothing)
                RaisePropertyChanged("WicCategory")
            End If

        End Set

    End Property

    Public ReadOnly Property WicCategoryText() As String
        Get
            ' Matches the category by comparing the ToString text of the key and of the current
            ' value. An empty text is displayed as "Unknown".
            Dim wrkText As String = (From _Category In WomanCategoryVM.WicCategories
                                    Where _Category.Key.ToString = WicCategory.ToString).FirstOrDefault.Value
            Return If(String.IsNullOrEmpty(wrkText), "Unknown", wrkText)

        End Get

    End Property

    Public ReadOnly Property Family() As Family
        Get
            Return m_Woman.Family

        End Get

    End Property

    Public Property EducationList() As Tormevo.Clinic.ViewModel.Lookup.EducationLevel
        Get
            Return m_Education

        End Get
        Set(ByVal value As Tormevo.Clinic.ViewModel.Lookup.EducationLevel)
            m_Education = value
            m_Woman.Education = If(m_Education Is Nothing, Nothing, m_Education.EducationLevelModel)
            Me.PageIsDirty = True

        End Set

    End Property

    Public Property EmploymentStatusList() As Tormevo.Clinic.ViewModel.Lookup.EmploymentStatus
        Get
            Return m_EmploymentStatus

        End Get
        Set(ByVal value As Tormevo.Clinic.ViewModel.Lookup.EmploymentStatus)
            m_EmploymentStatus = value
            m_Woman.EmploymentStatus = If(m_EmploymentStatus Is Nothing, Nothing, m_EmploymentStatus.EmploymentStatusModel)
            Me.PageIsDirty = True

        End Set

    End Property

    ''' <summary>
    ''' Gets or sets the incarcerated status
    ''' </summary>
    Public Property IsIncarceratedStatus() As Boolean
        Get
            Return m_Woman.IsIncarceratedStatus
        End Get
        Set(ByVal Value As Boolean)
            ' A plain pass-through to the model that marks the page dirty and notifies the view.
            m_Woman.IsIncarceratedStatus = Value
            Me.PageIsDirty = True
            RaisePropertyChanged(NameOf(Me.IsIncarceratedStatus))
        End Set
    End Property

    Public Property MaidenName() As String
        Get
            Return m_Woman.MaidenName

        End Get
        Set(ByVal value As String)
            m_Woman.MaidenName = value
            Me.PageIsDirty = True
        End Set
    End Property

    Public Property MaritalStatusList() As Tormevo.Clinic.ViewModel.Lookup.MaritalStatus
        Get
            Return m_MaritalStatus

        End Get
        Set(ByVal value As Tormevo.Clinic.ViewModel.Lookup.MaritalStatus)
            m_MaritalStatus = value
            m_Woman.MaritalStatus = If(m_MaritalStatus Is Nothing, Nothing, m_MaritalStatus.MaritalStatusModel)
            Me.PageIsDirty = True

        End Set
    End Property

    Public ReadOnly Property PhysicalPresenceExceptions() As IList(Of Tormevo.Clinic.ViewModel.Lookup.ExceptionReasons)
        Get
            Return ConfigurationVM.PhysicalPresenceExceptions

        End Get

    End Property

    Public ReadOnly Property SpecialNeeds() As IList(Of Tormevo.Clinic.ViewModel.Lookup.SpecialNeed)
        Get
            Return ConfigurationVM.SpecialNeeds

        End Get

    End Property

    Public ReadOnly Property EmploymentStatuses() As IList(Of Tormevo.Clinic.ViewModel.Lookup.EmploymentStatus)
        Get
            Return ConfigurationVM.EmploymentStatuses

        End Get

    End Property

    ''' <summary>
    ''' Filled once by the constructor, only for data availability. The documents flag is set
    ''' through IsTelehealthDocumentsAvailable.
    ''' </summary>
    Public Property IsIndividualTelehealthDataAvailable As Boolean

    Public Property IsIndividualTelehealthDocumentsAvailable As Boolean

    ''' <summary>
    ''' CNDS Person View Model to load the cnds Popup window.
    ''' </summary>
    Public Property SelectCndsPersonViewModel As SelectCndsPersonVM
        Get
            Return m_SelectCndsPersonViewModel
        End Get
        Set(ByVal value As SelectCndsPersonVM)
            m_SelectCndsPersonViewModel = value
            RaisePropertyChanged(NameOf(SelectCndsPersonViewModel))
        End Set
    End Property

    ''' <summary>
    ''' Returns whether to show the CNDS link button. Hidden when the page is read-only.
    ''' </summary>
    Public Property ShowCndsLinkButton As Boolean
        Get
            ' Hidden on read-only pages whatever ResetButtonsForCnds set.
            Return m_ShowCndsLinkButton AndAlso Not PageIsReadOnly
        End Get
        Set(value As Boolean)
            m_ShowCndsLinkButton = value
            RaisePropertyChanged(NameOf(ShowCndsLinkButton))
        End Set
    End Property


    ''' <summary>
    ''' Returns whether to show the Refresh from CNDS button. Hidden when the page is read-only.
    ''' </summary>
    Public Property ShowRefreshFromCndsButton As Boolean
        Get
            Return m_ShowRefreshFromCndsButton AndAlso Not PageIsReadOnly
        End Get
        Set(value As Boolean)
            m_ShowRefreshFromCndsButton = value
            RaisePropertyChanged(NameOf(ShowRefreshFromCndsButton))
        End Set
    End Property

    ''' <summary>
    ''' Returns whether to show the Save button.
    ''' </summary>
    Public Property ShowSaveButton() As Boolean
        Get
            Return m_ShowSaveButton
        End Get
        Set(value As Boolean)
            m_ShowSaveButton = value
            RaisePropertyChanged(NameOf(ShowSaveButton))
        End Set
    End Property

#End Region

#Region "Cnds Related"
    ''' <summary>
    ''' Copies a CNDS person into this page through the public setters, so each copied field is
    ''' revalidated and marks the page dirty. It returns False only when the date of birth or gender
    ''' could not be copied because the date is locked, and OnSelectCndsButtonClicked puts that into
    ''' its success message.
    ''' </summary>
    Private Function RefreshIndividualFromCnds(ByVal m_person As Tormevo.Model.CndsPerson) As Boolean
        Dim replicateName As Boolean = True
        ' The history record must be filled before ParticipantId and the names are overwritten,
        ' because PopulateCurrentDemographicValues reads the local values from m_Woman.
        If ParticipantId <> m_person.ParticipantId Then
            'Save the transaction history since the ParticipantID changed
            Dim txnHistoryRecord As New CndsTransactionHistory()
            txnHistoryRecord = CndsTransactionHistory.SetCndsTransactionDefaultStatus(txnHistoryRecord, "PERS")
            txnHistoryRecord = CndsTransactionHistory.PopulateCurrentDemographicValues(txnHistoryRecord, m_Woman)
            txnHistoryRecord = CndsTransactionHistory.PopulateCndsValues(txnHistoryRecord, m_person)
            ' The history record is saved through the family data service immediately, independent
            ' of whether the woman is saved afterwards.
            Call DataServicesFactory.GetFamilyDataservice().SaveCndsTxHistory(txnHistoryRecord)
        End If

        'Setting participant ID from CNDS
        ParticipantId = m_person.ParticipantId

        ' replicate the name by comparing it with the CNDS response.
        Dim strFirstName As String = Regex.Replace(FirstName, "[^A-Za-z]", "")
        ' Local names are reduced to letters only and compared case-insensitively. For example, a
        ' local "O'Neil" becomes "ONeil", which equals a CNDS "ONEIL", so the local spelling with
        ' its apostrophe is kept.
        Dim strLastName As String = Regex.Replace(LastName, "[^A-Za-z]", "")
        Dim strMiddleName As String = If(Not String.IsNullOrEmpty(MiddleName), Regex.Replace(MiddleName, "[^A-Za-z]", ""), String.Empty)
        Dim strSuffix As String = If(Not String.IsNullOrEmpty(Suffix), Regex.Replace(Suffix, "[^A-Za-z]", ""), String.Empty)

        If String.Compare(strFirstName, m_person.FirstName, True) <> 0 Then
            FirstName = m_person.FirstName
        End If
        If String.Compare(strLastName, m_person.LastName, True) <> 0 Then
            LastName = m_person.LastName
        End If
        If String.Compare(strMiddleName, m_person.MiddleInitial, True) <> 0 Then
            MiddleName = m_person.MiddleInitial
        End If
        If String.Compare(strSuffix, m_person.NameSuffix, True) <> 0 Then
            Suffix = m_person.NameSuffix
        End If

        ' replicate the date of birth.
        If DateOfBirth <> m_person.DateOfBirth OrElse m_person.SexCode <> Gender.Female.ToString Then
            ' Runs when the birth dates differ or when the CNDS sex code is not "Female". An
            ' unlocked date takes the CNDS date, and gender itself is never changed here.
            If m_CanUpdateDateOfBirth Then
                DateOfBirth = m_person.DateOfBirth
            Else
                ' A locked date cannot follow CNDS, so the user sees the CNDS date and gender
                ' instead. Parsing SexCode as a Gender throws if the code is not a Gender member
                ' name.
                ShowMessageBox(String.Format(StringTable.Participant.Cnds.RefreshFromCnds.DOBGenderNotInSync, m_person.DateOfBirth, CType([Enum].Parse(GetType(Gender), m_person.SexCode), Gender)), "Refresh From Cnds", MessageBoxButton.OK, MessageBoxImage.Information, Nothing, False)
                replicateName = False
            End If
        End If

        ' replicate the SSN.
        If IsSSNVisible Then
            ' The SSN is copied only when the SSN field is visible, so a hidden SSN keeps its
            ' local value.
            SSN = m_person.PrimarySSN
        End If

        ' replicate the race
        If Not String.IsNullOrEmpty(m_person.RaceCodes) Then
            ' Each character of RaceCodes is one race code. Empty names, "Unreported" and names
            ' already added are skipped, so repeated codes for the same race add it once. An empty
            ' RaceCodes leaves the local races untouched.
            Dim raceCodes As Char() = m_person.RaceCodes.ToCharArray()
            Dim raceName As String
            Dim newIndividualRace As IndividualRace
            m_Woman.IndividualRaces.Clear()
            For Each raceCode As Char In raceCodes
                newIndividualRace = New IndividualRace()
                raceName = CndsPersonHelper.GetRaceNameFromCode(raceCode)
                If Not String.IsNullOrEmpty(raceName) AndAlso String.Compare(raceName, "Unreported", True) <> 0 And Not m_Woman.IndividualRaces.Exists(Function(indRace) String.Compare(indRace.Race.Name, raceName, True) = 0) Then
                    ' Single requires exactly one configured race with that name,
                    ' case-insensitive, and throws otherwise.
                    newIndividualRace.Race = (From lkRace In Configuration.Current.Races Where String.Compare(lkRace.Name, raceName, True) = 0 Select lkRace).Single
                    newIndividualRace.IndividualID = m_Woman.ID
                    m_Woman.IndividualRaces.Add(newIndividualRace)
                End If
            Next
            ' Rebuilds the checkboxes from the replaced model list and notifies the view, because
            ' IndividualRaces only builds them lazily on first read.
            CombineRaces()
            RaisePropertyChanged(NameOf(IndividualRaces))
        End If

        ' replicate the ethnicity
        If Not String.IsNullOrEmpty(m_person.Ethnicity) AndAlso Not String.IsNullOrEmpty(m_person.EthnicityName) Then
            If Ethnicity Is Nothing OrElse String.Compare(Ethnicity.Name, m_person.EthnicityName, True) <> 0 Then
                ' The configured ethnicity is found by exact, case-sensitive name. When CNDS sends
                ' no ethnicity code or name, the local ethnicity is cleared and Validate will then
                ' report it as required.
                Ethnicity = New Lookup.Ethnicity(Configuration.Current.Ethnicities.Where(Function(e) String.Compare(e.Name, m_person.EthnicityName) = 0).FirstOrDefault())
            End If
        Else
            Ethnicity = Nothing
        End If
        ' The local data now mirrors CNDS, so the change flags raised by the setters above are
        ' discarded and no CNDS update is sent for them.
        m_IsEligibleForCNDSUpdate = False
        Return replicateName
    End Function

    Public ReadOnly Property ThreadedCommentsVM As ThreadedComments
        Get
            ' Subscribe to comment events
            If m_ThreadedCommentsVM Is Nothing Then
                ' Use this model or create a new one?
                If m_Woman.CommentThreadID.HasValue Then
                    ' Bind to the associated object
                    m_ThreadedCommentsVM = New ThreadedComments(New CommentThread With {.ID = m_Woman.CommentThreadID.Value})
                Else
                    ' Without a stored CommentThreadID a blank thread is created. SaveWomanData
                    ' later copies its new ID onto the woman.
                    m_ThreadedCommentsVM = New ThreadedComments()
                End If

                ' Subscribe to ThreadedComment events
                AddHandler m_ThreadedCommentsVM.CommentAdded, AddressOf NotifyThreadedCommentsUpdated
                ' Additions, edits and deletions all route to one handler, so comment activity
                ' feeds into the page's dirty state.
                AddHandler m_ThreadedCommentsVM.CommentEdited, AddressOf NotifyThreadedCommentsUpdated
                AddHandler m_ThreadedCommentsVM.CommentDeleted, AddressOf NotifyThreadedCommentsUpdated

            End If

            Return m_ThreadedCommentsVM

        End Get

    End Property

    Private Sub NotifyThreadedCommentsUpdated(ByVal commentItem As CommentItem)
        If m_ThreadedCommentsVM IsNot Nothing Then
            ' Runs only while the comments view model reports itself clean. It writes the combined
            ' dirty value back through the base setter.
            If Not m_ThreadedCommentsVM.PageIsDirty Then
                Me.PageIsDirty = Me.PageIsDirty
            End If
        End If
    End Sub

    Public Overrides Property PageIsDirty() As Boolean
        Get
            ' The page counts as dirty while either its own fields or the threaded comments have
            ' unsaved changes. Reading it also creates the comments view model on first use.
            Return MyBase.PageIsDirty OrElse Me.ThreadedCommentsVM.PageIsDirty
        End Get
        Set(ByVal value As Boolean)
            MyBase.PageIsDirty = value
        End Set

    End Property

    ''' <summary>
    ''' Anchored pattern of nine digits followed by exactly one letter. For example, "123456789A"
    ''' matches, while the woman's numeric ID used as a placeholder participant ID does not.
    ''' </summary>
    Public Shared ReadOnly Property CndsIdFormat As String
        Get
            Return m_CndsIdFormat
        End Get
    End Property

#End Region


#Region "Telehealth portal data binding related"

    Public Property TelehealthPortalDataPopup As TelehealthPortalDataPopup
        Get
            Return m_TelehealthPortalDataPopup
        End Get
        Set(value As TelehealthPortalDataPopup)
            m_TelehealthPortalDataPopup = value
            RaisePropertyChanged(NameOf(TelehealthPortalDataPopup))
        End Set
    End Property

    ''' <summary>
    ''' A new command object is built on every read, so the view gets a fresh instance each time the
    ''' property is re-read.
    ''' </summary>
    Public ReadOnly Property TelehealthPortalDataCommand() As ICommand
        Get
            Return New RelayCommand(AddressOf OnShowTelehealthPortalPopup)
        End Get
    End Property

    Private Sub OnShowTelehealthPortalPopup(ByVal Obj As Object)
        TelehealthPortalDataPopup = New TelehealthPortalDataPopup(TelehealthDataType.Woman) With {.ShowPopup = True}
        ' Each popup instance gets its own import handler, so every imported answer set reaches
        ' OnImportTelehealthPortalData for this woman.
        AddHandler TelehealthPortalDataPopup.TelehealthPortalDataImport, AddressOf OnImportTelehealthPortalData
    End Sub

    Private Sub OnImportTelehealthPortalData(ByVal PortalData As TelehealthPortalData)

        ' Races are collected here first and replace the model's races only if at least one race
        ' answer arrived, so an import with no race answers keeps the existing races.
        Dim IndividualRacesList = New List(Of IndividualRace)
        ' Replicate the data into Individual 

        ' Replicate Individual Demographic data
        If PortalData.ParticipantDemographics IsNot Nothing Then
            For Each entry In PortalData.ParticipantDemographics
                ' Five answer texts map to configured races by case-insensitive name. Single
                ' throws if the configuration lacks exactly one race with that name.
                Select Case entry.AnswerText
                    Case "American Indian or Alaskan Native"
                        Dim newRace As New IndividualRace()
                        newRace.Race = (From lkRace In Configuration.Current.Races Where String.Compare(lkRace.Name, "American Indian or Alaskan Native", True) = 0 Select lkRace).Single
                        newRace.IndividualID = m_Woman.ID
                        IndividualRacesList.Add(newRace)
                    Case "Asian"
                        Dim newRace As New IndividualRace()
                        newRace.Race = (From lkRace In Configuration.Current.Races Where String.Compare(lkRace.Name, "Asian", True) = 0 Select lkRace).Single
                        newRace.IndividualID = m_Woman.ID
                        IndividualRacesList.Add(newRace)
                    Case "Black or African American"
                        Dim newRace As New IndividualRace()
                        newRace.Race = (From lkRace In Configuration.Current.Races Where String.Compare(lkRace.Name, "Black or African American", True) = 0 Select lkRace).Single
                        newRace.IndividualID = m_Woman.ID
                        IndividualRacesList.Add(newRace)
                    Case "White"
                        Dim newRace As New IndividualRace()
                        newRace.Race = (From lkRace In Configuration.Current.Races Where String.Compare(lkRace.Name, "White", True) = 0 Select lkRace).Single
                        newRace.IndividualID = m_Woman.ID
                        IndividualRacesList.Add(newRace)
                    Case "Native Hawaiian or Pacific Islander"
                        Dim newRace As New IndividualRace()
                        newRace.Race = (From lkRace In Configuration.Current.Races Where String.Compare(lkRace.Name, "Native Hawaiian or Pacific Islander", True) = 0 Select lkRace).Single
                        newRace.IndividualID = m_Woman.ID
                        IndividualRacesList.Add(newRace)
                    Case Else
                        ' Any other answer sets the ethnicity only when its question text is
                        ' "Ethnicity", ignoring case, and the ethnicity is matched by exact name.
                        ' All other questions are skipped.
                        If entry.QuestionText.Equals("Ethnicity", StringComparison.OrdinalIgnoreCase) Then
                            Ethnicity = New Lookup.Ethnicity(Configuration.Current.Ethnicities.Where(Function(e) String.Compare(e.Name, entry.AnswerText) = 0).FirstOrDefault())
                        End If
                        Continue For
                End Select
            Next
            If IndividualRacesList.Count > 0 Then
                m_Woman.IndividualRaces.Clear()
                ' The collected list replaces the model's list outright. CombineRaces then
                ' rebuilds the checkboxes from it.
                m_Woman.IndividualRaces = IndividualRacesList
                CombineRaces()
                RaisePropertyChanged(NameOf(IndividualRaces))
            End If
        End If

    End Sub

    Public Property IsTelehealthDocumentsAvailable As Boolean

    Public Property TelehealthPortalDocumentPopup As TelehealthPortalDocumentPopup
        Get
            Return m_TelehealthPortalDocumentPopup
        End Get
        Set(value As TelehealthPortalDocumentPopup)
            m_TelehealthPortalDocumentPopup = value
            RaisePropertyChanged(NameOf(TelehealthPortalDocumentPopup))
        End Set
    End Property

#End Region

#Region " Private Methods "

    Private Function AgeToString() As String
        ' A deceased date takes priority over the birth date. A missing birth date gives an empty
        ' string, and otherwise only the date part is handed to Age.
        If Me.IsDeceasedDateVisible Then
            Return "Deceased"
        ElseIf Not Me.DateOfBirth.HasValue Then
            Return String.Empty
        Else
            Return New Age(Me.DateOfBirth.Value.Date).ToString
        End If

    End Function

    Private Sub CombineRaces()
        ' Every configured race gets a fresh, unchecked checkbox, so races removed from the model
        ' come out unchecked.
        m_Races = New List(Of Race)(Configuration.Races.Select(Function(_i) New Race(_i.Name, _i.ID, False)))

        For Each rc In m_Woman.IndividualRaces
            For intRace As Integer = 0 To m_Races.Count - 1
                ' Matching is by exact, case-sensitive Name. A model race whose name differs from
                ' the configuration only in case stays unchecked.
                If m_Races(intRace).Name.Equals(rc.Race.Name) Then
                    m_Races(intRace).Checked = True
                End If
            Next
        Next

        ' The handlers are attached to the new Race objects. Objects from an earlier build are no
        ' longer in m_Races and do not feed validation.
        For Each x As Race In m_Races
            AddHandler x.IsCheckedChanged, AddressOf Me.IsCheckedChanged
        Next


    End Sub

    Public Sub IsCheckedChanged()
        ' Ticking any box clears the required-race error and flags a CNDS update. Unticking the
        ' last box adds the error instead, and both cases mark the page dirty.
        If m_Races.Any(Function(_Race) _Race.Checked) Then
            ClearValidationErrors("IndividualRaces")
            RaisePropertyChanged(NameOf(Me.IndividualRaces))
            m_IsEligibleForCNDSUpdate = True
        Else
            AddValidationError(NameOf(Me.IndividualRaces), "Race is a required field.", MessageType.Erratum)
        End If
        Me.PageIsDirty = True
    End Sub


    Private Sub UpdateRace()
        Dim ValidRaces As IList(Of Tormevo.Model.Lookup.Race) = Configuration.Races
        ' The checkboxes are treated as the source of truth: the model's race list is reset and
        ' refilled from them.
        m_Woman.IndividualRaces = Nothing
        For Each r As Race In Me.IndividualRaces
            For intRace As Integer = 0 To ValidRaces.Count - 1
                ' Only checked entries whose Id equals a configured race ID are added, each with
                ' the woman's ID, so the model never holds a race that is missing from the
                ' configuration.
                If r.Checked AndAlso ValidRaces(intRace).ID = r.Id Then
                    m_Woman.IndividualRaces.Add(New IndividualRace() With {.IndividualID = m_Woman.ID, .Race = ValidRaces(intRace)})
                End If
            Next
        Next

    End Sub

#Region " Handel Wic Category Change"

    Private Sub ClearControls()

        ' Only the move to physical presence clears the reason. Moving away from it keeps the
        ' reason and leaves Validate to demand one.
        If IsPhysicalPresence Then
            PhysicalPresenceExReason = Nothing
        End If

    End Sub


    Private Sub HandleWICCategoryChange()
        Dim ReasonCounter As Integer = 0
        Dim sb As New System.Text.StringBuilder
        ' The warning starts with a header and adds one numbered line for each kind of
        ' category-specific data found. For example, with dietary and pregnancy outcome data it
        ' reads "1)  Dietary…" and "2)  Pregnancy Outcome…".
        sb.AppendLine("The WIC category has changed, therefore the following infomation will be lost (this data is specific to WIC Category)")

        If m_Woman.Application.DietaryContactID > 0 Then
            m_IsDietaryContactExists = True
            ReasonCounter += 1
            sb.AppendLine(ReasonCounter.ToString() + ")  Dietary and its related information")
        End If

        If m_Woman.Application.PregnancyID > 0 Then
            m_IsPregnancyContactExists = True
            ReasonCounter += 1
            sb.AppendLine(ReasonCounter.ToString() + ")  Pregnancy and its related information")
        End If

        If m_Woman.Application.PregnancyOutcomeID > 0 Then
            m_IsPregnancyOutComeExists = True
            ReasonCounter += 1
            sb.AppendLine(ReasonCounter.ToString() + ")  Pregnancy Outcome and its related information")
        End If

        ' Adjunct details count only when the family has an income contact with at least one
        ' detail that belongs to this woman.
        If Not m_Woman.Family.IncomeContact Is Nothing AndAlso m_Woman.Family.IncomeContact.AdjunctDetails.Count > 0 Then
            If m_Woman.Family.IncomeContact.AdjunctDetails.Any(Function(_AD) _AD.IndividualID = m_Woman.ID) Then
                m_IsAdjunctDependacyExists = True
                ReasonCounter += 1
                sb.AppendLine(ReasonCounter.ToString() + ")  " + m_Woman.FullName() + "'s adjunct participation is used to determine family eligibility. " +
                              vbCrLf + " Due to dependancy, System will create new data and recalculate the Income Eligibility.")
            End If
        End If

        sb.AppendLine()
        sb.AppendLine("Do you wish to proceed?")

        ' Any data that would be lost requires a Yes/No confirmation, whose answer is handled by
        ' OnWicCategoryChange. m_SaveApplication is set so the later save also rewrites the
        ' Application.
        If ReasonCounter > 0 Then
            m_SaveApplication = True
            ShowMessageBox(sb.ToString, "WIC Category Change", MessageBoxButton.YesNo, MessageBoxImage.Exclamation, AddressOf OnWicCategoryChange, False)
        Else
            ' With nothing to lose, the Application takes the configured category whose
            ' CategoryCode equals the new category's name, and is saved at once. SingleOrDefault
            ' gives Nothing for no match and throws for several.
            m_Woman.Application.WICCategory = Configuration.Current.WICCategories.Where(Function(_WicCategory) _WicCategory.CategoryCode = m_Woman.WicCategory.ToString).SingleOrDefault
            m_Woman.Application.UpdateApplicationWithWICCategoryChangeProcess()
            ' This path saves but does not navigate. OnSave navigates afterwards once Save finds
            ' the page clean.
            SaveWomanData(Nothing)
        End If

    End Sub


    Private Sub CheckForWicCategoryChange()
        'We don't want to right away show error summary without dingy participtant id but to show then eventually when all dingy id is  replace by actual id
        IsValidationErrorSummaryVisible = False
        ' A changed category always goes through HandleWICCategoryChange first. The CNDS branches
        ' below are reached only when the category is unchanged.
        If WicCategory <> m_InitialWICCategory Then
            HandleWICCategoryChange()
        Else
            If Not BypassCnds() Then
                ' A participant ID equal to the numeric ID means the woman is not linked yet, so
                ' the CNDS search popup opens instead of saving.
                If m_Woman.ParticipantID = m_Woman.ID.ToString Then
                    SyncWithCnds()
                ElseIf m_IsEligibleForCNDSUpdate AndAlso Regex.IsMatch(m_Woman.ParticipantID, m_CndsIdFormat) Then
                    If UpdateCnds() Then
                        SaveWomanData()
                    End If
                Else
                    SaveWomanData()
                End If
            Else
                SaveWomanData()
            End If
        End If
    End Sub

    Private Sub OnWicCategoryChange(ByVal e As MessageBoxButtonPressedEventArgs)

        ' Yes sets the Application's category and continues the save and navigation. No restores
        ' the original category through the setter and saves nothing, leaving the page dirty.
        If e.Result = MessageBoxResult.Yes Then
            m_Woman.Application.WICCategory = Configuration.Current.WICCategories.Where(Function(_WicCategory) _WicCategory.CategoryCode = m_Woman.WicCategory.ToString).SingleOrDefault
            m_WicCategoryChangeConfirmation = True
        Else
            m_WicCategoryChangeConfirmation = False
            WicCategory = CType(m_InitialWICCategory, WicCategory?)
            RaisePropertyChanged(NameOf(WicCategory))
        End If
        If m_WicCategoryChangeConfirmation Then
            ContinueSave()
        End If

    End Sub

#End Region

    ''' <summary>
    ''' Saves Data in the Woman Object.
    ''' This will also reset the PageDirty Flag.
    ''' Before saving data, it is recommended that a call to Validate is made first to ensure that proper validations are in place.
    ''' </summary>
    Private Sub SaveWomanData(Optional ByVal SaveMessage As String = Nothing)
        ' The comment thread is stored first so that its possibly new thread ID is on the woman
        ' before UpdateWoman persists her.
        If Me.ThreadedCommentsVM.PageIsDirty AndAlso m_ThreadedCommentsVM.SaveCommentThread(False) Then
            m_Woman.CommentThreadID = m_ThreadedCommentsVM.CommentThreadID
        End If
        ' Everything below runs only after the woman is stored. On failure, the page-level error
        ' and summary further down are shown and the page stays dirty.
        If m_Woman.UpdateWoman() Then
            ' Synchronize the demographic data of a participating ParentGuardian1 with the Woman
            With m_Woman.Family.ParentGuardian1
                ' A participating first parent/guardian is rewritten only when at least one
                ' mirrored field differs. The identity document counts as equal when both sides
                ' have none or when the IDs match.
                If .IsParticipant AndAlso Not (String.Equals(.FirstName, m_Woman.FirstName) AndAlso
                            String.Equals(.LastName, m_Woman.LastName) AndAlso
                            String.Equals(.AliasName, m_Woman.AliasName) AndAlso
                            String.Equals(.MiddleName, m_Woman.MiddleName) AndAlso
                            Object.Equals(.DateOfBirth, m_Woman.DateOfBirth) AndAlso
                            (IdentityDocument Is Nothing OrElse Object.Equals(.IdentityDocumentID, IdentityDocument.ID)) AndAlso
                            (IdentityDocument IsNot Nothing OrElse .IdentityDocumentID Is Nothing) AndAlso
                            Object.Equals(.EducationLevelID, m_Woman.EducationID) AndAlso
                            Object.Equals(.MaritalStatusID, m_Woman.MaritalStatusID) AndAlso
                            String.Equals(.MaidenName, m_Woman.MaidenName) AndAlso
                            String.Equals(.SSN, m_Woman.SSN)) Then
                    .FirstName = m_Woman.FirstName
                    .LastName = m_Woman.LastName
                    .AliasName = m_Woman.AliasName
                    .MiddleName = m_Woman.MiddleName
                    .MaidenName = m_Woman.MaidenName
                    .DateOfBirth = m_Woman.DateOfBirth
                    .EducationLevel = m_Woman.Education
                    .MaritalStatus = m_Woman.MaritalStatus
                    ' A missing wrapper or a wrapper without a model clears the guardian's
                    ' identity document.
                    If m_IdentityDocument Is Nothing OrElse m_IdentityDocument.IdentityDocumentModel Is Nothing Then
                        .IdentityDocument = Nothing
                    Else
                        .IdentityDocument = m_IdentityDocument.IdentityDocumentModel
                    End If
                    .SSN = m_Woman.SSN
                    ' Saves the guardian record separately, only on this change path.
                    m_Woman.Family.UpdateParentGuardian1()
                End If
            End With

            ' Synchronize m_Woman.Application
            If m_SaveApplication Then
                ' The Application's identification proof follows the current selection, or becomes
                ' Nothing when nothing is selected.
                If m_IdentityDocument Is Nothing Then
                    m_Woman.Application.IdentificationProof = Nothing
                Else
                    m_Woman.Application.IdentificationProof = m_IdentityDocument.IdentityDocumentModel
                End If
            End If

            'If WicCategory change is Confirmed then take necessory action.
            If m_WicCategoryChangeConfirmation And m_SaveApplication Then
                ' Only the kinds of data HandleWICCategoryChange found are removed, clearing both
                ' the foreign key and the object.
                If m_IsDietaryContactExists Then
                    m_Woman.Application.DietaryContactID = Nothing
                    m_Woman.Application.DietaryContact = Nothing
                End If
                If m_IsPregnancyContactExists Then
                    m_Woman.Application.PregnancyID = Nothing
                    m_Woman.Application.Pregnancy = Nothing
                End If
                If m_IsPregnancyOutComeExists Then
                    m_Woman.Application.PregnancyOutcomeID = Nothing
                    m_Woman.Application.PregnancyOutcome = Nothing
                End If
                If m_IsAdjunctDependacyExists Then
                    ' The family's income contact is detached only when recalculating income for
                    ' the new category reports True.
                    If m_Woman.Family.IncomeContact.ReCalculateIncomeOnWICCategoryChange(m_Woman.ID, WicCategory.Value) Then
                        m_Woman.Family.IncomeContact = Nothing
                        m_Woman.Family.IncomeContactID = Nothing
                    End If
                End If
                m_Woman.Application.UpdateApplicationWithWICCategoryChangeProcess()
            ElseIf m_SaveApplication Then
                ' Without a confirmed category change, a flagged Application only has its identity
                ' document updated.
                m_Woman.Application.UpdateIdentityDocumentforApplication()
            End If

            ' Sent only for unsaved changes, which is why this check must come before PageIsDirty
            ' is reset below. It also requires an integrated system and a selected state agency
            ' whose StateID is 21, and the send runs on a background task.
            If PageIsDirty AndAlso SystemConfiguration.Current.PhalconIntegrated AndAlso AppUser.SelectedStateAgency.StateID = 21 Then
                StartAsynchronousTasks(
                    New Action() {
                                        Sub()
                                            Dim parameter_MapOfPhalconIdsByParticipantIds As Dictionary(Of String, String) = Nothing
                                            Dim parameter_MapOfCHRNumbersByParticipantId As Dictionary(Of String, String) = Nothing
                                            ' Both maps stay Nothing when the navigation manager
                                            ' holds no URL data. Otherwise each gets one entry
                                            ' keyed by TormevoID, or by the woman's participant ID
                                            ' when TormevoID is empty.
                                            If ParticipantServicesNavigationManager.Current.PhalconURLData IsNot Nothing Then
                                                With ParticipantServicesNavigationManager.Current.PhalconURLData
                                                    parameter_MapOfPhalconIdsByParticipantIds = New Dictionary(Of String, String)
                                                    parameter_MapOfCHRNumbersByParticipantId = New Dictionary(Of String, String)
                                                    Dim LocalParticipantID As String = .TormevoID
                                                    If String.IsNullOrEmpty(LocalParticipantID) Then
                                                        LocalParticipantID = m_Woman.ParticipantID
                                                    End If
                                                    parameter_MapOfPhalconIdsByParticipantIds.Add(LocalParticipantID, .PhalconID)
                                                    parameter_MapOfCHRNumbersByParticipantId.Add(LocalParticipantID, .CHRNumber)
                                                End With
                                            End If

                                            Family.SendIndividualDataToPhalcon(AppUser.LoggedInUser.UserName, (New Individual() {m_Woman}).ToList, Tormevo.Model.Clinic.Current.ID, parameter_MapOfPhalconIdsByParticipantIds, parameter_MapOfCHRNumbersByParticipantId)
                                        End Sub
                                        })
            End If
            ' Resets only the page's own flag. PageIsDirty can still read True afterwards if the
            ' threaded comments were not saved.
            Me.PageIsDirty = False
            If String.IsNullOrEmpty(SaveMessage) Then
                SaveMessage = String.Format(StringTable.Participant.OnSave.StatusMessage, m_Woman.FullName)
            End If
            ' A caller-supplied message, such as the CNDS link text, replaces the default message
            ' that names the woman.
            EventAggregatorservice.EventService.GetEvent(Of ShowStatusMessageBoxEvent).Publish(New StatusMessageEventArgs(SaveMessage, StatusMessageTypeEnum.Informational))
            ' Drops the woman from the model cache so later reads load the stored data.
            Model.Cache.Remove(m_Woman)
        Else
            ' The error has an empty property key, so it belongs to the page as a whole and
            ' appears in the summary.
            AddValidationError(String.Empty, StringTable.Participant.OnSave.ErrorOnSaving, MessageType.Erratum)
            IsValidationErrorSummaryVisible = True
        End If

    End Sub


    Private Sub ContinueSave()
        SaveWomanData(Nothing)
        ' Navigates only when the save left the page valid and clean, so a failed save keeps the
        ' user on the page.
        If IsValid AndAlso Not PageIsDirty Then
            DoNavigate()
        End If
    End Sub


    ''' <summary>
    ''' Subscribes to ViewModel events published by CNDS VMs
    ''' </summary>
    ''' <remarks>
    ''' Subscribes to:
    ''' <list type="bullets">
    ''' <item>CreateCndsButtonClicked: Fires when the a 'create' command has been successful.</item>
    ''' <item>SelectCndsButtonClicked: Fires when a CNDS person has been selected.</item>
    ''' </list>
    ''' </remarks>
    Private Sub SubscribeToCndsEvents()
        ' Subscribes again only when there is no token or the event no longer holds it, so
        ' repeated link clicks do not stack handlers. Delivery happens on the UI thread because
        ' the handlers change bound properties.
        If CreateCndsButtonClickedSubscribeToken Is Nothing _
        Or Not EventAggregatorservice.EventService.GetEvent(Of CreateCndsButtonClicked).Contains(CreateCndsButtonClickedSubscribeToken) Then
            CreateCndsButtonClickedSubscribeToken = EventAggregatorservice.EventService.GetEvent(Of CreateCndsButtonClicked).Subscribe(AddressOf OnCreateCndsButtonClicked, ThreadOption.UIThread)
        End If

        If SelectCndsButtonClickedSubscribeToken Is Nothing _
        Or Not EventAggregatorservice.EventService.GetEvent(Of SelectCndsButtonClicked).Contains(SelectCndsButtonClickedSubscribeToken) Then
            SelectCndsButtonClickedSubscribeToken = EventAggregatorservice.EventService.GetEvent(Of SelectCndsButtonClicked).Subscribe(AddressOf OnSelectCndsButtonClicked, ThreadOption.UIThread)
        End If

    End Sub

    ''' <summary>
    ''' Both tokens are released together once either link result has been handled, so later CNDS
    ''' events reach only pages still waiting.
    ''' </summary>
    Private Sub UnSubscribeFromCndsEvents()
        EventAggregatorservice.EventService.GetEvent(Of CreateCndsButtonClicked).Unsubscribe(CreateCndsButtonClickedSubscribeToken)
        EventAggregatorservice.EventService.GetEvent(Of SelectCndsButtonClicked).Unsubscribe(SelectCndsButtonClickedSubscribeToken)
    End Sub

    Private Sub OnShowTelehealthPortalDocumentPopup(ByVal Obj As Object)
        ' Opens the documents popup for the woman's ID with the Woman data type. The 0 argument is
        ' passed as it stands.
        TelehealthPortalDocumentPopup = New TelehealthPortalDocumentPopup(m_TelehealthDataType, 0, m_Woman.ID) With {.ShowPopup = True}
    End Sub

    Private Sub OnShowTelehealthPortalDataPopup(ByVal Obj As Object)
        TelehealthPortalDataPopup = New TelehealthPortalDataPopup(m_TelehealthDataType) With {.ShowPopup = True}
        ' Same steps as OnShowTelehealthPortalPopup: a new popup, with the import handler attached
        ' to it.
        AddHandler TelehealthPortalDataPopup.TelehealthPortalDataImport, AddressOf OnImportTelehealthPortalData
    End Sub

#End Region

#Region " Public interface "

    Public ReadOnly Property BPSaveCommand() As ICommand
        Get
            Return New RelayCommand(New Action(Of Object)(AddressOf OnSave))

        End Get

    End Property

    Public ReadOnly Property LinkWithCndsCommand() As ICommand
        Get
            ' CanExecute reads m_AllowParticipantLinkingMerging at call time. The CNDS handlers
            ' raise PropertyChanged for this property so the view rebinds and re-queries it.
            Return New RelayCommand(New Action(Of Object)(AddressOf OnCndsLink), Function() m_AllowParticipantLinkingMerging)

        End Get
    End Property

    Public ReadOnly Property RefreshFromCndsCommand() As ICommand
        Get
            ' Always executable, although ShowRefreshFromCndsButton controls whether the button is
            ' visible.
            Return New RelayCommand(New Action(Of Object)(AddressOf OnCndsRefresh))
        End Get
    End Property


    ''' <summary>
    ''' Navigation follows only when Validate passes and Save reports the page as valid and clean. A
    ''' pending confirmation dialog or CNDS popup leaves the page dirty, so navigation then depends
    ''' on those callbacks.
    ''' </summary>
    Private Sub OnSave(ByVal NavigateTo As Object)
        If Validate() Then
            If Save() Then
                DoNavigate()
            End If
        End If

    End Sub


    Public ReadOnly Property HisCommand() As ICommand
        Get
            ' HIS data is available only for a linked woman, whose participant ID differs from her
            ' numeric ID and has CNDS form.
            Return New RelayCommand(New Action(Of Object)(AddressOf DisplayHisData), Function() m_Woman.ParticipantID <> m_Woman.ID.ToString AndAlso Regex.IsMatch(m_Woman.ParticipantID, m_CndsIdFormat))
        End Get
    End Property

    ''' <summary>
    ''' Publishes three events in this order: record the page update time, update the current
    ''' applicant with this woman, then move forward.
    ''' </summary>
    Private Sub DoNavigate()
        ' check to see if the page needs to be updated
        EventAggregatorservice.EventService.GetEvent(Of SavePageUpdateTime).Publish(Nothing)
        EventAggregatorservice.EventService.GetEvent(Of UpdateCurrentApplicantEvent).Publish(m_Woman)
        EventAggregatorservice.EventService.GetEvent(Of NavigationManagerNavigateForwardEvent).Publish(Nothing)

    End Sub

    Public ReadOnly Property BPCancelCommand() As ICommand
        Get
            Return New RelayCommand(New Action(Of Object)(AddressOf OnCancel))

        End Get

    End Property

    Private Sub OnCancel(ByVal NavigateTo As Object)
        ' Navigates back without saving; the edits on m_Woman are not persisted.
        EventAggregatorservice.EventService.GetEvent(Of NavigationManagerNavigateBackEvent).Publish(Nothing)

    End Sub


    Private Sub OnCndsRefresh(ByVal param As Object)
        Dim cndsPersonResponse As CreateCndsPersonResponse = m_Woman.LookupPersonInCnds
        ' On success the page switches to Save mode and copies the CNDS data in. On failure the
        ' refresh button stays so the user can retry, and Save stays hidden.
        If cndsPersonResponse.IsSuccess Then
            ShowSaveButton = True
            ShowRefreshFromCndsButton = False
            RefreshIndividualFromCnds(cndsPersonResponse.CreatedPerson)
            PostStatusMessage(StringTable.Participant.Cnds.RefreshFromCnds.CndsInfoReplicated)
        Else
            ShowMessageBox(StringTable.Participant.Cnds.RefreshFromCnds.RefreshFromCndsFailed + cndsPersonResponse.Message, "Refresh From Cnds Failed", MessageBoxButton.OK, MessageBoxImage.Error, Nothing, False)
            ShowSaveButton = False
            ShowRefreshFromCndsButton = True
        End If
    End Sub

    Private Sub OnCndsLink(ByVal param As Object)
        ' The subscription must exist before the popup opens, because the create and select
        ' results come back only as events.
        SubscribeToCndsEvents()
        SyncWithCnds()
    End Sub

    Private Sub DisplayHisData(ByVal param As Object)

        Dim hisViewModel As New HisVM(m_Woman)

        ' A failed HIS lookup shows the view model's StatusMessage instead of opening the floating
        ' window.
        If hisViewModel.IsSuccess Then

            Dim hisWindow As New FloatingWindowWrapper("HisWindow", -1, 620)

            hisWindow.SetViewNameAndDataContext("HisWindow", hisViewModel)

            ' The window is not opened directly; the navigation manager receives it through an
            ' event.
            EventAggregatorservice.EventService.GetEvent(Of NavigationManagerFloatingWindowEvent).Publish(hisWindow)

        Else
            ShowMessageBox(hisViewModel.StatusMessage, "Error", MessageBoxButton.OK, MessageBoxImage.Error, Nothing, False)
        End If
    End Sub

    Public ReadOnly Property TelehealthPortalDocumentsCommand() As ICommand
        Get
            Return New RelayCommand(AddressOf OnShowTelehealthPortalDocumentPopup)
        End Get
    End Property

    Public Function Validate() As Boolean Implements ISavable.Validate
        ' Every check starts from a clean error set, so stale errors from earlier edits cannot
        ' block the save.
        Me.ClearAllValidationErrors()

        ' The model's races must match the checkboxes before the required-race check and before
        ' any save.
        UpdateRace()
        Me.ClearValidationErrors("IndividualRaces")
        If Not m_Races.Any(Function(_Race) _Race.Checked) Then
            Me.AddValidationError("IndividualRaces", "Race is a required field.", MessageType.Erratum)
        End If

        Me.ClearValidationErrors("Ethnicity")
        If Ethnicity Is Nothing Then
            Me.AddValidationError("Ethnicity", "Ethnicity is a required field.", MessageType.Erratum)
            RaisePropertyChanged(NameOf(Ethnicity))
        End If

        ClearValidationErrors(NameOf(IdentityDocument))
        If m_IsIdentityProofMandatory Then
            ' A wrapper without a model counts as missing here, a stricter rule than the setter's
            ' Nothing check.
            If m_IdentityDocument Is Nothing OrElse m_IdentityDocument.IdentityDocumentModel Is Nothing Then
                AddValidationError(NameOf(IdentityDocument), StringTable.Participant.ValidationErrorMessages.ProofOfIdentification.Required, MessageType.Erratum)
                RaisePropertyChanged(NameOf(IdentityDocument))
            ElseIf IsPendingIdentityProofNotAllowed AndAlso m_IdentityDocument.IdentityDocumentModel IsNot Nothing AndAlso m_IdentityDocument.IdentityDocumentModel.IsNoProof IsNot Nothing AndAlso m_IdentityDocument.IdentityDocumentModel.IsNoProof Then
                AddValidationError(NameOf(IdentityDocument), StringTable.Participant.ValidationErrorMessages.ProofOfIdentification.Invalid, MessageType.Erratum)
                RaisePropertyChanged(NameOf(IdentityDocument))
            End If
        End If

        ' Fields never validated since load are passed back through their own setters to run their
        ' checks. Those setters also mark the page dirty and may publish banner events.
        If Not Me.HasBeenValidated("FirstName") Then
            Me.FirstName = m_Woman.FirstName
        End If
        If Not Me.HasBeenValidated("LastName") Then
            Me.LastName = m_Woman.LastName
        End If
        If Not Me.HasBeenValidated("SSN") Then
            Me.SSN = m_Woman.SSN
        End If
        If Not Me.HasBeenValidated("DateOfBirth") Then
            Me.DateOfBirth = m_Woman.DateOfBirth
        End If
        If Not Me.HasBeenValidated("WicCategory") Then
            Me.WicCategory = m_Woman.WicCategory
        End If


        ' An exception reason is required only when the woman is not physically present.
        If Not IsPhysicalPresence Then
            If PhysicalPresenceExReason Is Nothing Then
                AddValidationError(NameOf(PhysicalPresenceExReason), StringTable.Participant.ValidationErrorMessages.PhysicalPresenceExReason.Required, MessageType.Erratum)
            End If
        End If


        If IsValid Then
            IsValidationErrorSummaryVisible = False
        Else
            IsValidationErrorSummaryVisible = True
            ' The error summary and the race and reason controls are notified so their error state
            ' shows.
            RaisePropertyChanged("ErrorSummaryDetails", NameOf(Me.IndividualRaces), NameOf(PhysicalPresenceExReason))
        End If

        Return IsValid

    End Function

    ''' <summary>
    ''' The return value is True only when nothing is left unsaved. A pending dialog, CNDS popup, or
    ''' failed update returns False.
    ''' </summary>
    Public Function Save() As Boolean Implements ISavable.Save

        If Not BypassCnds() Then
            ' With CNDS active, only a linked woman with a CNDS-form participant ID can be saved.
            ' Otherwise a not-linked message is posted and nothing is stored.
            If m_Woman.ParticipantID <> m_Woman.ID.ToString AndAlso Regex.IsMatch(m_Woman.ParticipantID, m_CndsIdFormat) Then
                CheckForWicCategoryChange()
            Else
                PostStatusMessage(String.Format(StringTable.Participant.OnSave.ErrorOnSaving_CndsNotLinked, m_Woman.ParticipantID))
            End If
        Else
            CheckForWicCategoryChange()
        End If
        Return (IsValid AndAlso Not PageIsDirty)
    End Function

    ''' <summary>
    ''' The buttons are set on every page load, because linking state can change between visits.
    ''' </summary>
    Public Sub OnPageLoad() Handles MyBase.PageLoaded
        'check for Cnds mode
        ResetButtonsForCnds()
    End Sub
#End Region

#Region " Private Methods "

    Private Sub OnCreateCndsButtonClicked(person As CndsPerson)
        'CHNG-CNDS: This change was made to prevent the search results popup from opening up for every page (Demographics) that subscribes this event.
        If person.IndividualId = m_Woman.ID Then
            ' A newly created CNDS person supplies only the participant ID; the other fields keep
            ' their local values.
            ParticipantId = person.ParticipantId
            PostStatusMessage(StringTable.Participant.Cnds.RefreshFromCnds.CndsInfoReplicated)
            ' The save, the events and the recomputed link permission happen only when the page
            ' validates. The button switch and unsubscribe below happen in either case.
            If Validate() Then
                SaveWomanData(Nothing)
                EventAggregatorservice.EventService.GetEvent(Of SavePageUpdateTime).Publish(Nothing)
                EventAggregatorservice.EventService.GetEvent(Of UpdateCurrentApplicantEvent).Publish(m_Woman)
                ' The bypass term is no longer included, so a newly linked CNDS ID needs the
                ' merge/link access right for further linking.
                m_AllowParticipantLinkingMerging = Not Regex.IsMatch(m_Woman.ParticipantID, CndsIdFormat) OrElse SecurityManager.HasUpdateAccess(SecureFeatureEnum.HasAcccessOnMergeLinkButton, True)
                RaisePropertyChanged(NameOf(LinkWithCndsCommand))
            End If
            ShowSaveButton = True
            ShowRefreshFromCndsButton = False
            ' The subscription lasts only for one link attempt for this woman.
            UnSubscribeFromCndsEvents()
        End If
    End Sub

    Private Sub OnSelectCndsButtonClicked(person As CndsPerson)
        'CHNG-CNDS: This change was made to prevent the search results popup from opening up for every page (Demographics) that subscribes this event.
        If person.IndividualId = m_Woman.ID Then
            Dim replicateName As Boolean
            ' Copies the selected CNDS person in through the setters. The returned flag decides
            ' whether the success message adds the " except Date of Birth and/or Gender" note.
            replicateName = RefreshIndividualFromCnds(person)
            PostStatusMessage(StringTable.Participant.Cnds.RefreshFromCnds.CndsInfoReplicated)
            If Validate() Then
                ' The link-specific message replaces the default save message.
                SaveWomanData(String.Format(StringTable.Participant.OnSave.CndsLinkSuccessful, m_Woman.FullName, If(replicateName, "", " except Date of Birth and/or Gender")))
                EventAggregatorservice.EventService.GetEvent(Of SavePageUpdateTime).Publish(Nothing)
                EventAggregatorservice.EventService.GetEvent(Of UpdateCurrentApplicantEvent).Publish(m_Woman)
                m_AllowParticipantLinkingMerging = Not Regex.IsMatch(m_Woman.ParticipantID, CndsIdFormat) OrElse SecurityManager.HasUpdateAccess(SecureFeatureEnum.HasAcccessOnMergeLinkButton, True)
                RaisePropertyChanged(NameOf(LinkWithCndsCommand))
            End If
            ShowSaveButton = True
            ShowRefreshFromCndsButton = False
            UnSubscribeFromCndsEvents()
        End If
    End Sub

    Private Sub ResetButtonsForCnds()

        ' check the foreknown bypass setting, since if it is set, then we don't
        ' have to be concerned about non-linked features
        If Not BypassCnds() Then
            ' With CNDS active, the page starts with Save hidden until a link or refresh succeeds,
            ' and any change flags raised while loading are discarded.
            m_IsEligibleForCNDSUpdate = False
            ShowSaveButton = False
            ShowCndsLinkButton = True
            ' Refresh is offered only for a linked woman with a CNDS-form participant ID.
            ShowRefreshFromCndsButton = m_Woman.ParticipantID <> m_Woman.ID.ToString AndAlso Regex.IsMatch(m_Woman.ParticipantID, m_CndsIdFormat)
            ShowHisButton = True
        Else
            ' In bypass mode only Save is shown, and every CNDS and HIS button is hidden.
            ShowSaveButton = True
            ShowCndsLinkButton = False
            ShowRefreshFromCndsButton = False
            ShowHisButton = False
        End If

    End Sub

    ''' <summary>
    ''' Returns True when the caller may save now. After a name or date mismatch, the save instead
    ''' runs when the user dismisses the error dialog.
    ''' </summary>
    Private Function UpdateCnds() As Boolean
        Dim result As Boolean
        Dim cndsPersonResponse As CreateCndsPersonResponse = m_Woman.UpdatePersonInCnds
        If cndsPersonResponse.IsSuccess Then
            Dim cndsPersonAfterUpdate As CndsPerson = cndsPersonResponse.CreatedPerson
            ' Local names are reduced to letters only so they can be compared case-insensitively
            ' with what CNDS stored.
            Dim strFirstName As String = Regex.Replace(m_Woman.FirstName, "[^A-Za-z]", "")
            Dim strLastName As String = Regex.Replace(m_Woman.LastName, "[^A-Za-z]", "")
            Dim strMiddleName As String = If(Not String.IsNullOrEmpty(m_Woman.MiddleName), Regex.Replace(m_Woman.MiddleName, "[^A-Za-z]", ""), String.Empty)
            Dim strSuffix As String = If(Not String.IsNullOrEmpty(m_Woman.Suffix), Regex.Replace(m_Woman.Suffix, "[^A-Za-z]", ""), String.Empty)
            ' Any difference between CNDS's stored name or date of birth and the local values
            ' means CNDS did not accept the change. DateOfBirth.Value throws if CNDS returned no
            ' date.
            If Not (String.Compare(cndsPersonAfterUpdate.FirstName, strFirstName, True) = 0 AndAlso String.Compare(cndsPersonAfterUpdate.LastName, strLastName, True) = 0 AndAlso String.Compare(cndsPersonAfterUpdate.MiddleInitial, strMiddleName, True) = 0 AndAlso String.Compare(cndsPersonAfterUpdate.NameSuffix, strSuffix, True) = 0) OrElse cndsPersonAfterUpdate.DateOfBirth.Value <> m_Woman.DateOfBirth Then
                'Private name is dirty, restore it
                If String.Compare(cndsPersonAfterUpdate.FirstName, strFirstName, True) <> 0 Then
                    FirstName = cndsPersonAfterUpdate.FirstName
                End If
                If String.Compare(cndsPersonAfterUpdate.LastName, strLastName, True) <> 0 Then
                    LastName = cndsPersonAfterUpdate.LastName
                End If
                If String.Compare(cndsPersonAfterUpdate.MiddleInitial, strMiddleName, True) <> 0 Then
                    MiddleName = cndsPersonAfterUpdate.MiddleInitial
                End If
                If String.Compare(cndsPersonAfterUpdate.NameSuffix, strSuffix, True) <> 0 Then
                    Suffix = cndsPersonAfterUpdate.NameSuffix
                End If
                ' The date goes through the setter, so a locked date of birth stays unchanged.
                DateOfBirth = cndsPersonAfterUpdate.DateOfBirth.Value
                ' The dialog's callback, OnUpdateNameInCndsFailed, saves the restored values.
                ShowMessageBox(StringTable.Participant.Cnds.UpdateCnds.UpdateNameInCndsFailed, "Error while updating CNDS.", MessageBoxButton.OK, MessageBoxImage.Error, AddressOf OnUpdateNameInCndsFailed, False)
                result = False
            Else
                result = True
            End If
        Else
            ' When CNDS asks for changes to be reverted, the local fields are reset from the
            ' returned person and the caller saves them. Otherwise nothing is saved, and the error
            ' message is shown in both cases.
            If cndsPersonResponse.RevertChanges Then
                RefreshIndividualFromCnds(cndsPersonResponse.CreatedPerson)
                result = True
            Else
                result = False
            End If
            ShowMessageBox(StringTable.Participant.Cnds.UpdateCnds.UpdateInCndsFailed + cndsPersonResponse.Message, "Error while updating Participant in CNDS. One ore more fields were not updated in CNDS and will be reverted.", MessageBoxButton.OK, MessageBoxImage.Error, AddressOf OnUpdateIndividualInCndsFailed, False)
        End If
        Return result
    End Function


    ''' <summary>
    ''' This method will open a popup window to allow the user to link the participant with CNDS.
    ''' </summary>
    '''<remarks> Since FirstName, LastName have get/set state flag (required, exceeds max length etc), Race is in a list of objects, so instead of iterating through the validation summary, just check if the hasvalidation flag on the ValidatedBase is set.  
    ''' If set, then do not carry on with the linking  </remarks>
    Private Sub SyncWithCnds()

        ' Identify whether to validate or not. Least touch on validation goes below: 
        Me.UpdateRace()
        ' Only the race and ethnicity checks are run here. Name and date of birth errors come from
        ' their setters.
        Me.ClearValidationErrors("IndividualRaces")
        If Not m_Races.Any(Function(_Race) _Race.Checked) Then
            Me.AddValidationError("IndividualRaces", "Race is a required field.", MessageType.Erratum)
            RaisePropertyChanged(NameOf(Me.IndividualRaces))
        End If
        Me.ClearValidationErrors("Ethnicity")
        If Ethnicity Is Nothing Then
            Me.AddValidationError("Ethnicity", "Ethnicity is a required field.", MessageType.Erratum)
            RaisePropertyChanged(NameOf(Ethnicity))
        End If

        ' The search opens only when none of the fields CNDS matches on has an error. Otherwise
        ' the error summary is shown instead.
        If Not Me.HasError("FirstName") AndAlso Not Me.HasError("LastName") AndAlso Not Me.HasError("DateOfBirth") AndAlso Not Me.HasError("Ethnicity") AndAlso Not Me.HasError("IndividualRaces") Then
            ' No error, proceed with CNDS
            Dim cndsPersonCreateViewModel As New SelectCndsPersonVM
            ' The popup shares this page's message box view model so that its dialogs appear on
            ' this page.
            If MessageBoxVM Is Nothing Then
                MessageBoxVM = New MessageBoxVM
            End If
            cndsPersonCreateViewModel.MessageBoxVM = MessageBoxVM
            ' The popup needs the woman herself to search for her and to raise the create and
            ' select events that carry her ID.
            cndsPersonCreateViewModel.CurrentIndividual = m_Woman
            cndsPersonCreateViewModel.IsCancelVisible = True
            cndsPersonCreateViewModel.IsCreateCndsVisible = True
            'The code to handle creating CNDS person is in handler events in this page - OnCreateCndsButtonClicked(person As CndsPerson). These modifications require restructuring of event handlers and data management for this feature.
            Dim cndsPersonSearchResult As SearchCndsPersonResponse = m_Woman.SearchPersonInCnds
            If cndsPersonSearchResult.IsSuccess Then
                cndsPersonCreateViewModel.CndsPersonSearchResults = cndsPersonSearchResult.MatchingPersons
                Me.SelectCndsPersonViewModel = cndsPersonCreateViewModel
                ' ShowCndsPopup is set after the view model is assigned to the bound property, so
                ' the view already holds it when the popup opens.
                cndsPersonCreateViewModel.ShowCndsPopup = True
            Else
                ShowMessageBox(cndsPersonSearchResult.Message, "Error while searching in CNDS", MessageBoxButton.OK, MessageBoxImage.Error, Nothing, False)
            End If
        Else
            IsValidationErrorSummaryVisible = True
        End If


    End Sub

    Private Sub OnUpdateNameInCndsFailed(e As MessageBoxButtonPressedEventArgs)
        ' Saves the values that UpdateCnds restored from CNDS once the user closes the error
        ' dialog.
        SaveWomanData(Nothing)
    End Sub

    Private Sub OnUpdateIndividualInCndsFailed(e As MessageBoxButtonPressedEventArgs)
    End Sub

    Public Shared Function BypassCnds() As Boolean
        ' CNDS is bypassed by default. A non-empty setting overrides that through Boolean.Parse,
        ' which accepts "True" or "False" in any case and throws on other text.
        Dim Bypass As Boolean = True
        ' An empty setting is looked up again on each call. A non-empty one is kept in the shared
        ' field for every later call.
        If String.IsNullOrEmpty(m_bypassSetting) Then
            m_bypassSetting = ConfigurationVM.GetAppConfigurationValue("BypassCnds")
        End If
        If Not String.IsNullOrEmpty(m_bypassSetting) Then
            Bypass = Boolean.Parse(m_bypassSetting)
        End If
        Return Bypass
    End Function

#End Region

End Class
