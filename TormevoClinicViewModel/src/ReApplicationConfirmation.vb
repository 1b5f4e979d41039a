' Backs a confirmation popup that lets staff start a new application for a participant. It covers
' two cases: re-certification when there is an active certification, and a fresh application after
' an ineligible or lapsed one. The constructor reads the individual's active or most recent
' certification once and sets the flags, prompt text and WIC category choices that the bound
' properties expose. NewApplicationCommand runs OnReApply, which validates and checks timing
' rules. StartNewApplication then either trims the existing application or builds a new one,
' clears family proofs, hands the result to the model, evicts cached copies and raises
' ReApplicationCommand. Women pick a category from a filtered list, while a child's category is
' set automatically.
Imports SD = System.Data
Imports C = Tormevo
Imports Tormevo.Model
Imports System.Linq.Expressions
Imports System.Windows.Input

Public Class ReApplicationConfirmation
    Inherits ViewModelBase

#Region "Data Members"

    ''' <summary>
    ''' Family, individual and active certification are captured in the constructor and reused by
    ''' every later step, including the family proof clearing in ReApplyForCertificationProcess.
    ''' </summary>
    Private m_Family As Family
    Private m_Individual As Individual
    Private m_IndividualID As Integer

    ''' <summary>
    ''' Set True only when the individual had an ActiveCertification at construction; it selects the
    ''' prompt text and the timing branch in OnReApply.
    ''' </summary>
    Private m_IsActivelyCertified As Boolean = False

    ''' <summary>
    ''' Display copies of the active certification's details; they keep their default values when
    ''' there is no active certification.
    ''' </summary>
    Private m_Certification As Certification
    Private m_CertWICCategory As String
    Private m_CertStartDate As DateTime
    Private m_CertEndDate As DateTime
    Private m_CertPriorityLevel As String
    Private m_IsHighRisk As Boolean

    ''' <summary>
    ''' Day after the active certification ends, with the time stripped; an end at 5 PM on day N
    ''' gives midnight of day N+1.
    ''' </summary>
    Private m_RecertificationStartDate As Date

    ''' <summary>
    ''' Choice list used only for women; for others it stays unset and m_WicCategory is assigned
    ''' directly in GetWicCategories.
    ''' </summary>
    Private m_WicCategories As List(Of Lookup.WicCategory)
    Private m_WicCategory As Lookup.WicCategory
    Private m_IsWoman As Boolean
    Private m_ShowPopup As Boolean = False

    ''' <summary>
    ''' True when the active certification carries a TemporaryEndDate, in which case OnReApply
    ''' refuses to reapply.
    ''' </summary>
    Private m_IsTemporaryCertification As Boolean
    Private m_IsNewPregnancy As Boolean
    ''' <summary>
    ''' Set by the constructor when a woman's most recent certification was Pregnancy and has
    ''' already ended; GetIsNewPregnancyConfirmation combines it with the current selection.
    ''' </summary>
    Private m_GetIsNewPregnancyConfirmation As Boolean

    ''' <summary>
    ''' True when there is no active certification and the existing application's status is
    ''' InEligible.
    ''' </summary>
    Private m_IsApplicationInEligible As Boolean

    ''' <summary>
    ''' Filled only on the active-certification path of the constructor; otherwise it stays empty.
    ''' </summary>
    Private m_ActivelyCertifiedConfirmationDisplayText As String = String.Empty
    Private m_NotActivelyCertifiedConfirmationDisplayText As String = "Do you wish to start a new application?"
    Private m_GetCertStartDateConfirmation As Boolean = False
    Private m_IsApplicationStartsFromToday As Boolean
    ''' <summary>
    ''' Initialized from the current TormevoDate as a short date string when the object is created.
    ''' </summary>
    Private m_SubsequentCertificationStartDate As String = TormevoDate.ToShortDateString
    Private m_FutureSubsequentCertificationStartDate As String = String.Empty

    ''' <summary>
    ''' Label of the confirm button: "Yes" by default, switched to "OK" when the pregnancy
    ''' confirmation applies.
    ''' </summary>
    Private m_NewApplicationCommandText As String

    ''' <summary>
    ''' Set when the most recent certification ends today or later and has a termination without a
    ''' reinstatement date.
    ''' </summary>
    Private m_IsCertificationTerminated As Boolean
    Private m_TerminatedCertWICCategory As String

    ''' <summary>
    ''' Tells StartNewApplication whether to build a fresh Application or trim the existing one;
    ''' OnReApply sets it True on both non-active branches.
    ''' </summary>
    Private m_IsBrandNewApplicationNeeded As Boolean = False


