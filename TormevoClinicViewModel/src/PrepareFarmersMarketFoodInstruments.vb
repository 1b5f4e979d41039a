' Prepares and issues farmers market food instruments (checks, booklets or EBT benefits, chosen by
' system configuration) to a family's eligible members. Construction reads the family, season and
' eligible members, narrows them by the selected individual, then Initialize loads existing
' participations, funding levels and state values, builds redemption periods and participant
' wrappers, sets eligibility and may reopen pending delayed signatures. Selection and benefit
' edits on participants raise events that recompute each period's eligible members, amounts and
' check counts, which drive CanIssue and IssueCommand. Issuing runs as an asynchronous task that
' checks funds and inventory, saves instruments with participations, then opens a booklet or
' print-and-sign popup whose handlers post status and navigate away.
Imports System.Windows
Imports System.Windows.Input
Imports Microsoft.Practices.Composite.Presentation.Events
Imports Tormevo.Common.WebServices
Imports Tormevo.Framework
Imports Tormevo.Clinic.ViewModel.View
Imports Tormevo.Clinic.ViewModel.Events
Imports Tormevo.Model
Imports Tormevo.ProxyService

''' <summary>
''' Holds one issuance session for the current family: the participant wrappers, the redemption
''' periods offered, the participations already on record and the popup view models opened after
''' issuing.
''' </summary>
Public Class PrepareFarmersMarketFoodInstruments
    Inherits ViewModelBase

#Region " private properties "

    ''' <summary>
    ''' Replaced on each check or EBT issue and when delayed signatures are reopened;
    ''' SaveButtonPressed and SaveLaterButtonClicked handlers are attached to each new instance.
    ''' </summary>
    Private m_PrintandSign As PrintandSign
    ''' <summary>
    ''' Starts True because every FarmersMarketParticipant also starts selected; CheckSelection
    ''' keeps it in step afterwards without touching the members.
    ''' </summary>
    Private m_SelectAll As Boolean = True
    ''' <summary>
    ''' Created only when Initialize finds certified members; otherwise it stays Nothing, which
    ''' Participants, SelectAll and ValidationErrors all guard against.
    ''' </summary>
    Private m_FoodInstrumentIssuanceMembers As IList(Of FarmersMarketParticipant)
    Private m_IssueFarmersMarketBooklets As IssueFarmersMarketBooklets
    ''' <summary>
    ''' Stays Nothing when no state eligibility record exists for the year, in which case
    ''' MaxFamilyBenefit falls back to its large default.
    ''' </summary>
    Private m_MaxFamilyBenefit As Nullable(Of Decimal)
    Private m_CurrentFundingLevel As Decimal
    ''' <summary>
    ''' Zero means no individual is selected; InitializeBasedOnSelectedIndividual then keeps every
    ''' eligible member without the foster filter.
    ''' </summary>
    Private m_SelectedIndividualID As Integer
    ''' <summary>
    ''' Pending delayed-signature links loaded in check or EBT mode; passed to PrintandSign and
    ''' reloaded after each new save.
    ''' </summary>
    Private m_DsFMFIParticipations As List(Of DelayedSignatureFMFoodInstrumentFMParticipation)
    ''' <summary>
    ''' Filled only by SaveDelayedSignatureParticipations, so it is Nothing until a check or EBT
    ''' issue has run in this session.
    ''' </summary>
    Private m_DsFMParticipations As List(Of DelayedSignatureFarmersMarketParticipation)

#End Region

#Region "Public Properties"


    ''' <summary>
    ''' Face value of one check, copied from the state eligibility record; it stays zero when no
    ''' record exists, which makes every check count zero.
    ''' </summary>
    Public Property CheckDenomination As Decimal
    ''' <summary>
    ''' Built by InitializeRedemptionPeriods during Initialize; it is Nothing before that and when
    ''' the family has no certified members.
    ''' </summary>
    Public Property RedemptionPeriods As IList(Of RedemptionPeriod)

    ''' <summary>
    ''' Raising the change lets the view bind to the new booklet popup created after an issue.
    ''' </summary>
    Public Property IssueFarmersMarketBookletsVM As IssueFarmersMarketBooklets
        Get
            Return m_IssueFarmersMarketBooklets
        End Get
        Set(ByVal value As IssueFarmersMarketBooklets)
            m_IssueFarmersMarketBooklets = value
            RaisePropertyChanged("IssueFarmersMarketBookletsVM")
        End Set
    End Property

    ''' <summary>
    ''' Raising the change lets the view bind to the print-and-sign popup created after an issue or
    ''' when delayed signatures are reopened.
    ''' </summary>
    Public Property PrintandSignVM As PrintandSign
        Get
            Return m_PrintandSign
        End Get
        Set(ByVal value As PrintandSign)
            m_PrintandSign = value
            RaisePropertyChanged("PrintandSignVM")
        End Set
    End Property

    Public ReadOnly Property Participants As IList(Of FarmersMarketParticipant)
        Get
            Return m_FoodInstrumentIssuanceMembers
        End Get
    End Property

    ''' <summary>
    ''' Falls back to Int32.MaxValue when no state maximum was loaded, so the per-family cap in
    ''' UpdateRedemptionPeriod never trims the total.
    ''' </summary>
    Public ReadOnly Property MaxFamilyBenefit As Decimal
        Get
            Return If(m_MaxFamilyBenefit, Int32.MaxValue)
        End Get
    End Property


    ''' <summary>
    ''' Pushes the new value only onto eligible members that differ from it; each change re-enters
    ''' CheckSelection, so m_SelectAll can flip during the loop before settling on the final
    ''' selected-versus-eligible comparison.
    ''' </summary>
    Public Property SelectAll As Boolean
        Get
            Return m_SelectAll
        End Get
        Set(ByVal value As Boolean)
            m_SelectAll = value
            If m_FoodInstrumentIssuanceMembers IsNot Nothing AndAlso m_FoodInstrumentIssuanceMembers.Count <> 0 Then
                For Each _Member As FarmersMarketParticipant In m_FoodInstrumentIssuanceMembers
                    If _Member.IsEligible AndAlso _Member.IsSelected <> value Then _Member.IsSelected = value
                Next
            End If
            RaisePropertyChanged("SelectAll")
        End Set
    End Property

    ''' <summary>
    ''' True when at least one participant is selected and the periods together offer at least one
    ''' check; with fund logic on, the funding used must also be below the maximum, so a level of
    ''' 1000 against a maximum of 1000 returns False. Either setting of IsFMEBT applies the same
    ''' test.
    ''' </summary>
    Public ReadOnly Property CanIssue As Boolean
        Get
            If IsFundLogicEnabled Then
                If IsFMEBT Then
                    Return (SelectedParticipants IsNot Nothing AndAlso SelectedParticipants.Count > 0 AndAlso RedemptionPeriods IsNot Nothing AndAlso RedemptionPeriods.Select(Function(_Periods) _Periods.TotalNoOfChecks).Sum() > 0 AndAlso CurrentFundingLevel < MaximumFundingLevel)
                Else
                    Return (SelectedParticipants IsNot Nothing AndAlso SelectedParticipants.Count > 0 AndAlso RedemptionPeriods IsNot Nothing AndAlso RedemptionPeriods.Select(Function(_Periods) _Periods.TotalNoOfChecks).Sum() > 0 AndAlso CurrentFundingLevel < MaximumFundingLevel)
                End If
            End If
            ' Reached only when fund logic is off, so funding levels play no part in the result.
            Return (SelectedParticipants IsNot Nothing AndAlso SelectedParticipants.Count > 0 AndAlso RedemptionPeriods IsNot Nothing AndAlso RedemptionPeriods.Select(Function(_Periods) _Periods.TotalNoOfChecks).Sum() > 0)
        End Get

    End Property

#Region "Out of Box"

    ''' <summary>
    ''' Each mode flag reads the global configuration on every access; issuing tests booklets first,
    ''' then checks, then EBT.
    ''' </summary>
    Public ReadOnly Property IsFMChecks As Boolean
        Get
            Return SystemConfiguration.Current.IsFMChecks
        End Get
    End Property

    Public ReadOnly Property IsFMBooklets As Boolean
        Get
            Return SystemConfiguration.Current.IsFMBooklets
        End Get
    End Property

    Public ReadOnly Property IsFMEBT As Boolean
        Get
            Return SystemConfiguration.Current.IsFMEBT
        End Get
    End Property

    Public ReadOnly Property IsFundLogicEnabled As Boolean
        Get
            Return SystemConfiguration.Current.ExamineFMFunds
        End Get
    End Property

    ''' <summary>
    ''' Checks and EBT share one title; any other mode is treated as booklets.
    ''' </summary>
    Public ReadOnly Property PopupTitle As String
        Get
            If (IsFMChecks OrElse IsFMEBT) Then
                Return "Sign for Farmers Market Instruments"
            Else
                Return "Sign for Farmers Market Booklets"
            End If

        End Get
    End Property

