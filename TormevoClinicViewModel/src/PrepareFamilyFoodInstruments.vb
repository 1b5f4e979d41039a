' Prepares a family's food benefit issuance: it gathers per-member aggregations, builds previews
' of the food instruments to issue, and hands them to either an EBT path or a printed preview. The
' main constructor loads the screen, checks alerts, and subscribes to aggregator events for issue
' selection, attendee selection and formula wizard completion; Unload removes those subscriptions.
' The replacement constructors instead build a single preview from an existing food instrument and
' record which participations it replaces. Changing the family issuance day rebuilds every
' aggregation from fresh prescriptions, first-month proration and alternating-quantity rules.
Imports System.Collections.ObjectModel
Imports System.Linq.Expressions
Imports System.Xaml
Imports Tormevo.Clinic.Views
Imports Tormevo.Framework
Imports Tormevo.Framework.Diagnostics
Imports Tormevo.Framework.DisplayProcessors
Imports Tormevo.Framework.ViewModels
Imports Tormevo.Model
Imports Microsoft.Practices.Composite.Presentation.Events
Imports System.Linq


Partial Public Class PrepareFamilyFoodInstruments
    Inherits ViewModelBase
    Public Shared Event ExpandedRowChanged As ExpandedRowChangedEventHandler
    Public Shared Event OnIssueSelectionChanged As OnIssueSelectionChangedEventHandler
    Public Shared Event OnAttendeeSelectionChanged As OnAttendeeSelectionChangedEventHandler

    Public Const c_StateID As Integer = 1
    ''' <summary>
    ''' Default number of issuance months; the main constructor copies it into m_IssuanceMonthCount,
    ''' so issuance starts at 3 months.
    ''' </summary>
    Public Const c_MaxIssuanceMonthCount As Integer = 3

    Public Event DisplaySpinner As DisplaySpinnerEventHandler

    Private m_Family As Family
    Private m_CurrentParticipations As IList(Of Participation)
    Private m_SelectedIndividualID As Integer
    ''' <summary>
    ''' Source list that the FamilyIssuanceDay setter reads for FDTU and LDTU dates and passes to
    ''' PrepareFoodInstruments for each aggregation.
    ''' </summary>
    Private m_PreparedFoodInstruments As IList(Of FoodInstrumentIssuancePreviewHelper)
    Private m_ParticipationMonths As IList(Of ParticipationMonth)
    Private m_ClinicInventoryWarehouse As Warehouse
    Private m_PromptForSignature As Boolean
    Private m_NavigateForwardToFarmersMarket As Boolean
    Private m_ReplacementIssuance As Boolean
    Private m_FormulaReturnIsssuance As Boolean
    ''' <summary>
    ''' IDs of the participations covered by a replacement issuance, filled only by
    ''' InitializeReplacementIssuance.
    ''' </summary>
    Private m_ReplacementParticipationIDs As List(Of Integer)
    Private m_DocumentXAML As String
    Private m_GetPrintPreviewTemplates As PrintPreviewTemplate
    Private m_IsCertified As Boolean
    Private m_IsAfterConcurrentError As Boolean
    Private m_IndividualIDs As List(Of Integer)
    Private m_IssuanceMonthCount As Integer
    Private m_ValidationErrorMsg As String
    Private m_SelectedIndividual As Individual
    Private m_FoodInstrumentsToIssue As IList(Of FoodInstrumentIssuancePreviewHelper)
    Private m_IsExpanded As Boolean = False
    Private m_IsSelected As Boolean
    ''' <summary>
    ''' Created lazily by the FormulaWizards getter, so readers never see Nothing.
    ''' </summary>
    Private m_FormulaWizards As List(Of FormulaWizard)
    Private m_SelectedFormulaWizard As FormulaWizard
    Private m_FamilyAggregations As IList(Of FamilyAggregationHelper)
    Private m_FoodInstrumentsPreview As FoodInstrumentsPreview
    Private m_PrintandSign As PrintandSign
    Private m_ConfigureFamilyIssuanceDay As ConfigureFamilyIssuanceDay
    Private m_ConfigureIssuanceFrequency As ConfigureIssuanceFrequency
    Private m_FamilyIssuanceDay As Integer
    Private m_IssuanceFrequency As Integer
    Private m_IssuanceMonthHeaders As ObservableCollection(Of String)
    Private m_IsAttended As Boolean
    Private m_AdjunctProgramVerification As AdjunctProgramVerification
    Private m_ResponseMessagePopup As EBTResponseMessagePopup
    Private m_IssueFoodInstrumentCountLDTUGreaterThanToday As Integer?


    ''' <summary>
    ''' ParentMessageBox and ParentValidationErrorMsg are ByRef so that the caller shares this
    ''' screen's message box and gets back any validation message raised while the screen loads.
    ''' </summary>
    Public Sub New(Family As Family, SelectedIndividualID As Integer, Optional IsReadOnly As Boolean = False, Optional ByRef ParentMessageBox As MessageBoxVM = Nothing, Optional ByRef ParentValidationErrorMsg As String = "")
        MyBase.New()
        m_IssuanceMonthCount = c_MaxIssuanceMonthCount
        If ParentMessageBox IsNot Nothing Then
            MessageBoxVM = ParentMessageBox
        End If
        PageIsReadOnly = IsReadOnly
        m_Family = Family
        m_SelectedIndividualID = SelectedIndividualID
        m_IsAfterConcurrentError = False
        ' Runs before the event subscriptions below, so the direct call to
        ' OnFoodBenefitsIssueSelectionChanged inside InitializeScreen happens before any
        ' aggregator event can reach this instance.
        InitializeScreen(Nothing)
        ' The caller's string is overwritten only when loading produced a message; otherwise it
        ' keeps whatever value it came in with.
        If Not ViewModelExtentionMethods.IsNullOrEmpty(ValidationErrorMsg) Then
            ParentValidationErrorMsg = ValidationErrorMsg
        End If

        EventAggregatorservice.EventService.GetEvent(Of FoodBenefitsIssueSelectionChangeEvent).Subscribe(AddressOf OnFoodBenefitsIssueSelectionChanged)
        EventAggregatorservice.EventService.GetEvent(Of AttendeesSelectionChangeEvent).Subscribe(AddressOf OnAttendeesSelectionChangeEvent)
        ' Wizard completion is marshalled to the UI thread, unlike the two subscriptions above it.
        EventAggregatorservice.EventService.GetEvent(Of FormulaWizardOnCompleteEvent).Subscribe(AddressOf OnFormulaWizardComplete, ThreadOption.UIThread)

    End Sub

    ''' <summary>
    ''' The whole family, with no member selected (as for a class whose attendees are issued together).
    ''' </summary>
    Public Sub New(Family As Family)
        ' An individual ID of 0 means no member is selected, which makes InitializeScreen skip the
        ' Medicaid and formula wizard steps.
        Me.New(Family, 0)
    End Sub

    ''' <summary>
    ''' The replacement constructors do not call InitializeScreen and do not subscribe to aggregator
    ''' events; they set up only a single replacement preview.
    ''' </summary>
    Public Sub New(Family As Family, FoodInstrument As FoodInstrument, FoodInstrumentAggregationDetails As List(Of FoodIssuanceAggregation))
        m_SelectedIndividualID = 0
        InitializeReplacementIssuance(Family, FoodInstrument, FoodInstrumentAggregationDetails)
    End Sub

    Public Sub New(Family As Family, SelectedIndividualID As Integer, FoodInstrument As FoodInstrument, FoodInstrumentAggregationDetails As List(Of FoodIssuanceAggregation))
        m_SelectedIndividualID = SelectedIndividualID
        InitializeReplacementIssuance(Family, FoodInstrument, FoodInstrumentAggregationDetails)
    End Sub

    Private Sub InitializeScreen(value As Object)

        Initialize()

        InitializeBooleanOptions()

        'Added so that Food Prescriptions created for current participants(SelectedInstitution) are visible in Check for Food Benefits
        OnFamilyAggregationUpdate(False)

        ' Medicaid eligibility and formula wizards apply to one person, so they load only when a
        ' specific individual was passed in.
        If m_SelectedIndividualID <> 0 Then
            UpdateMedicaidEligibility()
            InitializeFormulaWizard()

        End If
        ' The Count is used as a Boolean here, so the selection handler runs only when there is at
        ' least one aggregation.
        If FamilyAggregations IsNot Nothing AndAlso FamilyAggregations.Count Then
            ' Calls the handler directly, with no event payload, so the initial selection is
            ' applied once at load.
            OnFoodBenefitsIssueSelectionChanged(Nothing)
        End If

        CheckForNotCertifiedAlert()

        CheckForRestrictionMessages()

        CheckForExpiredMedicalDocumentationMessages()

    End Sub

    Public Overrides Sub Unload()
        ' Wizards are unloaded before the base class unloads; the aggregator subscriptions are
        ' removed after.
        UnloadFormulaWizard()
        MyBase.Unload()

        EventAggregatorservice.EventService.GetEvent(Of FoodBenefitsIssueSelectionChangeEvent).Unsubscribe(AddressOf OnFoodBenefitsIssueSelectionChanged)
        EventAggregatorservice.EventService.GetEvent(Of AttendeesSelectionChangeEvent).Unsubscribe(AddressOf OnAttendeesSelectionChangeEvent)
        EventAggregatorservice.EventService.GetEvent(Of FormulaWizardOnCompleteEvent).Unsubscribe(AddressOf OnFormulaWizardComplete)
    End Sub

    Private Sub UnloadFormulaWizard()
        If FormulaWizards IsNot Nothing AndAlso FormulaWizards.Count Then
            For Each fw In FormulaWizards
                If Not fw Is Nothing Then
                    fw.Unload()
                End If
            Next
        End If
    End Sub

    Private Sub InitializeReplacementIssuance(Family As Family, FoodInstrument As FoodInstrument, FoodInstrumentAggregationDetails As List(Of FoodIssuanceAggregation))
        m_Family = Family
        ' The replacement preview starts today and ends on the instrument's LastUseDate; .Value
        ' throws if the instrument has no last use date.
        Dim ReplacementfoodInstrumentIssuancePreviewHelper As New FoodInstrumentIssuancePreviewHelper(TormevoDate.Today, FoodInstrument.LastUseDate.Value, TormevoDateTime.Now, FoodInstrument.PrintName, FoodInstrument.FirstName, FoodInstrument.LastName)
        ReplacementfoodInstrumentIssuancePreviewHelper.CreateFoodIssuanceAggregationList(FoodInstrumentAggregationDetails)
        Dim PreparedFoodInstruments As New List(Of FoodInstrumentIssuancePreviewHelper)
        PreparedFoodInstruments.Add(ReplacementfoodInstrumentIssuancePreviewHelper)

        UpdateFoodInstrumentsToIssue(PreparedFoodInstruments)

        Dim participations As List(Of Participation) = Nothing
        ' Lists every participation tied to the instrument being replaced, so the filter below can
        ' narrow it to the current individual.
        participations = Participation.GetParticipationsbyFoodInstrumentId(FoodInstrument.ID)


        ' The check uses whichever view model is current at construction time. For example, a
        ' return of formula for individual 7 keeps only participations whose IndividualID is 7; in
        ' every other case all participations tied to the instrument are kept.
        If TypeOf NavigationManager.CurrentViewModel Is ReturnFormula AndAlso ParticipantServicesNavigationManager.Current.CurrentIndividual IsNot Nothing Then
            m_ReplacementParticipationIDs = participations.Where(Function(_p) _p.IndividualID = ParticipantServicesNavigationManager.Current.CurrentIndividual.ID).Select(Function(_p) _p.ID).ToList()
        Else
            m_ReplacementParticipationIDs = participations.Select(Function(_p) _p.ID).ToList()
        End If

        Initialize()

        InitializeBooleanOptions()

    End Sub

    Private ReadOnly Property SelectedIndividual As Individual
        Get
            ' The lookup is cached, but if Find returns Nothing the family is searched again on
            ' the next read.
            If m_SelectedIndividualID <> 0 AndAlso m_SelectedIndividual Is Nothing Then
                m_SelectedIndividual = m_Family.LivingIndividuals.Find(Function(e) e.ID = m_SelectedIndividualID)
            End If
            Return m_SelectedIndividual
        End Get
    End Property

    Private ReadOnly Property ClinicInventoryWarehouse As Warehouse
        Get
            If m_ClinicInventoryWarehouse Is Nothing Then
                ' Loaded once per instance for the clinic that is current at first access, then
                ' reused.
                m_ClinicInventoryWarehouse = Warehouse.GetWarehouseByClinicID(Global.Tormevo.Model.Clinic.Current.ID)
            End If
            Return m_ClinicInventoryWarehouse
        End Get
    End Property

    Private ReadOnly Property IsFosterChildSelected As Boolean
        Get
            If SelectedIndividual IsNot Nothing Then
                Return SelectedIndividual.IsFosterChild
            End If
            Return False
        End Get
    End Property

    Public ReadOnly Property Family As Family
        Get
            Return m_Family
        End Get
    End Property

    Private Sub UpdateFoodInstrumentsToIssue(PreparedFoodInstruments As List(Of FoodInstrumentIssuancePreviewHelper))

        Dim familyClinicEBTEnabled As Boolean? = m_Family.Clinic.IsEBTEnabled
        ' The EBT branch runs only when the family's clinic flag has a value of True and the
        ' current clinic's flag is also True; a missing or False flag on either side sends the
        ' list through Preview instead.
        If (familyClinicEBTEnabled Is Nothing OrElse familyClinicEBTEnabled.Value) AndAlso Global.Tormevo.Model.Clinic.Current.IsEBTEnabled.GetValueOrDefault() AndAlso familyClinicEBTEnabled.HasValue Then
            FoodInstrumentsToIssue = PreparedFoodInstruments
        Else
            ' The list is assigned to the preview first, then read back, so FoodInstrumentsToIssue
            ' holds whatever the preview exposes.
            Preview.FoodInstrumentIssuanceSummaryList = PreparedFoodInstruments
            FoodInstrumentsToIssue = Preview.FoodInstrumentIssuanceSummaryList
        End If
    End Sub

    Public Property CurrentFormula As FoodIssuanceAggregation
    Public Property NewFormula As FoodIssuanceAggregation

    Public Property FoodInstrumentsToIssue As IList(Of FoodInstrumentIssuancePreviewHelper)
        Get
            Return m_FoodInstrumentsToIssue
        End Get
        Set(value As IList(Of FoodInstrumentIssuancePreviewHelper))
            ' No change notification is raised, so bindings do not update when this value is
            ' replaced.
            m_FoodInstrumentsToIssue = value

        End Set
    End Property


    Public Property ValidationErrorMsg As String
        Get
            Return m_ValidationErrorMsg
        End Get
        Set(value As String)
            m_ValidationErrorMsg = value
        End Set
    End Property

    Public Property PromptForSignature As Boolean
        Get
            Return m_PromptForSignature
        End Get
        Set(value As Boolean)
            m_PromptForSignature = value
        End Set

    End Property


    Public WriteOnly Property NavigateForwardToFarmersMarket As Boolean
        Set(value As Boolean)
            m_NavigateForwardToFarmersMarket = value
        End Set
    End Property

    Public WriteOnly Property ReplacementIssuance As Boolean
        Set(value As Boolean)
            m_ReplacementIssuance = value
        End Set
    End Property

    Public WriteOnly Property FormulaReturnIssuance As Boolean
        Set(value As Boolean)
            m_FormulaReturnIsssuance = value
        End Set
    End Property

    Public Property IsExpanded As Boolean
        Get
            Return Me.m_IsExpanded
        End Get
        Set(ByVal value As Boolean)
            m_IsExpanded = value
            RaisePropertyChanged("IsExpanded")
            ' ExpandedRowChanged is Shared and carries no sender, so every listener hears an
            ' expansion change from any instance.
            RaiseEvent ExpandedRowChanged()
        End Set
    End Property

    Public ReadOnly Property ParentGuardianName As String
        Get
            Return ParentGuardian.FullName
        End Get
    End Property

    Public ReadOnly Property ParentGuardianFirstName As String
        Get
            Return ParentGuardian.FirstNameMiddleInitial
        End Get
    End Property

    Public ReadOnly Property ParentGuardianLastName As String
        Get
            Return ParentGuardian.LastName
        End Get
    End Property

    Public Property IsSelected As Boolean
        Get
            Return Me.m_IsSelected
        End Get
        Set(value As Boolean)
            ' Selection is stored through SetIsSelected; the Shared OnIssueSelectionChanged event
            ' fires afterwards with no sender.
            SetIsSelected(value)
            RaiseEvent OnIssueSelectionChanged()
        End Set
    End Property
    'start Foodinstrument details preview
    Public Property FormulaWizards As List(Of FormulaWizard)
        Get
            If m_FormulaWizards Is Nothing Then
                m_FormulaWizards = New List(Of FormulaWizard)
            End If
            Return m_FormulaWizards
        End Get
        Private Set(value As List(Of FormulaWizard))
            ' Wizards already held are unloaded before the list is replaced.
            UnloadFormulaWizard()
            m_FormulaWizards = value

            ' ShowFormulaWizard is announced once, at the first product with stock on hand. For
            ' example, if products have OnHand of 0, 0 and 2, the loop stops at the third; if none
            ' is above 0, no notification is raised.
            For Each FW As FormulaWizard In m_FormulaWizards
                If Not FW Is Nothing Then
                    If Not FW.LocalInventoryIssuance Is Nothing Then
                        If Not FW.LocalInventoryIssuance.ProductInventories Is Nothing Then
                            For Each pi As LocalInventoryIssuance.ProductInventoryHelper In FW.LocalInventoryIssuance.ProductInventories
                                If pi.OnHand > 0 Then
                                    RaisePropertyChanged("ShowFormulaWizard")
                                    Return
                                End If
                            Next
                        End If
                    End If
                End If
            Next


        End Set
    End Property

    Public Property SelectedFormulaWizard As FormulaWizard
        Get
            Return m_SelectedFormulaWizard
        End Get
        Set(value As FormulaWizard)
            m_SelectedFormulaWizard = value
            RaisePropertyChanged("SelectedFormulaWizard")
        End Set
    End Property

    Public Property FamilyAggregations As IList(Of FamilyAggregationHelper)
        Get
            If m_FamilyAggregations Is Nothing Then
                m_FamilyAggregations = New List(Of FamilyAggregationHelper)
            End If
            Return m_FamilyAggregations
        End Get
        Set(value As IList(Of FamilyAggregationHelper))
            m_FamilyAggregations = value
            RaisePropertyChanged("FamilyAggregations")
        End Set
    End Property

    Public ReadOnly Property Preview As FoodInstrumentsPreview
        Get
            If m_FoodInstrumentsPreview Is Nothing Then
                m_FoodInstrumentsPreview = New FoodInstrumentsPreview()
            End If
            Return m_FoodInstrumentsPreview
        End Get
    End Property

    Public Property PrintandSignVM As PrintandSign
        Get
            Return m_PrintandSign
        End Get
        Set(value As PrintandSign)
            m_PrintandSign = value
            RaisePropertyChanged("PrintandSignVM")
        End Set
    End Property

    ''' <summary>
    ''' Unlike ConfigureIssuanceFrequency, this is not created on demand, so it returns Nothing
    ''' until m_ConfigureFamilyIssuanceDay is assigned.
    ''' </summary>
    Public ReadOnly Property ConfigureFamilyIssuanceDay As ConfigureFamilyIssuanceDay
        Get
            Return m_ConfigureFamilyIssuanceDay
        End Get
    End Property

    'Frequency
    Public ReadOnly Property ConfigureIssuanceFrequency As ConfigureIssuanceFrequency
        Get
            ' Created on first access for the family held at that moment and then reused.
            If m_ConfigureIssuanceFrequency Is Nothing Then
                m_ConfigureIssuanceFrequency = New ConfigureIssuanceFrequency(m_Family)
            End If
            Return m_ConfigureIssuanceFrequency
        End Get
    End Property

    Public Property FamilyIssuanceDay As Integer
        Get
            Return m_FamilyIssuanceDay
        End Get
        Private Set(value As Integer)
            m_FamilyIssuanceDay = value

            ' LoadInitialData runs before the loop below, and the queries after it read
            ' m_PreparedFoodInstruments and m_IndividualIDs; a Nothing list at that point makes
            ' the LINQ query throw.
            LoadInitialData()


            ' Proration for the first month depends only on the new issuance day.
            Dim firstMonthProration As ProrationRule = FoodIssuance.GetFirstMonthBenefitProration(m_FamilyIssuanceDay)

            ' The FDTU and LDTU lists are in the same order as the prepared instruments; the FDTU
            ' dates select the prescriptions, and the LDTU dates drive the alternating-quantity
            ' rules.
            Dim fdtuList As List(Of DateTime) = (From _FI In m_PreparedFoodInstruments Select _FI.FDTU).ToList()
            Dim lastLDTU As List(Of DateTime) = (From _FI In m_PreparedFoodInstruments Select _FI.LDTU).ToList()

            Dim a_prescriptions As List(Of Tuple(Of Date, FoodPrescription)) = FoodPrescription.GetFoodPrescriptions(m_IndividualIDs, fdtuList)
            ' Applies the alternating-quantity rules to the fetched prescriptions before any
            ' aggregation uses them, so every aggregation sees the adjusted quantities.
            FoodAlternatingQuantity.ApplyAlternatingQuantityRules(a_prescriptions, lastLDTU)

            For Each Aggr As FamilyAggregationHelper In FamilyAggregations
                Dim NewPrepareFoodInstruments As IList(Of FoodInstrumentIssuancePreviewHelper)
                ' A foster child's instruments carry the name of the first member's individual
                ' instead of the parent or guardian; this assumes FoodIssuanceMembers holds at
                ' least one entry.
                If Aggr.IsFosterChild Then
                    NewPrepareFoodInstruments = Me.PrepareFoodInstruments(m_PreparedFoodInstruments, Aggr.FoodIssuanceMembers(0).FoodInstrumentIssuance.Individual.FullName, Aggr.FoodIssuanceMembers(0).FoodInstrumentIssuance.Individual.FirstNameMiddleInitial, Aggr.FoodIssuanceMembers(0).FoodInstrumentIssuance.Individual.LastName)
                Else
                    NewPrepareFoodInstruments = Me.PrepareFoodInstruments(m_PreparedFoodInstruments, ParentGuardian.FullName, ParentGuardian.FirstNameMiddleInitial, ParentGuardian.LastName)
                End If
                ' Each aggregation receives its own prepared list but the same months, proration
                ' and prescriptions.
                Aggr.Update(NewPrepareFoodInstruments, m_ParticipationMonths, firstMonthProration, a_prescriptions)
            Next
            ' Notification is raised only after every aggregation has been rebuilt.
            RaisePropertyChanged("FamilyIssuanceDay")
        End Set
    End Property


    Public Property VoidPrintingFoodInstrumentsConfirmationVM As VoidPrintingFoodInstrumentsConfirmation


    Public FIsIssuedOnReturnFormulas As List(Of FoodInstrument)
    Public InventoryTransactionIDsIssuedOnFormulaReturn As List(Of Integer)
    ''' <summary>
    ''' Set outside the code shown here.
    ''' </summary>
    Public FormulaReturnEBTVoidTransactionID As Integer
    Public Property HideNoBenefitsPopup As Boolean
    Public Property FoodIssuanceReturnObjects As List(Of FoodIssuanceReturnObject)

End Class