#End Region

    ''' <summary>
    ''' IsWoman reads m_IsWoman, so that field must be set before GetWicCategories and the prompt
    ''' text that branch on it. Three paths follow: active certification, ineligible application, or
    ''' a look back at the most recent certification detail.
    ''' </summary>
    Public Sub New(ByVal SelectedSubsequentCertificationEligibleParticipant As Individual)

        m_Individual = SelectedSubsequentCertificationEligibleParticipant
        m_IndividualID = m_Individual.ID
        m_Family = SelectedSubsequentCertificationEligibleParticipant.Family
        m_IsWoman = m_Individual.IsWoman
        m_Certification = m_Individual.ActiveCertification


        m_NewApplicationCommandText = "Yes"

        If m_Certification IsNot Nothing Then
            m_IsActivelyCertified = True

            GetWicCategories(m_Certification)
            m_CertWICCategory = m_Certification.WicCategory.Name
            m_CertStartDate = m_Certification.StartDate
            m_CertEndDate = m_Certification.EndDate
            m_RecertificationStartDate = m_Certification.EndDate.AddDays(1).Date
            m_CertPriorityLevel = m_Certification.PriorityLevel.Name
            m_IsHighRisk = m_Certification.IsHighRisk
            m_IsTemporaryCertification = m_Certification.TemporaryEndDate.HasValue

            ' Women are offered a start of today, because OnReApply ends their current
            ' certification first; others start the day after the current certification ends.
            If IsWoman Then
                m_ActivelyCertifiedConfirmationDisplayText = "Do you wish to begin a new certification starting from " & TormevoDate.ToShortDateString & "?"
            Else
                m_ActivelyCertifiedConfirmationDisplayText = "Do you wish to begin a new certification starting from " & m_RecertificationStartDate.ToShortDateString & "?"
            End If
        Else

            ' No active certification and an ineligible application lead to a brand-new
            ' application in OnReApply.
            If m_Individual.Application.ApplicationStatusID = ApplicationStatusType.InEligible Then
                m_IsApplicationInEligible = True

                GetWicCategories(Nothing)

                'For children , no confirmation message will be shown
                If IsWoman Then
                    m_NotActivelyCertifiedConfirmationDisplayText = "Do you wish to start a new application?"
                End If
            Else

                'Added to show the confirmation message if the user-the most recent certification was terminated, also added the WIC category in confirmation message
                GetWicCategories(Nothing)

                Dim _CertificationDetail As Model.CertificationDetail = m_Individual.GetRecentCertificationDetails()

                ' A missing detail or one with an ID of 0 or less skips both the termination check
                ' and the pregnancy check.
                If _CertificationDetail IsNot Nothing AndAlso _CertificationDetail.ID > 0 Then
                    Dim termDate As Date = _CertificationDetail.EndDate
                    Dim wicCateoryId As Integer = _CertificationDetail.WICCategoryID
                    ' Only a certification ending today or later is looked up for a termination;
                    ' one that already ended is left unflagged.
                    If termDate >= TormevoDate.Today.Date Then
                        'Changed from ctDate to TormevoDate because TormevoDate will give you SystemDate and if system date is not set
                        '     then it will give you ctdate else itll give your system date.

                        Dim certTermination As CertificationTermination = Certification.GetCertificationTermination(_CertificationDetail.ID)

                        ' A termination with a ReinstationDate counts as undone, so only an
                        ' unreinstated termination sets the flag.
                        If certTermination IsNot Nothing AndAlso Not certTermination.ReinstationDate.HasValue Then
                            m_IsCertificationTerminated = True
                            m_TerminatedCertWICCategory = _CertificationDetail.WICCategory.CategoryCode
                        End If
                    End If


                    ' DateDiff gives termDate minus today in days, so a certification that ended 3
                    ' days ago yields -3 and qualifies. Only a woman whose ended certification was
                    ' Pregnancy gets True; all other cases give False.
                    Dim IsPregnancy As Boolean = If(IsWoman AndAlso (DateDiff(DateInterval.Day, TormevoDate.Today.Date, termDate) < 0), (wicCateoryId = WicCategoryType.Pregnancy), False)
                    If IsPregnancy Then
                        m_GetIsNewPregnancyConfirmation = True
                        m_NewApplicationCommandText = "OK"
                    End If

                End If

            End If

        End If

    End Sub

#Region " Bindings "

    Public ReadOnly Property IndividualID As Integer
        Get
            Return m_IndividualID
        End Get
    End Property

    Public ReadOnly Property CertWICCategory As String
        Get
            Return m_CertWICCategory
        End Get
    End Property

    Public ReadOnly Property CertStartDate As DateTime
        Get
            Return m_CertStartDate
        End Get
    End Property

    Public ReadOnly Property CertEndDate As DateTime
        Get
            Return m_CertEndDate
        End Get
    End Property

    Public ReadOnly Property CertPriorityLevel As String
        Get
            Return m_CertPriorityLevel
        End Get
    End Property

    Public ReadOnly Property IsHighRisk As Boolean
        Get
            Return m_IsHighRisk
        End Get
    End Property

    Public ReadOnly Property WicCategories As List(Of C.Clinic.ViewModel.Lookup.WicCategory)
        Get
            Return m_WicCategories
        End Get
    End Property

    Public Property WicCategory As C.Clinic.ViewModel.Lookup.WicCategory
        Get
            Return m_WicCategory
        End Get
        Set(value As C.Clinic.ViewModel.Lookup.WicCategory)

            ' Validation follows the transition. Choosing a value when none was set clears the
            ' error, and setting Nothing while already Nothing records it. Changing from one value
            ' to another, or from a value to Nothing, leaves existing errors as they are.
            If m_WicCategory Is Nothing AndAlso
                   value IsNot Nothing Then
                ClearValidationErrors("WicCategory")
                IsValidationErrorSummaryVisible = False
            ElseIf m_WicCategory Is Nothing AndAlso
                   value Is Nothing Then
                AddValidationError("WicCategory", StringTable.ValidationErrorMessages.Category.WicCategory, MessageType.Erratum)
                IsValidationErrorSummaryVisible = True
            End If

            m_WicCategory = value

            ' GetIsNewPregnancyConfirmation depends on the selection, so its change is raised
            ' together with WicCategory.
            RaisePropertyChanged("WicCategory", "GetIsNewPregnancyConfirmation")

        End Set
    End Property

    Public ReadOnly Property ActivelyCertifiedConfirmationDisplayText() As String
        Get
            Return m_ActivelyCertifiedConfirmationDisplayText
        End Get

    End Property

    Public ReadOnly Property NotActivelyCertifiedConfirmationDisplayText() As String
        Get
            Return m_NotActivelyCertifiedConfirmationDisplayText
        End Get

    End Property

    Public ReadOnly Property IsWoman() As Boolean
        Get
            Return m_IsWoman
        End Get

    End Property

    Public Property ShowPopup() As Boolean
        Get
            Return m_ShowPopup
        End Get
        Set(value As Boolean)
            m_ShowPopup = value
            RaisePropertyChanged("ShowPopup")
        End Set
    End Property


    Public ReadOnly Property IsActivelyCertified As Boolean
        Get
            Return m_IsActivelyCertified
        End Get

    End Property

    Public Property IsNewPregnancy() As Boolean
        Get
            Return m_IsNewPregnancy
        End Get
        Set(value As Boolean)
            m_IsNewPregnancy = value
            RaisePropertyChanged("IsNewPregnancy")
        End Set
    End Property

    Public ReadOnly Property SubsequentCertificationStartDate() As String
        Get
            Return m_SubsequentCertificationStartDate
        End Get
    End Property

    Public ReadOnly Property FutureSubsequentCertificationStartDate() As String
        Get
            Return m_FutureSubsequentCertificationStartDate
        End Get
    End Property


    ''' <summary>
    ''' True only when the constructor flagged a pregnancy confirmation and the current
    ''' selection is the Breastfeeding or Postpartum category.
    ''' </summary>
    Public ReadOnly Property GetIsNewPregnancyConfirmation() As Boolean
        Get
            Return m_GetIsNewPregnancyConfirmation AndAlso
                    ((WicCategory IsNot Nothing) AndAlso
                      ((WicCategory.ID = C.Model.WicCategory.Breastfeeding) OrElse
                       (WicCategory.ID = C.Model.WicCategory.Postpartum)))
        End Get
    End Property


    Public ReadOnly Property IsApplicationInEligible() As Boolean
        Get
            Return m_IsApplicationInEligible
        End Get
    End Property

    Public ReadOnly Property NewApplicationCommandText() As String
        Get
            Return m_NewApplicationCommandText
        End Get
    End Property

    Public ReadOnly Property NewApplicationCommand() As ICommand
        Get
            ' A new RelayCommand is built on each read; it can execute only while PageIsReadOnly
            ' is False.
            Return New RelayCommand(AddressOf OnReApply, Function() Not PageIsReadOnly)
        End Get
    End Property

    Public ReadOnly Property BPCancelCommand() As ICommand
        Get
            Return New RelayCommand(AddressOf OnCancel)
        End Get
    End Property

#End Region

#Region " Bindings Functions "

    ''' <summary>
    ''' Checks run in order: temporary certifications are refused outright, then Validate runs, then
    ''' a timing rule applies to active certifications before StartNewApplication does the work.
    ''' </summary>
    Private Sub OnReApply(param As Object)
        If Not m_IsTemporaryCertification Then
            If Validate() Then

                If IsActivelyCertified Then

                    ' Women always pass. Others pass only when the days from today to the
                    ' certification end are at most NoOfDaysBeforeRecertificationStarts; with a
                    ' setting of 30, an end 30 days away passes and 31 days away shows the message
                    ' below.
                    If If(IsWoman, True, (DateDiff(DateInterval.Day, TormevoDate.Today.Date, m_CertEndDate) <= SystemConfiguration.Current.NoOfDaysBeforeRecertificationStarts)) Then

                        If IsWoman Then
                            'This update will only be needed for WNP because here we are starting a new certification with the new WIC category Id 
                            'which can be NC, WNP
                            Certification.EndCurrentCertification(m_Certification.ID)
                        End If


                        ' m_IsBrandNewApplicationNeeded is still False on this path, so
                        ' StartNewApplication reuses and trims the existing application.
                        StartNewApplication()

                    Else

                        ' The earliest accepted day is the end date minus the configured lead
                        ' days; an end 60 days from now with 30 lead days names the day 30 days
                        ' from now.
                        ShowMessageBox("New application can't be accepted until " & m_CertEndDate.AddDays(-SystemConfiguration.Current.NoOfDaysBeforeRecertificationStarts).Date.ToShortDateString, _
                                       "Applying for new certification - Message", _
                                       System.Windows.MessageBoxButton.OK, _
                                       System.Windows.MessageBoxImage.Information,
                                       AddressOf OnOk, False)

                    End If

                ElseIf m_Individual.Application.ApplicationStatusID = ApplicationStatusType.InEligible Then

                    ' Ineligible and lapsed cases both discard the old application and have
                    ' StartNewApplication build a new one.
                    m_IsBrandNewApplicationNeeded = True
                    StartNewApplication()

                Else

                    m_IsBrandNewApplicationNeeded = True

                    StartNewApplication()

                End If

            End If

        Else

            ' The refusal message is formatted with the individual's full name.
            ShowMessageBox(String.Format(StringTable.Family.InformationMessages.ReApplyForCertificationNotAllowed, _
                                         m_Individual.FullName), _
                           "Applying for new certification - Message", _
                           System.Windows.MessageBoxButton.OK, _
                           System.Windows.MessageBoxImage.Information,
                           AddressOf OnOk, False)

        End If

    End Sub

    ''' <summary>
    ''' Cancel and the message box OK both just close the popup.
    ''' </summary>
    Private Sub OnCancel(param As Object)
        ShowPopup = False
    End Sub

    Private Sub OnOk(e As MessageBoxButtonPressedEventArgs)
        ShowPopup = False
    End Sub

    ''' <summary>
    ''' Mutates and returns the same Application. Anthropometric, bloodwork and lead test contacts
    ''' are dropped only when their validity check is explicitly False, so a Nothing result keeps
    ''' them. Dietary, immunization, referral, social and risk contact IDs are cleared
    ''' unconditionally.
    ''' </summary>
    Private Function NewApplication(ByVal _Application As Application) As Application

        Dim anthroContactWithinValidPeriod As Boolean? = _Application.IsAnthroContactWithinValidPeriod
        If anthroContactWithinValidPeriod.HasValue AndAlso anthroContactWithinValidPeriod.Value = False Then
            _Application.AnthropometricContact = Nothing
            _Application.AnthropometricContactID = Nothing
        End If

        Dim bloodworkContactWithinValidPeriod As Boolean? = _Application.IsBloodworkContactWithinValidPeriod
        If bloodworkContactWithinValidPeriod.HasValue AndAlso bloodworkContactWithinValidPeriod.Value = False Then
            _Application.BloodworkContact = Nothing
            _Application.BloodworkContactID = Nothing
        End If

        Dim leadTestContactWithinValidPeriod As Boolean? = _Application.IsLeadTestContactWithinValidPeriod
        If leadTestContactWithinValidPeriod.HasValue AndAlso leadTestContactWithinValidPeriod.Value = False Then
            _Application.LeadTestContact = Nothing
            _Application.LeadTestContactID = Nothing
        End If

        _Application.DietaryContactID = Nothing
        _Application.ImmunizationContactID = Nothing
        _Application.ReferralContactID = Nothing
        _Application.SocialContactID = Nothing
        _Application.RiskContactID = Nothing

        Return _Application

    End Function