#End Region

    ''' <summary>
    ''' Concatenates the base errors with each participant's errors, such as a rejected
    ''' MaximumBenefit; OnValidation raises the change notification so the summary refreshes.
    ''' </summary>
    Public Overrides ReadOnly Property ValidationErrors() As IEnumerable(Of System.Tuple(Of String, MessageType))
        Get
            Dim localErrors = MyBase.ValidationErrors
            ' With no participants only the base errors apply.
            If m_FoodInstrumentIssuanceMembers Is Nothing OrElse m_FoodInstrumentIssuanceMembers.Count = 0 Then Return localErrors
            For Each _MemberError As FarmersMarketParticipant In m_FoodInstrumentIssuanceMembers
                If _MemberError.ValidationErrors.Count > 0 Then
                    localErrors = localErrors.Concat(_MemberError.ValidationErrors)
                End If
            Next
            Return localErrors
        End Get
    End Property
    ''' <summary>
    ''' Nothing when unconfigured, in which case IssueFMFoodInstruments uses 35 days past the period
    ''' end as the expiration.
    ''' </summary>
    Public ReadOnly Property FMExpiresAfterDays() As Nullable(Of Integer)
        Get
            Return SystemConfiguration.Current.FMExpiresafterDays
        End Get
    End Property
#End Region
#Region "private properties"
    ''' <summary>
    ''' Participation records for the family; used to exclude members already issued in a period and
    ''' to judge eligibility. Replaced by this session's new records after an issue and reloaded
    ''' when the booklet popup closes.
    ''' </summary>
    Private Property Participations As IList(Of FarmersMarketParticipation)
    ''' <summary>
    ''' Eligible members after the selected-individual filter and the order reversal.
    ''' </summary>
    Private Property CertifiedMembers As IList(Of FoodInstrumentIssuance)
    ''' <summary>
    ''' Read from the clinic's season during Initialize; zero makes CheckLowFunding report the
    ''' program as unfunded.
    ''' </summary>
    Private Property MaximumFundingLevel As Decimal
    Private Property CurrentSeason As FarmersMarketSeason
    Private Property CurrentFamily As Family

    ''' <summary>
    ''' The setter raises CanIssue because CanIssue compares this level against MaximumFundingLevel
    ''' when fund logic is enabled.
    ''' </summary>
    Private Property CurrentFundingLevel As Decimal
        Get
            Return m_CurrentFundingLevel
        End Get
        Set(ByVal value As Decimal)
            m_CurrentFundingLevel = value
            RaisePropertyChanged("CanIssue")
        End Set
    End Property

