''' <summary>
''' The food issuance of one family group (a parent or guardian and the members issued with them) on the prepare food instruments screen.
''' </summary>
Public Class FamilyAggregationHelper
    Inherits ViewModelBase

    Public Event OnFamilyAggregationUpdate(ByVal KeepWizard As Boolean)

    Private m_Participations As IList(Of Model.Participation)
    Private m_DelayedSignatureParticipations As IList(Of Model.DelayedSignatureParticipation)
    Private m_ParticipationMonths As IList(Of Model.ParticipationMonth)
    Private m_FoodPrescriptions As List(Of Tuple(Of DateTime, Model.FoodPrescription))
    Private m_IsAttended As Boolean
    Private m_IsSelected As Boolean

    Public Sub New()
        MyBase.New()
    End Sub

    Public Sub New(FoodIssuanceMembers As IList(Of Model.FoodInstrumentIssuance),
                   PreparedFoodInstruments As IList(Of FoodInstrumentIssuancePreviewHelper),
                   Participations As IList(Of Model.Participation),
                   DelayedSignatureParticipations As IList(Of Model.DelayedSignatureParticipation),
                   ParticipationMonths As IList(Of Model.ParticipationMonth),
                   FoodPrescriptions As List(Of Tuple(Of DateTime, Model.FoodPrescription)))
        MyBase.New()
        Me.PreparedFoodInstruments = PreparedFoodInstruments.ToList()
        m_Participations = Participations
        m_DelayedSignatureParticipations = DelayedSignatureParticipations
        m_ParticipationMonths = ParticipationMonths
        m_FoodPrescriptions = FoodPrescriptions
        EndIssuanceMonthIndex = Math.Max(0, Me.PreparedFoodInstruments.Count - 1)
        ' Each member with its own participations; on this page every member can be marked attended (the class
        ' attendance screen narrows that to its topic's categories).
        Me.FoodIssuanceMembers = FoodIssuanceMembers.Select(Function(m) New FoodInstrumentIssuanceHelper(m, Participations.Where(Function(p) p.IndividualID = m.Individual.ID).ToList(),
            DelayedSignatureParticipations.Where(Function(p) p.IndividualID = m.Individual.ID).ToList(), PreparedFoodInstruments, ParticipationMonths, AllowFourthMonthOfIssuance) With {.IsAttendedEnabled = True}).ToList()
        UpdateFamilyIssuanceAggregation()
    End Sub

    Public Property FoodIssuanceMembers As List(Of FoodInstrumentIssuanceHelper)
    Public Property PreparedFoodInstruments As List(Of FoodInstrumentIssuancePreviewHelper)
    Public Property PreparedFoodInstrumentsAfterDistribution As Object
    ''' <summary>Individual ID (key) to the ID of the parent or guardian it is issued with (value).</summary>
    Public Property ParticipantRelationships As New Dictionary(Of Integer, Integer)
    Public Property StartIssuanceMonthIndex As Integer
    Public Property EndIssuanceMonthIndex As Integer
    Public Property ExpiredMedicalDocumentationHeader As String
    Public Property ExpiredMedicalDocumentationMessage As String
    Public Property WarningOrRestrictionHeader As String
    Public Property WarningOrRestrictionMessage As String
    Public Property FosterChildName As String
    Public Property FosterChildFirstName As String
    Public Property FosterChildLastName As String
    Public Property IsFosterChild As Boolean
    Public Property AllowFourthMonthOfIssuance As Boolean
    Public Property ShowFourthMonthOfIssuance As Boolean

    ''' <summary>Attends (or not) every member who can attend, then refreshes the aggregation.</summary>
    Public Property IsAttended As Boolean
        Get
            Return m_IsAttended
        End Get
        Set(value As Boolean)
            For Each member In FoodIssuanceMembers.Where(Function(m) m.IsAttendedEnabled)
                member.IsAttended = value
            Next
            SetIsAttended(value)
            AggregateMonthlyFoods()
            RaiseEvent OnFamilyAggregationUpdate(True)
        End Set
    End Property

    ''' <summary>Sets IsAttended without touching the members.</summary>
    Public Sub SetIsAttended(Value As Boolean)
        m_IsAttended = Value
        RaisePropertyChanged("IsAttended")
    End Sub

    Public ReadOnly Property IsSelected As Boolean
        Get
            Return m_IsSelected
        End Get
    End Property

    Public Sub SetIsSelected(Value As Boolean)
        m_IsSelected = Value
        For Each member In FoodIssuanceMembers
            member.SetIsSelected(Value)
        Next
        AggregateMonthlyFoods()
        RaisePropertyChanged("IsSelected")
    End Sub

    Public Sub Update(Frequency As Lookup.IssuanceFrequency)
        If Frequency Is Nothing Then Return
        For Each member In FoodIssuanceMembers
            member.IssuanceFrequency = Frequency
        Next
        UpdateFamilyIssuanceAggregation()
    End Sub

    ''' <summary>The participations on record: each member takes its own, and the months are aggregated again.</summary>
    Public Sub Update(Participations As IList(Of Model.Participation))
        m_Participations = Participations
        For Each member In FoodIssuanceMembers
            member.FoodInstrumentParticipations = Participations.Where(Function(p) p.IndividualID = member.FoodInstrumentIssuance.Individual.ID).ToList()
        Next
        UpdateFamilyIssuanceAggregation()
    End Sub

    ''' <summary>The participations waiting for a signature: each member takes its own, and the months are aggregated again.</summary>
    Public Sub Update(DelayedSignatureParticipations As IList(Of Model.DelayedSignatureParticipation))
        m_DelayedSignatureParticipations = DelayedSignatureParticipations
        For Each member In FoodIssuanceMembers
            member.DelayedSignatureParticipations = DelayedSignatureParticipations.Where(Function(p) p.IndividualID = member.FoodInstrumentIssuance.Individual.ID).ToList()
        Next
        UpdateFamilyIssuanceAggregation()
    End Sub

    ''' <summary>
    ''' The family's issuance day changed: the group takes the newly prepared food instruments, their
    ''' participation months, the first month's proration and the prescriptions in effect on them,
    ''' and each member is prepared again.
    ''' </summary>
    Public Sub Update(PreparedFoodInstruments As IList(Of FoodInstrumentIssuancePreviewHelper),
                      ParticipationMonths As IList(Of Model.ParticipationMonth),
                      FirstBenefitProration As Model.ProrationRule,
                      FoodPrescriptions As List(Of Tuple(Of DateTime, Model.FoodPrescription)))
        Me.PreparedFoodInstruments = PreparedFoodInstruments.ToList()
        m_ParticipationMonths = ParticipationMonths
        m_FoodPrescriptions = FoodPrescriptions
        EndIssuanceMonthIndex = Math.Max(0, Me.PreparedFoodInstruments.Count - 1)
        For Each member In FoodIssuanceMembers
            member.Update(PreparedFoodInstruments, ParticipationMonths, FirstBenefitProration)
        Next
        UpdateFamilyIssuanceAggregation()
    End Sub

    ''' <summary>Re-checks each member's eligibility, aggregates each month's foods again and tells the screen to refresh.</summary>
    Public Sub UpdateFamilyIssuanceAggregation()
        For Each member In FoodIssuanceMembers
            member.UpdateEligibility()
        Next
        AggregateMonthlyFoods()
        RaiseEvent OnFamilyAggregationUpdate(False)
    End Sub

    ''' <summary>
    ''' Each prepared month holds the foods of the members issued that month (GetMonthlyFoodIssuanceMembers), from the
    ''' prescriptions in effect on its first day to use, the first month prorated; a month shows when it holds food.
    ''' </summary>
    Private Sub AggregateMonthlyFoods()
        For MonthIndex As Integer = 0 To PreparedFoodInstruments.Count - 1
            Dim Month As FoodInstrumentIssuancePreviewHelper = PreparedFoodInstruments(MonthIndex)
            Month.CreateFoodIssuanceAggregationList(Model.FoodIssuance.AggregateMonthlyFoodPrescriptions(GetMonthlyFoodIssuanceMembers(MonthIndex), m_FoodPrescriptions, Month.FDTU, MonthIndex = 0))
            Month.ShowAggregation = Month.FoodIssuanceAggregationList.Count > 0
        Next
    End Sub

    ''' <summary>
    ''' Applies a wizard closed with Ok to the months again, once, raising nothing: the months' foods are aggregated anew, then
    ''' (as OnFormulaWizardComplete) its summary goes to the start month, else warehouse summary 0, and warehouse summary n to month start+n.
    ''' </summary>
    Public Sub OnFormulaWizardUpdate(Wizard As FormulaWizard)
        AggregateMonthlyFoods()
        Dim Warehouse = If(Wizard.FormulaWarehouseIssuance Is Nothing, Nothing, Wizard.FormulaWarehouseIssuance.IssuanceSummary)
        If Wizard.FormulaWizardSummary IsNot Nothing Then
            PreparedFoodInstruments(StartIssuanceMonthIndex).OnFormulaWizardUpdate(Wizard.FormulaWizardSummary.IssuanceSummary)
        ElseIf Warehouse IsNot Nothing AndAlso Warehouse.Item(0) IsNot Nothing AndAlso Warehouse.Item(0).Count <> 0 Then
            PreparedFoodInstruments(StartIssuanceMonthIndex).OnFormulaWizardUpdate(Warehouse.Item(0))
        End If
        If Warehouse Is Nothing Then Return
        For n As Integer = 1 To EndIssuanceMonthIndex - StartIssuanceMonthIndex
            If Warehouse.Item(n) IsNot Nothing AndAlso Warehouse.Item(n).Count <> 0 Then PreparedFoodInstruments(StartIssuanceMonthIndex + n).OnFormulaWizardUpdate(Warehouse.Item(n))
        Next
    End Sub

    ''' <summary>The members attended and eligible for the benefits of the month.</summary>
    Public Function GetMonthlyFoodIssuanceMembers(MonthIndex As Integer) As IList(Of Model.FoodInstrumentIssuance)
        Return FoodIssuanceMembers.Where(Function(m) m.IsAttended AndAlso m.IsSelected AndAlso
                                             m.IsEligibleForIssuanceMonthBenefits.Count > MonthIndex AndAlso m.IsEligibleForIssuanceMonthBenefits(MonthIndex)).
            Select(Function(m) m.FoodInstrumentIssuance).ToList()
    End Function
End Class