#End Region

#Region "Methods"

    ''' <summary>
    ''' Fills m_WicCategories for women and m_WicCategory for others; the constructor calls it once,
    ''' with the active certification or Nothing.
    ''' </summary>
    Private Sub GetWicCategories(ByVal _Certification As Certification)

        If IsWoman Then

            ' Women are never offered Infant or Child_Participant.
            Dim _WicCategories As List(Of C.Clinic.ViewModel.Lookup.WicCategory) =
            ((ConfigurationVM.WicCategories.Where(Function(_WicCategory) _WicCategory.ID <> C.Model.WicCategory.Infant AndAlso _WicCategory.ID <> C.Model.WicCategory.Child_Participant)).ToList)

            If _Certification IsNot Nothing Then

                ' A current Breastfeeding or Postpartum category narrows the choice to pregnancy
                ' alone. Any other current category is excluded from the choices.
                If _Certification.ctWICCategoryID = C.Model.WicCategory.Breastfeeding OrElse
                      _Certification.ctWICCategoryID = C.Model.WicCategory.Postpartum Then

                    m_WicCategories = (_WicCategories.Where(Function(_WicCategory) (_WicCategory.ID = WicCategoryType.Pregnancy))).ToList

                Else

                    ' This exclusion compares WicCategory.ID, while the test above reads
                    ' ctWICCategoryID.
                    m_WicCategories = (_WicCategories.Where(Function(_WicCategory) (_WicCategory.ID <> _Certification.WicCategory.ID))).ToList

                End If

            Else

                ' With no active certification, every woman category stays selectable.
                m_WicCategories = _WicCategories

            End If

        Else

            If _Certification IsNot Nothing Then

                ' A non-woman with an active certification is set to Child_Participant with no
                ' choice offered.
                m_WicCategory = (ConfigurationVM.WicCategories.Where(Function(_WicCategory) (_WicCategory.ID = WicCategoryType.Child_Participant))).FirstOrDefault

            Else

                ' Without one, the child's own WicCategory picks the entry, and FirstOrDefault
                ' yields Nothing if none matches; the assignment converts m_Individual to Child,
                ' so this branch relies on non-women being Child instances.
                Dim _Child As Child = m_Individual
                m_WicCategory = (ConfigurationVM.WicCategories.Where(Function(_WicCategory) (_WicCategory.ID = _Child.WicCategory))).FirstOrDefault

            End If

        End If

    End Sub

    ''' <summary>
    ''' Steps run in order. The application object is prepared, then family and identity proofs are
    ''' cleared, and the model call creates the application. Certification status is then reset,
    ''' cached entries are evicted, and the popup closes before ReApplicationCommand is raised.
    ''' </summary>
    Private Sub StartNewApplication()

        Dim appObj As Application = m_Individual.Application
        ' Captured before appObj may be replaced, so the pregnancy rule below sees the old
        ' category; its Value must be set whenever that rule is reached.
        Dim appWicCategoryId As Integer? = appObj.WICCategoryID

        If m_IsBrandNewApplicationNeeded Then

            ' A fresh Application carries only the individual's ID before the common fields below
            ' are set.
            appObj = New Application
            appObj.IndividualID = m_Individual.ID

        Else

            appObj = NewApplication(appObj)

            If IsWoman Then

                If IsActivelyCertified Then

                    'Remove the pregnancy ONLY if earlier WIC Category was 2 or 3 and new selection WIC category is 1
                    If (appWicCategoryId.Value = 2 OrElse
                        appWicCategoryId.Value = 3) AndAlso
                        m_WicCategory.ID = WicCategoryType.Pregnancy Then

                        appObj.PregnancyID = Nothing
                        appObj.Pregnancy = Nothing

                    End If

                Else

                    ' The earlier pregnancy is kept only when the pregnancy confirmation applied
                    ' and the user did not mark a new pregnancy; in every other case it is
                    ' cleared.
                    If Not GetIsNewPregnancyConfirmation OrElse IsNewPregnancy Then

                        appObj.PregnancyID = Nothing
                        appObj.Pregnancy = Nothing

                    End If

                End If

            End If

        End If

        appObj.ApplicationDate = TormevoDate.Today
        appObj.WICCategory = m_WicCategory
        ' Single needs exactly one Open entry in ConfigurationVM.ApplicationStatuses; none or
        ' several make it throw.
        appObj.ApplicationStatus = (ConfigurationVM.ApplicationStatuses.Where(Function(_AppStatus) _AppStatus.ID = ApplicationStatusType.Open) _
                                                                       .Select(Function(_AppStatus) _AppStatus.ApplicationStatusModel)).Single

        ' Reapplying marks the individual as physically present and drops any exception reason for
        ' that.
        If Not m_Individual.IsPhysicalPresence Then
            m_Individual.IsPhysicalPresence = True
            m_Individual.PhysicalPresencelkExceptionReasonID = Nothing
        End If



        ' Runs before the model's StartNewApplication, so the cleared proofs are already on appObj
        ' and m_Family when they are passed on.
        ReApplyForCertificationProcess(appObj)

        If Me.IsWoman Then
            Dim _Woman As Woman = m_Individual

            ' The category code and enum are both taken from m_WicCategory, which Validate
            ' guarantees is set for women.
            _Woman.WicCategoryData = m_WicCategory.CategoryCode.ToString
            appObj = m_Individual.StartNewApplication(appObj, _Woman, m_WicCategory.ID, m_Family)
            _Woman.WicCategory = CType(m_WicCategory.ID, C.Model.WicCategory)
        Else
            appObj = m_Individual.StartNewApplication(appObj, m_Family)
        End If

        appObj.Individual = m_Individual
        ' Certification status is reset only after the model has created the application and
        ' linked it to the individual.
        m_Individual.ResetCertificationStatus(WICStatusChangeAction.NonCertifiableSystemDetermination)

        ' Both cached entries, keyed by the individual's ID, are removed after the model call.
        Cache.Remove(appObj, m_Individual.ID)
        Cache.Remove(m_Individual, m_Individual.ID)


        PostStatusMessage("Application has been successfully created for " & m_Individual.FullName)

        ShowPopup = False
        ' Listeners are notified only after the popup flag has been cleared.
        RaiseEvent ReApplicationCommand()

    End Sub

    ''' <summary>
    ''' Family proofs are cleared unless another ever-certified living member has an Open
    ''' application dated today; with only one living member the flag stays False, so they are
    ''' always cleared.
    ''' </summary>
    Private Sub ReApplyForCertificationProcess(ByRef ApplicationObj As Application)

        Dim IsAnyGeneralApplStarted As Boolean
        Dim _FamilyLivingIndividualList As List(Of Individual) = m_Family.LivingIndividuals

        If _FamilyLivingIndividualList.Count > 1 Then
            IsAnyGeneralApplStarted = _FamilyLivingIndividualList _
            .Any(Function(_I) _I.Application.ApplicationStatusID = ApplicationStatusType.Open AndAlso
                 _I.Application.ApplicationDate.Date = Model.TormevoDate.Today.Date AndAlso
                 _I.ID <> m_Individual.ID AndAlso
                 _I.IsEverCertified)
        End If

        If Not IsAnyGeneralApplStarted Then
            m_Family.VoterRegistration = Nothing
            m_Family.ResidenceProof = Nothing
        End If

        ' For non-women this is False, so the guardian's document is kept. For women, the test
        ' below passes only when IsParticipant is True and a document is on file, because its last
        ' clause excludes Nothing.
        Dim ParentGuardian1_IsParticipant? As Boolean = If(IsWoman, m_Family.ParentGuardian1.IsParticipant, False)

        If (ParentGuardian1_IsParticipant Is Nothing OrElse
               ParentGuardian1_IsParticipant.GetValueOrDefault) AndAlso
               m_Family.ParentGuardian1.IdentityDocument IsNot Nothing AndAlso
               ParentGuardian1_IsParticipant IsNot Nothing Then
            m_Family.ParentGuardian1.IdentityDocument = Nothing
            m_Family.ParentGuardian1.IdentityDocumentID = Nothing
            m_Family.UpdateParentGuardian1()
        End If

        ' The application's identification proof is cleared on every path.
        ApplicationObj.IdentificationProof = Nothing

    End Sub

    ''' <summary>
    ''' Only women must pick a category; others always pass because GetWicCategories assigns their
    ''' category.
    ''' </summary>
    Private Function Validate() As Boolean

        If IsWoman AndAlso
                WicCategory Is Nothing Then

            AddValidationError("WicCategory", StringTable.ValidationErrorMessages.Category.WicCategory, MessageType.Erratum)
            RaisePropertyChanged("WicCategory")

            IsValidationErrorSummaryVisible = True
            Return False
        End If

        Return True

    End Function

#End Region

#Region " Command Events "

    ''' <summary>
    ''' Raised at the end of StartNewApplication, after the popup has been closed.
    ''' </summary>
    Public Event ReApplicationCommand()

#End Region

End Class