#End Region
#Region "Private Properties"

    ''' <summary>
    ''' The Where is deferred, so each enumeration reflects the members' current IsSelected values
    ''' rather than a snapshot.
    ''' </summary>
    Private ReadOnly Property SelectedParticipants As IEnumerable(Of FarmersMarketParticipant)
        Get
            If Participants Is Nothing Then Return Nothing
            Return Participants.Where(Function(_Member) _Member.IsSelected)
        End Get
    End Property

    ''' <summary>
    ''' Set only by InitializeBasedOnSelectedIndividual; Nothing when the ID is zero or not found
    ''' among living individuals.
    ''' </summary>
    Private ReadOnly Property SelectedIndividual As Individual
        Get
            Return m_SelectedIndividual
        End Get
    End Property

    ''' <summary>
    ''' Name printed on every instrument; chosen in InitializeBasedOnSelectedIndividual.
    ''' </summary>
    Private ReadOnly Property PrintName() As String
        Get
            Return m_PrintName
        End Get
    End Property


#End Region

#Region "Events"
    ''' <summary>
    ''' Handled by OnDisplaySpinner to toggle IsPageLoading; raised True when an issue starts and
    ''' False in the issue's Finally block.
    ''' </summary>
    Public Event DisplaySpinner(ByVal Display As Boolean)
#End Region

#Region "Constructor"
    ''' <summary>
    ''' Takes the family, season, eligible members and selected individual from the navigation
    ''' manager and the current clinic; promptforFarmersMarketPeriod holds the current family.
    ''' </summary>
    Public Sub New()
        Dim promptforFarmersMarketPeriod = ParticipantServicesNavigationManager.Current.CurrentFamily
        ' Nothing when the clinic is not in a season, which makes Init post the no-season message
        ' and skip all loading.
        Dim _Season = FoodIssuance.DetermineIfClinicIsInAFarmersMarketSeason(Model.Clinic.Current.ID)
        Dim _EligibleMembers = FoodIssuance.GetEligibleFarmersMarketFoodInstrumentIssuanceMembers(ParticipantServicesNavigationManager.Current.CurrentFamily)
        ' Must be set before Init, because Init hands this field to
        ' InitializeBasedOnSelectedIndividual.
        m_SelectedIndividualID = ParticipantServicesNavigationManager.Current.CurrentIndividual.ID
        Init(promptforFarmersMarketPeriod, _Season, _EligibleMembers)
        HelpLink = Help.Issue_FM_Food_Instruments
        AddHandler DisplaySpinner, AddressOf OnDisplaySpinner

    End Sub

    ''' <summary>
    ''' Lets a caller supply the family, season, eligible members and selected individual directly
    ''' instead of reading them from navigation state.
    ''' </summary>
    Public Sub New(ByVal Family As Family, ByVal Season As FarmersMarketSeason, ByVal _EligibleMembers As IList(Of FoodInstrumentIssuance), ByVal SelectedIndividualID As Integer)
        m_SelectedIndividualID = SelectedIndividualID
        Init(Family, Season, _EligibleMembers)
        AddHandler DisplaySpinner, AddressOf OnDisplaySpinner
    End Sub


    ''' <summary>
    ''' Loads nothing unless both a family and a season are present; a missing family with a season
    ''' present posts no message.
    ''' </summary>
    Private Sub Init(ByVal Family As Family, ByVal Season As FarmersMarketSeason, ByVal _EligibleMembers As IList(Of FoodInstrumentIssuance))
        ListenforErrorChanges = True
        HelpLink = Help.Issue_FM_Food_Instruments
        If Family IsNot Nothing AndAlso Season IsNot Nothing Then
            ' Subscribes on the UI thread so participants publishing this event after a
            ' MaximumBenefit edit refresh the validation summary here.
            EventAggregatorservice.EventService.GetEvent(Of PrepareFarmersMarketFoodInstrumentsValidation).Subscribe(AddressOf OnValidation, ThreadOption.UIThread)
            CurrentFamily = Family
            CurrentSeason = Season
            ' Must run before Initialize, which reads the CertifiedMembers and print name set
            ' here.
            InitializeBasedOnSelectedIndividual(_EligibleMembers, m_SelectedIndividualID)
            Initialize()
        Else
            If Season Is Nothing Then
                PostStatusMessage(StringTable.Food.FarmersMarket.FoodInstrument.ValidationErrorMessages.NoFarmersMarketSeason)
            End If
        End If
    End Sub
    Private m_PrintName As String
    Private m_SelectedIndividual As Individual
    ''' <summary>
    ''' With a selected foster child only that child is kept; with any other selected individual
    ''' every non-foster member is kept; with ID zero or no eligible members the list is used as
    ''' given.
    ''' </summary>
    Private Sub InitializeBasedOnSelectedIndividual(ByVal EligibleMembers As IList(Of FoodInstrumentIssuance), ByVal SelectedIndividualID As Integer)
        m_SelectedIndividualID = SelectedIndividualID
        If SelectedIndividualID <> 0 Then m_SelectedIndividual = CurrentFamily.LivingIndividuals.Find(Function(e) e.ID = SelectedIndividualID)
        ' A selected foster child prints under their own name; every other case prints under the
        ' first parent or guardian.
        m_PrintName = If(SelectedIndividual IsNot Nothing AndAlso SelectedIndividual.IsFosterChild, SelectedIndividual.FullName, CurrentFamily.ParentGuardian1.FullName)
        If (EligibleMembers IsNot Nothing AndAlso EligibleMembers.Count <> 0 AndAlso m_SelectedIndividualID <> 0) Then
            If (SelectedIndividual.IsFosterChild) Then
                CertifiedMembers = EligibleMembers.Where(Function(e) e.Individual.ID = SelectedIndividual.ID).Select(Function(e) e).ToList()
            Else
                CertifiedMembers = EligibleMembers.Where(Function(e) e.Individual.IsFosterChild = False).Select(Function(e) e).ToList()
            End If
        Else
            CertifiedMembers = EligibleMembers
        End If
        ' Reverses the service order, so participants appear in the opposite order from the
        ' eligible members list.
        CertifiedMembers = CertifiedMembers.Reverse().ToList()
    End Sub

    Private Sub OnDisplaySpinner(Display As Boolean)
        IsPageLoading = Display
    End Sub
    ''' <summary>
    ''' Order matters: CheckDenomination and m_MaxFamilyBenefit must be loaded before periods and
    ''' participant wrappers copy them, UpdateEligibility needs both periods and participants, and
    ''' RefreshFamilyIssuanceAggregation runs last over the finished state.
    ''' </summary>
    Private Sub Initialize()

        If CertifiedMembers IsNot Nothing AndAlso CertifiedMembers.Any() Then
            m_FoodInstrumentIssuanceMembers = New List(Of FarmersMarketParticipant)
            Participations = FoodIssuance.GetCurrentFarmersMarketFoodInstrumentParticipations(CurrentFamily.ID)
            ' Reads the clinic's season again to take its MaximumFundingLevel.
            MaximumFundingLevel = FoodIssuance.DetermineIfClinicIsInAFarmersMarketSeason(Model.Clinic.Current.ID).MaximumFundingLevel
            ' Both levels must be set before CheckLowFunding, which divides their difference by
            ' the maximum.
            CurrentFundingLevel = CheckFundsUsed()
            CheckLowFunding()
            Dim _FarmersMarketStateEligibility = FoodIssuance.GetFarmersMarketStateEligibilityforCurrentYear()
            ' Without a record for the year CheckDenomination stays zero and MaxFamilyBenefit
            ' keeps its fallback.
            If _FarmersMarketStateEligibility IsNot Nothing Then
                CheckDenomination = _FarmersMarketStateEligibility.CheckDenomination
                m_MaxFamilyBenefit = _FarmersMarketStateEligibility.MaximumFamilyBenefit
            End If
            InitializeRedemptionPeriods()
            InitializeEligibleMembers()
            UpdateEligibility()
            ' Pending delayed signatures are looked up only in check and EBT modes; if any exist,
            ' the print-and-sign popup opens at load.
            If (IsFMChecks OrElse IsFMEBT) Then
                m_DsFMFIParticipations = GetDelayedSignatureFarmersMarketFoodInstrumentParticipations()
                If (m_DsFMFIParticipations IsNot Nothing AndAlso m_DsFMFIParticipations.Any()) Then ProcessDelayedSignatures()
            End If
            RefreshFamilyIssuanceAggregation()

        Else
            ' With no certified members the lists stay Nothing and CanIssue stays False.
            PostStatusMessage(StringTable.Food.FarmersMarket.FoodInstrument.ValidationErrorMessages.NoParticipantsForFarmersMarketBenefits)
        End If
    End Sub

#Region "Initialization routines"

    ''' <summary>
    ''' Each wrapper copies CheckDenomination at construction, so the denomination must already be
    ''' loaded; its update and selection events feed the family aggregation.
    ''' </summary>
    Private Sub InitializeEligibleMembers()
        For Each _Member As FoodInstrumentIssuance In CertifiedMembers
            Dim _NewParticipant As FarmersMarketParticipant = New FarmersMarketParticipant(_Member, CheckDenomination)
            AddHandler _NewParticipant.OnUpdate, AddressOf OnUpdate
            AddHandler _NewParticipant.OnParticipantSelectionChanged, AddressOf OnParticipantSelectionChanged
            m_FoodInstrumentIssuanceMembers.Add(_NewParticipant)
        Next
    End Sub

    ''' <summary>
    ''' Booklets get one period per qualifying season period. Checks and EBT get at most one period,
    ''' starting at the later of today and the earliest unfinished season period's start and lasting
    ''' 30 days.
    ''' </summary>
    Private Sub InitializeRedemptionPeriods()
        RedemptionPeriods = New List(Of RedemptionPeriod)
        If CurrentSeason Is Nothing OrElse CurrentSeason.FarmersMarketRedemptionPeriods Is Nothing Then Exit Sub

        ' For booklets, a period is offered if it is running today or starts after today but
        ' before the TormevoDate.AddDays(60) cutoff. The loop runs in every mode, but only
        ' booklets add periods here.
        For Each availablePeriod In CurrentSeason.FarmersMarketRedemptionPeriods.Where(Function(_Periods) (_Periods.RedemptionPeriodStartDate <= TormevoDate.Today.Date And _Periods.RedemptionPeriodEndDate >= TormevoDate.Today.Date) Or (_Periods.RedemptionPeriodStartDate > TormevoDate.Today.Date And _Periods.RedemptionPeriodStartDate < TormevoDate.AddDays(60))) _
                                  .OrderBy(Function(_Periods) _Periods.RedemptionPeriodStartDate)
            If IsFMBooklets Then
                RedemptionPeriods.Add(New RedemptionPeriod() With {
                                  .Fdtu = availablePeriod.RedemptionPeriodStartDate,
                                  .Ldtu = availablePeriod.RedemptionPeriodEndDate,
                                  .CheckDenomination = CheckDenomination,
                                  .MaximumFamilyBenefit = MaxFamilyBenefit,
                                  .RedemptionPeriodID = availablePeriod.ID
                                  })
            End If

        Next
        If (IsFMChecks OrElse IsFMEBT) Then

            ' Defaults to today, so without a current federal fiscal year the date test below
            ' passes.
            Dim _firstCheckCanBeRedeemedDate As Date = TormevoDate.Today
            Dim _currentFiscalYear As FiscalYear = FiscalYear.GetCurrent(YearTypeEnum.Federal)
            If _currentFiscalYear IsNot Nothing Then
                Dim _stateAgencyID As Integer = Model.Clinic.Current.LocalAgency.StateAgencyID
                ' The state record for the fiscal year and state agency supplies the date before
                ' which no check or EBT period is offered.
                Dim AnnualIssuancecount As FarmersMarketStateEligibility = FarmersMarketStateEligibility.GetFarmersMarketStateEligibility(_currentFiscalYear.ID, _stateAgencyID)
                _firstCheckCanBeRedeemedDate = AnnualIssuancecount.AvailableStartDate
            End If
            ' Before that date no period is added, so CanIssue stays False.
            If TormevoDate.Today >= _firstCheckCanBeRedeemedDate Then
                ' Picks the earliest season period that has not yet ended.
                Dim _RedemptionPeriod = CurrentSeason.FarmersMarketRedemptionPeriods _
                                               .Where(Function(RP) RP.RedemptionPeriodEndDate >= TormevoDate.Today) _
                                               .OrderBy(Function(RP) RP.RedemptionPeriodStartDate) _
                                               .FirstOrDefault()
                If _RedemptionPeriod IsNot Nothing Then
                    Dim newRedemptionPeriod As New RedemptionPeriod() With {
                                    .CheckDenomination = CheckDenomination,
                                    .MaximumFamilyBenefit = MaxFamilyBenefit,
                                    .RedemptionPeriodID = _RedemptionPeriod.ID
                                   }
                    ' For a period from June 1 to September 30 seen on June 10, Fdtu is June 10
                    ' and Ldtu July 10; for a period starting July 1, Fdtu is July 1 and Ldtu July
                    ' 31.
                    If _RedemptionPeriod.RedemptionPeriodStartDate > TormevoDate.Today Then
                        newRedemptionPeriod.Fdtu = _RedemptionPeriod.RedemptionPeriodStartDate
                    Else
                        newRedemptionPeriod.Fdtu = TormevoDate.Today
                    End If
                    newRedemptionPeriod.Ldtu = newRedemptionPeriod.Fdtu.AddDays(30)
                    RedemptionPeriods.Add(newRedemptionPeriod)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Selection changes first update the SelectAll box, then rerun the same refresh as a benefit
    ''' edit.
    ''' </summary>
    Private Sub OnParticipantSelectionChanged()
        CheckSelection()
        OnUpdate()
    End Sub

    ''' <summary>
    ''' Marks the page dirty, recomputes each period's participants and amounts, and re-evaluates
    ''' CanIssue.
    ''' </summary>
    Private Sub OnUpdate()
        PageIsDirty = True
        RefreshFamilyIssuanceAggregation()
        RaisePropertyChanged("CanIssue")
    End Sub

    ''' <summary>
    ''' SelectAll becomes True when the selected count equals the eligible count: 3 eligible with 3
    ''' selected gives True, with 2 selected gives False. It writes the field directly because the
    ''' property setter would push the value back onto members.
    ''' </summary>
    Private Sub CheckSelection()
        If Participants IsNot Nothing Then
            Dim _SelectedOnes As Integer = Participants.Where(Function(_Members) _Members.IsSelected).Count
            Dim _EligibleOnes As Boolean = (_SelectedOnes = Participants.Where(Function(_Members) _Members.IsEligible).Count)
            If m_SelectAll = _EligibleOnes Then Exit Sub
            m_SelectAll = _EligibleOnes
            RaisePropertyChanged("SelectAll")
        End If
    End Sub

    ''' <summary>
    ''' For each period, eligible participants are the selected ones with no non-deleted
    ''' participation in that period; the period then recomputes its totals, and any message it ends
    ''' with is shown in its own message box.
    ''' </summary>
    Private Sub RefreshFamilyIssuanceAggregation()
        If RedemptionPeriods Is Nothing Or Participants Is Nothing Then Exit Sub
        For Each period As RedemptionPeriod In RedemptionPeriods
            period.Message = Nothing
            ' Rows for other periods or deleted rows map to Nothing, which becomes 0 for Integer,
            ' so they only exclude a member whose ID is 0.
            period.EligibleParticipants = SelectedParticipants.Where(Function(_Member) Not Participations.Select(Function(_P) If(_P.FarmersMarketRedemptionPeriodID = period.RedemptionPeriodID And _P.IsDeleted = False, _P.IndividualID, Nothing)).Contains(_Member.Individual.ID)).ToList()
            ' The amount already issued is looked up by the family of the first eligible
            ' participant and the period ID.
            If period.EligibleParticipants.Any Then period.AmountIssued = FarmersMarketFoodInstrument.GetFarmersMarketRedemptionPeriodIssuanceAmountByFamily(period.EligibleParticipants(0).Individual.FamilyID, period.RedemptionPeriodID)
            If SelectedParticipants.Any() AndAlso period.EligibleParticipants.Count = 0 Then
                period.Message = "Food instruments already issued to this family."
            End If
            ' UpdateRedemptionPeriod can replace the message set above with an already-issued
            ' amount or a cap message.
            period.UpdateRedemptionPeriod()
            If period.Message IsNot Nothing Then
                ' A fresh message box view model is created before each alert.
                MessageBoxVM = New MessageBoxVM()
                ShowMessageBox(period.Message, "Issuance Alert", MessageBoxButton.OK, MessageBoxImage.Information, Nothing, False)
            End If
        Next
    End Sub

    ''' <summary>
    ''' A member stays eligible while the number of distinct period IDs in their non-deleted
    ''' participations is below the number of periods offered: with one period offered and one
    ''' participation, 1 &lt; 1 fails and the member becomes ineligible and deselected. The count
    ''' includes every period ID in Participations, not only those now offered.
    ''' </summary>
    Private Sub UpdateEligibility()
        For Each _Member As FarmersMarketParticipant In m_FoodInstrumentIssuanceMembers
            ' With no participations on record every member keeps its current eligibility.
            If Participations Is Nothing OrElse Participations.Count <= 0 Then Continue For
            _Member.IsEligible = (If(RedemptionPeriods IsNot Nothing, Participations.Where(Function(_P) _P.IndividualID = _Member.Individual.ID And _P.IsDeleted = False).GroupBy(Function(_P) _P.FarmersMarketRedemptionPeriodID, Function(FarmersMarketRedemptionPeriodID, Group) New With {.FarmersMarketRedemptionPeriodID = FarmersMarketRedemptionPeriodID, .Group = Group}).Count() < RedemptionPeriods.Count, False))
        Next
    End Sub
#End Region
#End Region

#Region "Add Farmers Market participations to the database"

    ''' <summary>
    ''' Funds used are queried for the current clinic together with its local and state agency IDs.
    ''' </summary>
    Public Function CheckFundsUsed() As Decimal
        Dim clinic As Integer = Model.Clinic.Current.ID
        Dim localAgencyID As Integer = Model.Clinic.Current.LocalAgencyID
        Dim stateAgencyID As Integer = Model.Clinic.Current.LocalAgency.StateAgencyID

        Return FoodIssuance.GetFarmersMarketFundsUsed(clinic, localAgencyID, stateAgencyID)
    End Function

    ''' <summary>
    ''' Posts a low-funds message when less than 20% of the maximum remains: a maximum of 1000 with
    ''' 850 used gives 0.15 and posts it. A zero maximum posts the unfunded message and returns
    ''' before the division.
    ''' </summary>
    Private Sub CheckLowFunding()
        If MaximumFundingLevel = 0 Then
            PostStatusMessage(StringTable.Food.FarmersMarket.FoodInstrument.InformationMessages.FMNotFunded)
            Exit Sub
        End If
        If ((MaximumFundingLevel - CurrentFundingLevel) / MaximumFundingLevel < 0.2D) Then
            PostStatusMessage(StringTable.Food.FarmersMarket.FoodInstrument.InformationMessages.FMFundsRunningLow)
        End If
    End Sub
    ''' <summary>
    ''' Shows the spinner and runs IssueFMFoodInstruments as a single asynchronous task; the
    ''' parameter is not used.
    ''' </summary>
    Private Sub OnIssue(ByVal NavigateTo As Object)

        RaiseEvent DisplaySpinner(True)

        Dim _tOnIssue = New Tuple(Of Action(Of Object), Object)(AddressOf IssueFMFoodInstruments, Nothing)

        StartAsynchronousTasks(New Tuple(Of Action(Of Object), Object)() {_tOnIssue})


    End Sub

    ''' <summary>
    ''' Counts checks the issue loop will create: per period each participant contributes up to
    ''' MaximumFoodInstruments, capped by the period's TotalNoOfChecks. With 5 checks and
    ''' participants allowing 3 and 4, the count is 3 + 2 = 5.
    ''' </summary>
    Private Function HowManyChecksTotal() As Integer
        Dim _total As Integer = 0
        For Each _Period As RedemptionPeriod In RedemptionPeriods
            With _Period
                Dim _Issued As Integer = 0
                For Each participant In .EligibleParticipants
                    For _maxIFs As Integer = 0 To participant.MaximumFoodInstruments - 1
                        If _Issued < .TotalNoOfChecks Then
                            _Issued += 1
                            _total += 1
                        End If
                    Next
                Next
            End With
        Next
        Return _total
    End Function

    ''' <summary>
    ''' Checks times denomination: 5 checks at 6 each cost 30.
    ''' </summary>
    Private Function TotalMonetaryCostThatWillBeIssued() As Decimal
        Return HowManyChecksTotal() * CheckDenomination
    End Function

    Private Sub IssueFMFoodInstruments(ByVal Obj As Object)

        ' No periods means nothing can be issued, so only a status message is posted.
        If RedemptionPeriods Is Nothing Then
            PostStatusMessage(StringTable.Food.FarmersMarket.FoodInstrument.InformationMessages.RPNotAvailable)
            Exit Sub
        End If

        ClearAllValidationErrors()
        IsValidationErrorSummaryVisible = False
        Try
            If IsFundLogicEnabled Then

                ' Funds used are read again so the comparison uses the current total rather than
                ' the one read at load.
                CurrentFundingLevel = CheckFundsUsed()

                ' With 950 used, a cost of 60 and a maximum of 1000, 1010 exceeds the maximum and
                ' the issue stops before anything is built.
                If CurrentFundingLevel + TotalMonetaryCostThatWillBeIssued() > MaximumFundingLevel Then
                    PostStatusMessage(StringTable.Food.FarmersMarket.FoodInstrument.InformationMessages.MaxFundingLimit)
                    Return
                Else
                    CheckLowFunding()
                End If
            End If


            Dim FarmersMarketParticipationList As New List(Of FarmersMarketParticipation)   ' this is for building the CheckProcess class object to print the checks.
            Dim numberofDaysFoodInstrumentWillexpire As Integer = If(FMExpiresAfterDays, 35)
            Dim FarmersMarketFoodInstrumentList As New List(Of FarmersMarketFoodInstrument)   ' this is for building the CheckProcess class object to print the checks.
            Dim _SerialNumbers As IList(Of Tormevo.Model.Item) = Nothing
            Dim _warehouse As Warehouse = Nothing
            'verify there is enough FM booklets in the freezer
            If IsFMBooklets Then
                ' Needs one booklet serial number per check counted across all periods.
                Dim _RequiredBookletCount As Integer = 0
                For Each _Period As RedemptionPeriod In RedemptionPeriods
                    _RequiredBookletCount += _Period.TotalNoOfChecks
                Next

                _warehouse = Model.Warehouse.GetWarehouseByClinicID(Model.Clinic.Current.ID)
                ' Get the list of available serial numbers 
                _SerialNumbers = Model.Item.GetAvailableSerialNumbersCount(_warehouse.ID, _RequiredBookletCount)

                ' Fewer serial numbers than required stops the issue before anything is saved.
                If _SerialNumbers Is Nothing OrElse _SerialNumbers.Count < _RequiredBookletCount Then
                    PostStatusMessage(StringTable.Food.FarmersMarket.FoodInstrument.InformationMessages.LowFMBookletInventory)
                    Return
                End If
            End If
            Dim FMFIandFMPList As New List(Of FarmersMarketFIAndParticipation)
            ' The clinic warehouse is read in every mode; only the booklet popup uses it.
            _warehouse = Model.Warehouse.GetWarehouseByClinicID(Model.Clinic.Current.ID)
            ' 1 when online, otherwise the disconnected server ID; passed to each EBT issuance
            ' call.
            Dim _Online As Integer = If(DisconnectedParameters.Online, 1, DisconnectedParameters.DisconnectedServerID)
            For Each _Period As RedemptionPeriod In RedemptionPeriods
                Dim count As Integer = 0
                ' The IDs in RedemptionPeriods come from CurrentSeason's periods, so Single finds
                ' the matching season period that each participation records.
                Dim curerntRedemptionPeriod As FarmersMarketRedemptionPeriod = CurrentSeason.FarmersMarketRedemptionPeriods.Where(Function(p) p.ID = _Period.RedemptionPeriodID).Single()
                ' The count is shared by all participants in a period, so together they never
                ' exceed its TotalNoOfChecks.
                For Each participant In _Period.EligibleParticipants
                    Dim _nofoodInstruments As Integer = 0
                    Dim fmFoodInstrumentsByParicipation As New List(Of FarmersMarketFoodInstrument)
                    ' EBT issues one instrument per participant carrying the whole MaximumBenefit,
                    ' usable for 30 days from now and not limited by the period's check count;
                    ' only this path sets IndividualID.
                    If IsFMEBT Then
                        'Check FMNP Auth Number and create one if needed
                        CreateEBANumber(participant)

                        'Create the food instrument
                        Dim lfmFoodInstrument As New FarmersMarketFoodInstrument
                        lfmFoodInstrument.FirstUseDate = New Nullable(Of DateTime)(DateTime.Now)
                        lfmFoodInstrument.LastUseDate = New Nullable(Of DateTime)(DateTime.Now.AddDays(30))
                        ' Expiration is the period end plus the configured days, or 35 days when
                        ' unset.
                        lfmFoodInstrument.ExpirationDate = New Nullable(Of DateTime)(_Period.Ldtu.AddDays(numberofDaysFoodInstrumentWillexpire))
                        lfmFoodInstrument.ObligationAmount = New Nullable(Of Decimal)(participant.MaximumBenefit)
                        lfmFoodInstrument.IssuedDate = New Nullable(Of DateTime)(TormevoDateTime.Now.Date)
                        lfmFoodInstrument.FamilyID = New Nullable(Of Integer)(CurrentFamily.ID)
                        lfmFoodInstrument.IndividualID = New Nullable(Of Integer)(participant.Individual.ID)
                        lfmFoodInstrument.ClinicID = New Nullable(Of Integer)(Model.Clinic.Current.ID)
                        lfmFoodInstrument.PrintName = m_PrintName
                        lfmFoodInstrument.FICreationStatusID = FoodInstrumentCreationStatus.Sent
                        FarmersMarketFoodInstrumentList.Add(lfmFoodInstrument)
                        fmFoodInstrumentsByParicipation.Add(lfmFoodInstrument)
                    Else
                        ' For checks and booklets, each instrument is worth one denomination and
                        ' uses the period's dates: with 5 checks, a participant allowing 3 gets 3
                        ' and the next allowing 4 gets the remaining 2, matching
                        ' HowManyChecksTotal.
                        Do While _nofoodInstruments < participant.MaximumFoodInstruments And count < _Period.TotalNoOfChecks
                            Dim lfmFoodInstrument As New FarmersMarketFoodInstrument
                            lfmFoodInstrument.FirstUseDate = New Nullable(Of DateTime)(_Period.Fdtu)
                            lfmFoodInstrument.LastUseDate = New Nullable(Of DateTime)(_Period.Ldtu)
                            lfmFoodInstrument.ExpirationDate = New Nullable(Of DateTime)(_Period.Ldtu.AddDays(numberofDaysFoodInstrumentWillexpire))
                            lfmFoodInstrument.ObligationAmount = New Nullable(Of Decimal)(CheckDenomination)
                            lfmFoodInstrument.IssuedDate = New Nullable(Of DateTime)(TormevoDateTime.Now.Date)
                            lfmFoodInstrument.FamilyID = New Nullable(Of Integer)(CurrentFamily.ID)
                            lfmFoodInstrument.ClinicID = New Nullable(Of Integer)(Model.Clinic.Current.ID)
                            lfmFoodInstrument.PrintName = m_PrintName
                            lfmFoodInstrument.FICreationStatusID = FoodInstrumentCreationStatus.Created
                            FarmersMarketFoodInstrumentList.Add(lfmFoodInstrument)
                            fmFoodInstrumentsByParicipation.Add(lfmFoodInstrument)
                            count += 1
                            _nofoodInstruments += 1
                        Loop
                    End If

                    ' Each participation gets one link per instrument built for this participant.
                    Dim newFarmersMarketParticipation As FarmersMarketParticipation = Me.AttachParticipation(fmFoodInstrumentsByParicipation, curerntRedemptionPeriod, participant.Individual)

                    FarmersMarketParticipationList.Add(newFarmersMarketParticipation)
                    Dim participationAndFIs As New FarmersMarketFIAndParticipation() With {.FMFoodInstruments = fmFoodInstrumentsByParicipation, .Participation = newFarmersMarketParticipation}
                    FMFIandFMPList.Add(participationAndFIs)
                Next

            Next
            ' All participations and their instruments are saved in one call, and the returned IDs
            ' are copied back onto the local objects.
            Dim returnIssuance As FarmersMarketIssuanceReturnObject = FarmersMarketFIAndParticipation.SaveData(FMFIandFMPList)
            'the ids wont be populated back unless you pass the entire class (only 3 associations total, not including the parent classes)
            FarmersMarketFIAndParticipation.PopulateIDs(returnIssuance, FarmersMarketFoodInstrumentList, FarmersMarketParticipationList)
            ' Later eligibility updates see only the participations created by this issue until
            ' the list is reloaded.
            Participations = FarmersMarketParticipationList
            If IsFundLogicEnabled Then
                ' Compares the pre-issue funding level plus one check value against the maximum;
                ' if exceeded, a message reports how many instruments were issued.
                If (CurrentFundingLevel + CheckDenomination > MaximumFundingLevel) Then
                    PostStatusMessage(String.Format(StringTable.Food.FarmersMarket.FoodInstrument.InformationMessages.IssuingFMChecks, FarmersMarketFoodInstrumentList.Count.ToString()))
                End If
            End If
            If FarmersMarketFoodInstrumentList.Any() Then
                ' Booklets open a signature popup that receives the reserved serial numbers and
                ' warehouse; closing it reloads participations.
                If IsFMBooklets Then
                    'set the values for the issue booklet process
                    IssueFarmersMarketBookletsVM = New IssueFarmersMarketBooklets(FarmersMarketFoodInstrumentList, FarmersMarketParticipationList, _warehouse, _SerialNumbers)

                    AddHandler m_IssueFarmersMarketBooklets.SaveSignatureButtonClicked, AddressOf SignatureSaved
                    AddHandler m_IssueFarmersMarketBooklets.OnPopupClose, AddressOf OnPopupClose
                    m_IssueFarmersMarketBooklets.ShowPopup = True
                ElseIf IsFMChecks Then
                    ' Pending delayed-signature records are written before printing, so choosing
                    ' sign later leaves them for ProcessDelayedSignatures on a later load.
                    SaveDelayedSignatureParticipations(FMFIandFMPList)
                    'Create and print farmers Market checks
                    Dim checkProcess As New CheckProcess

                    ' Prints the checks for the current clinic before the signature popup opens.
                    checkProcess.PrepareFarmersMarketFoodInstrumentsandPrint(FarmersMarketFoodInstrumentList, Model.Clinic.Current)
                    'PrintandSign
                    PrintandSignVM = New PrintandSign(FarmersMarketFoodInstrumentList, FarmersMarketParticipationList, m_DsFMParticipations, m_DsFMFIParticipations)

                    AddHandler m_PrintandSign.SaveButtonPressed, AddressOf SignatureSaved
                    AddHandler m_PrintandSign.SaveLaterButtonClicked, AddressOf OnSignLater
                    m_PrintandSign.ShowPopup = True
                    PageIsDirty = False
                ElseIf IsFMEBT Then
                    SaveDelayedSignatureParticipations(FMFIandFMPList)
                    'PrintandSign
                    PrintandSignVM = New PrintandSign(FarmersMarketFoodInstrumentList, FarmersMarketParticipationList, m_DsFMParticipations, m_DsFMFIParticipations)

                    AddHandler m_PrintandSign.SaveButtonPressed, AddressOf SignatureSaved
                    AddHandler m_PrintandSign.SaveLaterButtonClicked, AddressOf OnSignLater
                    m_PrintandSign.ShowPopup = True
                    PageIsDirty = False
                    'Create the EBT EBA records
                    For Each fmfIandFMpDomainObject In FMFIandFMPList

                        'Create the EBT issuance request
                        For Each fminstrument In fmfIandFMpDomainObject.FMFoodInstruments
                            If fmfIandFMpDomainObject.Participation.IsFoster Then
                                Dim participantID As String = CurrentFamily.AllIndividuals.Where(Function(x) x.ID = fmfIandFMpDomainObject.Participation.IndividualID).FirstOrDefault().ParticipantID
                                Dim foodBenefitIssuanceResult As FoodIssuanceReturnObject = DataServicesFactory.GetFoodDataService().IssueFMEBTFoodBenefitsForFosterChild(_Online, CurrentFamily.ClinicID, "M" & participantID, fminstrument, FoodInstrumentTypeEnum.FMNP)
                            Else
                                Dim foodBenefitIssuanceResult As FoodIssuanceReturnObject = DataServicesFactory.GetFoodDataService().IssueFMEBTFoodBenefitsByFamilyIdentifier(_Online, CurrentFamily.ClinicID, "M" & CurrentFamily.WicId, fminstrument, FoodInstrumentTypeEnum.FMNP)
                            End If
                        Next
                    Next

                End If

            End If
        Catch ex As Exception
            PostStatusMessage(StringTable.Food.FarmersMarket.FoodInstrument.InformationMessages.FoodInstrumentIssuanceFail)
            Throw
        Finally
            RaiseEvent DisplaySpinner(False)
        End Try
    End Sub

    Public Sub TransmitBenefits()
    End Sub

    ''' <summary>
    ''' A foster child's account number is "M" plus their ParticipantID and is tied to their ID;
    ''' others use "M" plus the family WicId with individual ID zero, so the number belongs to the
    ''' family. An unknown number is saved and an EBA is created; an existing one triggers an EBA
    ''' update instead.
    ''' </summary>
    Private Sub CreateEBANumber(ByVal Member As FarmersMarketParticipant)
        Dim accountnumber = ""
        Dim individualId = 0
        If Member.Individual.IsFosterChild Then
            accountnumber = "M" & Member.Individual.ParticipantID
            individualId = Member.Individual.ID
        Else
            accountnumber = "M" & Member.Individual.Family.WicId
            individualId = 0
        End If
        Dim existingEBANumbers As List(Of FarmersMarketEBANumber) = DataServicesFactory.GetFoodDataService().GetFarmersMarketEBANumber(Nothing, Nothing, Nothing, accountnumber)
        If existingEBANumbers.Count = 0 Then
            Dim newEBANumber As FarmersMarketEBANumber = New FarmersMarketEBANumber(CurrentFamily.ID, individualId, accountnumber)
            Dim success As Boolean = DataServicesFactory.GetFoodDataService().SaveFarmersMarketEBANumber(newEBANumber)
            ' The individual's number is set only when the save reports success.
            If (success) Then Member.Individual.FarmersMarketEBANumber = newEBANumber.FMNPAccountNumber

            If Member.Individual IsNot Nothing Then
                Dim anIndividual As Individual = Member.Individual
                Dim request As EBTUpdateEBARequest

                If anIndividual.IsFosterChild Then

                    ' Reads the saved number back by individual ID for the foster child's request.
                    Dim fmNpAccountNumber As String = DataServicesFactory.GetFoodDataService().GetFarmersMarketEBANumber(Nothing, Nothing, Member.Individual.ID, "").FirstOrDefault().FMNPAccountNumber
                    request = New EBTUpdateEBARequest(Model.Clinic.Current, CurrentFamily, anIndividual, Nothing, Nothing)
                    request.FamilyIdentifier = fmNpAccountNumber
                Else

                    ' Reads the saved number back by family ID; the family request uses the first
                    ' individual, the first parent or guardian and the first proxy.
                    Dim fmNpAccountNumber As String = DataServicesFactory.GetFoodDataService().GetFarmersMarketEBANumber(Nothing, Member.Individual.FamilyID, Nothing, "").FirstOrDefault().FMNPAccountNumber
                    request = New EBTUpdateEBARequest(Model.Clinic.Current, CurrentFamily, CurrentFamily.AllIndividuals.FirstOrDefault(), CurrentFamily.ParentGuardian1, CurrentFamily.Proxy1)
                    request.FamilyIdentifier = fmNpAccountNumber
                End If
                Dim eBTResponseMessage As EBTResponseMessage = DataServicesFactory.GetFoodDataService().CreateOrUpdateEBA(request)

            End If
        Else
            'Update EBA
            If Member.Individual IsNot Nothing Then
                Dim request = New EBTUpdateEBARequest(Model.Clinic.Current, CurrentFamily, Member.Individual, Nothing, Nothing)
                Family.CreateOrUpdateEBA(request)
            End If
        End If
    End Sub

#Region "PrintandSign Events"

    ''' <summary>
    ''' After signatures are saved, eligibility is recomputed against the updated participations,
    ''' the page is marked clean and navigation is published with "VoidFI".
    ''' </summary>
    Private Sub SignatureSaved()
        PostStatusMessage(StringTable.Food.FarmersMarket.FoodInstrument.InformationMessages.FoodInstrumentIssuanceSuccess)
        UpdateEligibility()
        PageIsDirty = False
        EventAggregatorservice.EventService.GetEvent(Of NavigationManagerNavigateEvent).Publish("VoidFI")
    End Sub

    ''' <summary>
    ''' Sign later leaves the pending records for a later session and navigates the same way as a
    ''' save.
    ''' </summary>
    Private Sub OnSignLater()
        PostStatusMessage(StringTable.Food.FarmersMarket.FoodInstrument.InformationMessages.FarmersMarketFoodInstrumentIssuanceDelayed)
        PageIsDirty = False
        EventAggregatorservice.EventService.GetEvent(Of NavigationManagerNavigateEvent).Publish("VoidFI")
    End Sub

    ''' <summary>
    ''' Builds a participation for one individual in one season period, taking its county from the
    ''' physical address when present and otherwise the mailing address, and one link per
    ''' instrument.
    ''' </summary>
    Private Function AttachParticipation(ByVal FMFIList As List(Of FarmersMarketFoodInstrument), ByVal currentRedemptionPeriod As FarmersMarketRedemptionPeriod, ByVal Individual As Individual) As FarmersMarketParticipation

        Dim participation As FarmersMarketParticipation = New FarmersMarketParticipation() With {
            .FarmersMarketRedemptionPeriodID = currentRedemptionPeriod.ID,
            .IndividualID = Individual.ID,
            .ClinicID = CurrentFamily.ClinicID
        }
        If CurrentFamily.PhysicalAddress Is Nothing Then
            participation.FamilyCountyID = CurrentFamily.MailingAddress.CountyID
        Else
            participation.FamilyCountyID = CurrentFamily.PhysicalAddress.CountyID
        End If
        participation.IsFoster = Individual.IsFosterChild
        ' Uses the first configured priority level.
        participation.PriorityLevelID = Configuration.Current.PriorityLevels(0).ID
        participation.IsMedicaid = False
        ' Picks the classification for the individual's WIC category with the highest
        ' ctFoodAgeCategoryID, breaking ties by lowest ID; First throws when none matches.
        Dim _FoodClassification = (From fc In FoodClassification.GetAll
                              Where fc.ctWicCategoryID = Individual.GetWICCategory).OrderByDescending(Function(fc) fc.ctFoodAgeCategoryID).ThenBy(Function(fc) fc.ID).First()
        participation.FoodClassificationID = _FoodClassification.ID
        participation.IsMigrant = CurrentFamily.lkMigrantStatusID.HasValue
        ' No military status gives False; any other status gives True unless it equals
        ' NoMilitaryStatus.
        participation.IsMilitary = If(Not CurrentFamily.ctMilitaryStatusID.HasValue, False, If(CurrentFamily.ctMilitaryStatusID Is Nothing, Nothing, CurrentFamily.ctMilitaryStatusID <> MilitaryStatusEnum.NoMilitaryStatus))

        ' Adds one link object per instrument, with no fields set here.
        For Each FI In FMFIList
            Dim lparticipationFoodInstrument As New FarmersMarketFoodInstrumentParticipation

            participation.ParticipationToFarmersMarketFoodInstruments.Add(lparticipationFoodInstrument)
        Next
        Return participation
    End Function

    ''' <summary>
    ''' Navigates back without saving.
    ''' </summary>
    Private Sub OnCancel(ByVal NavigateTo As Object)
        EventAggregatorservice.EventService.GetEvent(Of NavigationManagerNavigateBackEvent).Publish(Nothing)
    End Sub
#End Region

    ''' <summary>
    ''' Runs on the UI thread when a participant publishes the validation event; the summary shows
    ''' whenever the model is not valid.
    ''' </summary>
    Sub OnValidation(ByVal paramater As Object)
        RaisePropertyChanged("ValidationErrors")
        IsValidationErrorSummaryVisible = Not IsValid
    End Sub

    ''' <summary>
    ''' Reloads participations from the service after the booklet popup closes, so the list includes
    ''' everything on record.
    ''' </summary>
    Private Sub OnPopupClose()
        Participations = FoodIssuance.GetCurrentFarmersMarketFoodInstrumentParticipations(CurrentFamily.ID)
    End Sub


    Private Function AmountIssuedFromInventory(ByVal _RedemptionPeriodID As Integer) As Decimal

        Dim itemCount As Integer = 0
        Dim _famId As Integer = ParticipantServicesNavigationManager.Current.CurrentFamily.ID
        Dim _itemsCurrentlyIssued As List(Of Model.ProductInventoryItemSearchResult) = ProductItemIssuance.GetItemsCurrentlyIssued(_famId)
        If (_itemsCurrentlyIssued IsNot Nothing) Then

            Dim _periodIssuances As List(Of ProductItemIssuance) = ProductItemIssuance.GetCurrentProductItemIssuancesForFamily(_famId)
            Dim _FMFIs As IList(Of FarmersMarketFoodInstrument) = FarmersMarketFoodInstrument.GetFarmersMarketFoodInstrumentsByFamily(_famId)
            Dim _seasonPeriods = _CurrentSeason.FarmersMarketRedemptionPeriods.Where(Function(_Period) _Period.ID = _RedemptionPeriodID)

            itemCount = (From _I In _itemsCurrentlyIssued
                     Join _P In _periodIssuances On _I.ItemID Equals _P.ItemID
                     Where (Product.GetProduct(_I.ProductID).ProductTypeID = ProductTypeEnum.FarmersMarket And
                                _P.FamilyID = _famId) And (_P.IssuedDate >= _seasonPeriods(0).RedemptionPeriodStartDate And _P.IssuedDate <= _seasonPeriods(0).RedemptionPeriodEndDate)).Count()
            If (_FMFIs IsNot Nothing AndAlso _FMFIs.Count > 0) Then
                itemCount = itemCount - _FMFIs.Count
            End If
        End If
        Return itemCount * CheckDenomination
    End Function

    ''' <summary>
    ''' A selected foster child loads links by their ID; another selected individual loads the
    ''' family's links, keeping those whose delayed participation belongs to a living non-foster
    ''' member plus those with none; with no selection every family link is returned unfiltered. The
    ''' function name doubles as the result variable.
    ''' </summary>
    Private Function GetDelayedSignatureFarmersMarketFoodInstrumentParticipations() As List(Of DelayedSignatureFMFoodInstrumentFMParticipation)

        If SelectedIndividual IsNot Nothing Then
            If SelectedIndividual.IsFosterChild Then
                GetDelayedSignatureFarmersMarketFoodInstrumentParticipations = DelayedSignatureFMFoodInstrumentFMParticipation.GetDelayedSignatureFarmersMarketFoodInstrumentParticipationsByIndividualID(m_SelectedIndividualID)
            Else
                GetDelayedSignatureFarmersMarketFoodInstrumentParticipations = DelayedSignatureFMFoodInstrumentFMParticipation.GetDelayedSignatureFarmersMarketFoodInstrumentParticipationsByFamilyID(CurrentFamily.ID)
                If (GetDelayedSignatureFarmersMarketFoodInstrumentParticipations IsNot Nothing AndAlso GetDelayedSignatureFarmersMarketFoodInstrumentParticipations.Count <> 0) Then
                    Dim _liveIndividuals As List(Of Individual) = CurrentFamily.LivingIndividuals.FindAll(Function(e) e.IsFosterChild = False)
                    Dim _liveIndividualIDs As List(Of Integer) = _liveIndividuals.Select(Function(_Item) _Item.ID).ToList()
                    Dim _participatingDSFMPs = (From _Item In GetDelayedSignatureFarmersMarketFoodInstrumentParticipations _
                            Where Not _Item.DelayedSignatureFarmersMarketParticipation Is Nothing
                        Select _Item).ToList()
                    Dim _fosterlessDSFMPs As List(Of DelayedSignatureFMFoodInstrumentFMParticipation) = ( _
                            From _Item In GetDelayedSignatureFarmersMarketFoodInstrumentParticipations _
                                    Where _Item.DelayedSignatureFarmersMarketParticipation Is Nothing _
                        Select _Item).ToList()
                    GetDelayedSignatureFarmersMarketFoodInstrumentParticipations = _participatingDSFMPs.FindAll(Function(e) _liveIndividualIDs.Contains(e.DelayedSignatureFarmersMarketParticipation.IndividualID))
                    GetDelayedSignatureFarmersMarketFoodInstrumentParticipations.AddRange(_fosterlessDSFMPs)
                End If
            End If
        Else
            GetDelayedSignatureFarmersMarketFoodInstrumentParticipations = DelayedSignatureFMFoodInstrumentFMParticipation.GetDelayedSignatureFarmersMarketFoodInstrumentParticipationsByFamilyID(CurrentFamily.ID)
        End If
        Return GetDelayedSignatureFarmersMarketFoodInstrumentParticipations
    End Function

    ''' <summary>
    ''' Builds delayed participations from the pending links, collects distinct instruments still
    ''' marked NotTransmitedDelayedSignature, and only when any exist clears the pending records and
    ''' opens the print-and-sign popup in its reopen form.
    ''' </summary>
    Private Sub ProcessDelayedSignatures()
        'Create the delayed sign participations
        Dim _deltasigPartips As List(Of DelayedSignatureFarmersMarketParticipation) = DelayedSignatureFarmersMarketParticipation.CreateDelayedSignatureFarmersMarketParticipations(m_DsFMFIParticipations)
        ' The entity comparer lets Distinct keep one instrument when several links point to it.
        Dim _EC As New EntityEqualityComparer
        Dim _FarmersMarketFIs As List(Of FarmersMarketFoodInstrument) = (From _Item In m_DsFMFIParticipations
                                                                         Where _Item.FarmersMarketFoodInstrument.FICreationStatusID = Enumerations.FINotUsedStatusEnum.NotTransmitedDelayedSignature
                                           Select _Item.FarmersMarketFoodInstrument).Distinct(_EC).ToList()
        If (_FarmersMarketFIs.Any()) Then
            'Update the delayed sign participations as processed
            Call DelayedSignatureFMFoodInstrumentFMParticipation.ClearDelayedSignatureFarmersMarketParticipations(m_DsFMFIParticipations)

            'Rebuild the print and sign view model
            PrintandSignVM = New PrintandSign(_FarmersMarketFIs, _deltasigPartips, m_DsFMFIParticipations, True)
            AddHandler m_PrintandSign.SaveButtonPressed, AddressOf SignatureSaved
            AddHandler m_PrintandSign.SaveLaterButtonClicked, AddressOf OnSignLater
            m_PrintandSign.ShowPopup = True
        End If
    End Sub

    ''' <summary>
    ''' Inserts one pending record per participation and instrument pair, reloads the links, and
    ''' builds the delayed participations from them.
    ''' </summary>
    Private Sub SaveDelayedSignatureParticipations(ByVal _FarmersMarketFIandParts As List(Of FarmersMarketFIAndParticipation))
        Dim _DelayedSignatureFarmersMarketParticipations As List(Of DelayedSignatureFarmersMarketParticipation) = New List(Of DelayedSignatureFarmersMarketParticipation)
        For Each _partandFI As FarmersMarketFIAndParticipation In _FarmersMarketFIandParts
            With _partandFI
                Dim _Participation As FarmersMarketParticipation = .Participation
                For Each fi As FarmersMarketFoodInstrument In .FMFoodInstruments
                    _DelayedSignatureFarmersMarketParticipations.Add(DelayedSignatureFarmersMarketParticipation.CreateDelayedSignatureFarmersMarketParticipation(_Participation, fi))
                Next
            End With
        Next
        DelayedSignatureFarmersMarketParticipation.InsertParticipations(_DelayedSignatureFarmersMarketParticipations)
        m_DsFMFIParticipations = GetDelayedSignatureFarmersMarketFoodInstrumentParticipations()
        ' Must run before the loop below, which removes each link's reference to its delayed
        ' participation.
        m_DsFMParticipations = DelayedSignatureFarmersMarketParticipation.CreateDelayedSignatureFarmersMarketParticipations(m_DsFMFIParticipations)
        'Remove redundant field
        For Each DsParticipation As DelayedSignatureFMFoodInstrumentFMParticipation In m_DsFMFIParticipations
            DsParticipation.DelayedSignatureFarmersMarketParticipation = Nothing
        Next
    End Sub

#End Region

#Region "Command"

    ''' <summary>
    ''' A new command is built on each read; it can execute only when the page is editable and
    ''' CanIssue is True.
    ''' </summary>
    Public ReadOnly Property IssueCommand() As ICommand
        Get
            Return New RelayCommand(AddressOf OnIssue,
                                    Function()
                                        Return Not PageIsReadOnly AndAlso CanIssue
                                    End Function)


        End Get
    End Property

    Public ReadOnly Property CancelCommand() As ICommand
        Get
            Return New RelayCommand(AddressOf OnCancel)
        End Get
    End Property
#End Region

#Region "Sub Classes"

    ''' <summary>
    ''' One offered period per family: Fdtu and Ldtu appear in HeaderText and become the
    ''' FirstUseDate and LastUseDate of check or booklet instruments.
    ''' </summary>
    Public Class RedemptionPeriod
        Inherits ViewModelBase
        Private m_TotalNoOfChecks As Integer
        Private m_TotalAmountPerFamily As Decimal
        Property RedemptionPeriodID As Integer

        Property Fdtu As DateTime
        Property Ldtu As DateTime
        Private m_Message As String
        Private m_EligibleParticipants As List(Of FarmersMarketParticipant)
        Property EligibleParticipants As List(Of FarmersMarketParticipant)
        Property MaximumFamilyBenefit As Decimal
        Property CheckDenomination As Decimal
        Property AmountIssued As Decimal
        Public Property TotalNoOfChecks() As Integer
            Get
                Return m_TotalNoOfChecks
            End Get
            Private Set(ByVal value As Integer)
                m_TotalNoOfChecks = value
                RaisePropertyChanged("TotalNoOfChecks")
            End Set
        End Property

        Public Property TotalAmountPerFamily() As Decimal
            Get
                Return m_TotalAmountPerFamily
            End Get
            Private Set(ByVal value As Decimal)
                m_TotalAmountPerFamily = value
                RaisePropertyChanged("TotalAmountPerFamily")
            End Set
        End Property

        Public ReadOnly Property HeaderText() As String
            Get
                Return String.Format("Redemption Period from {0:d} to {1:d}", Fdtu, Ldtu)
            End Get
        End Property

        Public Property Message As String
            Get
                Return m_Message
            End Get
            Set(ByVal value As String)
                m_Message = value
                RaisePropertyChanged("Message")
            End Set
        End Property


        ''' <summary>
        ''' Totals the eligible members' benefits, caps by MaximumFamilyBenefit, reduces by
        ''' AmountIssued, then converts to checks. Members at 20 and 15 with a cap of 30, 10 already
        ''' issued and a denomination of 5 give 35, capped to 30, then 20 and 4 checks.
        ''' </summary>
        Public Sub UpdateRedemptionPeriod()
            If EligibleParticipants IsNot Nothing AndAlso EligibleParticipants.Count > 0 Then
                TotalAmountPerFamily = EligibleParticipants.Select(Function(_Member) _Member.MaximumBenefit).Sum()
                If TotalAmountPerFamily > MaximumFamilyBenefit Then
                    TotalAmountPerFamily = MaximumFamilyBenefit
                    ' The field is written directly, so no change notification is raised for this
                    ' message, while the already-issued text goes through the setter.
                    m_Message = "Maximum Family Issuance has been reached and will be reduced to the Total Amount per Family."
                End If
                If AmountIssued > 0 Then
                    Message = AmountIssued.ToString("C") + " already issued."
                    If TotalAmountPerFamily + AmountIssued > MaximumFamilyBenefit Then
                        ' A result at or below zero means nothing remains for this family in the
                        ' period, and the already-issued message replaces the amount text.
                        TotalAmountPerFamily = MaximumFamilyBenefit - AmountIssued
                        If TotalAmountPerFamily > 0 Then
                            m_Message = "Maximum Family Issuance has been reached and will be reduced to the Total Amount per Family."
                        Else
                            m_Message = "Food instruments already issued to this family."
                        End If

                    End If
                End If
                ' Math.Floor rounds down to a whole number of checks. So 22 / 5 = 4.4 gives 4,
                ' and 28 / 5 = 5.6 gives 5. A zero denomination yields 0 checks.
                TotalNoOfChecks = If(CheckDenomination > 0, Convert.ToInt32(Math.Floor(TotalAmountPerFamily / CheckDenomination)), 0)
            Else
                TotalAmountPerFamily = 0
                TotalNoOfChecks = 0
            End If
        End Sub
    End Class

    ''' <summary>
    ''' Wraps one FoodInstrumentIssuance; starts selected and eligible, and lets the user lower the
    ''' benefit within the issuance's maximum.
    ''' </summary>
    Public Class FarmersMarketParticipant
        Inherits ViewModelBase

        Private m_FoodInstrumentIssuance As FoodInstrumentIssuance
        Private m_IsSelected As Boolean = True
        Private m_IsEligible As Boolean = True
        Private m_Participation As IList(Of FarmersMarketParticipation)
        Private m_CheckDenomination As Decimal

        Public Sub New(ByVal FoodInstrumentIssuance As FoodInstrumentIssuance, ByVal CheckDenomination As Decimal)
            m_FoodInstrumentIssuance = FoodInstrumentIssuance
            m_CheckDenomination = CheckDenomination
        End Sub

        Private m_MaximumBenefit As Nullable(Of Decimal)

        Public Event OnUpdate()
        Public Event OnParticipantSelectionChanged()

        Public Property IsSelected As Boolean
            Get
                Return m_IsSelected
            End Get
            Set(ByVal value As Boolean)
                ' Raising only on a real change keeps SelectAll and CheckSelection from looping.
                If (m_IsSelected <> value) Then
                    m_IsSelected = value
                    RaiseEvent OnParticipantSelectionChanged()
                    RaisePropertyChanged("IsSelected")
                End If
            End Set
        End Property

        Public Property IsEligible As Boolean
            Get
                Return m_IsEligible
            End Get
            Set(ByVal value As Boolean)
                If m_IsEligible <> value Then
                    m_IsEligible = value
                    ' Losing eligibility also deselects the member, which raises the selection
                    ' event.
                    If Not m_IsEligible AndAlso IsSelected Then IsSelected = False
                    RaisePropertyChanged("IsEligible")
                End If
            End Set
        End Property

        ''' <summary>
        ''' Returns the user's override when set, otherwise the issuance's maximum.
        ''' </summary>
        Public Property MaximumBenefit As Decimal
            Get
                Return If(m_MaximumBenefit, m_FoodInstrumentIssuance.MaximumBenefit)
            End Get
            Set(ByVal value As Decimal)
                ClearValidationErrors("MaximumBenefit")
                ' Accepts a value only if the denomination is positive and the value is a multiple
                ' of it between one denomination and the issuance maximum: with 5 and a maximum of
                ' 30, 25 passes while 27, 35 and 0 fail. A rejected value keeps the previous
                ' benefit.
                If m_CheckDenomination > 0 AndAlso value <= m_FoodInstrumentIssuance.MaximumBenefit AndAlso value >= m_CheckDenomination AndAlso value Mod m_CheckDenomination = 0 Then
                    m_MaximumBenefit = value
                    RaiseEvent OnUpdate()
                Else
                    AddValidationError("MaximumBenefit", StringTable.Food.FarmersMarket.FoodInstrument.ValidationErrorMessages.InValidMaximumBenefit, MessageType.Erratum)
                End If
                'MaximumBenefit may be invalid, the summary needs refreshing
                EventAggregatorservice.EventService.GetEvent(Of PrepareFarmersMarketFoodInstrumentsValidation).Publish(Nothing)
            End Set
        End Property
        ''' <summary>
        ''' Whole checks the benefit buys: 30 at a denomination of 4 is 7.5, giving 7; a zero
        ''' denomination gives 0.
        ''' </summary>
        Public ReadOnly Property MaximumFoodInstruments As Integer
            Get
                Return If(m_CheckDenomination > 0, Convert.ToInt32(Math.Floor(MaximumBenefit / m_CheckDenomination)), 0)
            End Get
        End Property

        Public ReadOnly Property ParticipantName As String
            Get
                Return m_FoodInstrumentIssuance.Individual.FullName
            End Get
        End Property

        Public ReadOnly Property WicCategory As String
            Get
                Return m_FoodInstrumentIssuance.Individual.GetWICCategoryName
            End Get
        End Property

        Public ReadOnly Property Individual As Individual
            Get
                Return m_FoodInstrumentIssuance.Individual
            End Get
        End Property

    End Class

#End Region

End Class
