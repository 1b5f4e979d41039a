' Keeps the issuance state of the family food-instrument preparation view model: flags the view
' binds to, EBT-dependent messages and permissions, and selection, attendance and frequency
' changes pushed down to every FamilyAggregationHelper in FamilyAggregations.
' CreateFamilyAggregation builds each helper from the members' own participations and subscribes
' OnFamilyAggregationUpdate to it. RefreshPreview gathers every prepared instrument marked
' ShowAggregation and passes it to UpdateFoodInstrumentsToIssue. For a family or current clinic
' without EBT, it then rewrites non-formula quantities using the distribution rules and
' re-announces CanIssue and CanPreview. UpdateMedicaidEligibility disables Medicaid foods per
' member from today's verification record, or opens a verification popup when no response is
' recorded.
Imports System.Collections.ObjectModel
Imports Tormevo.Clinic.ViewModel.Utility
Imports Tormevo.Framework.Enums
Imports Tormevo.Model
Imports Microsoft.Practices.Composite.Commands
Imports Tormevo.Clinic.ViewModel.Lookup
Imports Tormevo.ProxyService
Imports Tormevo.Common.WebServices

Partial Public Class PrepareFamilyFoodInstruments
    Inherits ViewModelBase

#Region "Class Members"

#End Region

#Region "Class Properties"

    Public Property IssuanceFrequency As Integer
        Get
            Return m_IssuanceFrequency
        End Get
        Private Set(value As Integer)
            ' The field must be assigned before the lookup below, because the lookup compares
            ' against the IssuanceFrequency getter, which reads this field.
            m_IssuanceFrequency = value
            ' Picks the configured frequency whose NumberOfMonths equals the new value, for
            ' example the entry with NumberOfMonths = 3 when the value is 3; if none matches,
            ' Nothing is passed to every aggregation's Update.
            Dim frequency As Lookup.IssuanceFrequency = ConfigurationVM.IssuanceFrequency.Select(Function(_Item) _Item).Where(Function(_Item) _Item.IssuanceFrequencyModel.NumberOfMonths = IssuanceFrequency).FirstOrDefault()
            For Each fai In FamilyAggregations
                fai.Update(frequency)
            Next
            RaisePropertyChanged("IssuanceFrequency")
        End Set
    End Property


    Public ReadOnly Property CanPreview As Boolean
        Get
            ' True when any aggregation has at least one prepared instrument with ShowAggregation
            ' set, or, for a replacement issuance, when FoodInstrumentsToIssue is non-empty (a
            ' nonzero Count converts to True).
            Return (FamilyAggregations.Where(Function(_Item) _Item.PreparedFoodInstruments.Where(Function(_Item1) _Item1.ShowAggregation).FirstOrDefault() IsNot Nothing).FirstOrDefault() IsNot Nothing) OrElse (m_ReplacementIssuance AndAlso FoodInstrumentsToIssue.Count)
        End Get
    End Property

    Public ReadOnly Property CanIssue As Boolean
        Get
            ' Same visible-instrument test that CanPreview uses; unlike CanPreview, the
            ' replacement-issuance count plays no part here.
            Dim CanIssueAggregations As Boolean = FamilyAggregations.Where(Function(_Item) _Item.PreparedFoodInstruments.Where(Function(_Item1) _Item1.ShowAggregation).FirstOrDefault() IsNot Nothing).FirstOrDefault() IsNot Nothing
            ' Nothing entries in FormulaWizards are skipped, so a list holding only Nothing
            ' entries cannot enable issuing through this path.
            Dim CanIssueFormulaWizard As Boolean = (FormulaWizards.FirstOrDefault(Function(_Item) _Item IsNot Nothing AndAlso _Item.CanIssue) IsNot Nothing)
            Return CanIssueAggregations OrElse CanIssueFormulaWizard
        End Get
    End Property

    ''' <summary>
    ''' Rebuilds the month column headers from the participation month of the first prepared
    ''' instrument's LDTU; when there are no prepared instruments the existing headers are left
    ''' untouched.
    ''' </summary>
    Private Sub UpdateIssuanceMonthHeaders()
        If m_PreparedFoodInstruments.Count > 0 Then
            'Reset Month headers
            Dim pm As ParticipationMonth
            Dim currentmonthstartdate As DateTime
            pm = ParticipationMonth.GetParticipationMonth(m_PreparedFoodInstruments.Item(0).LDTU)
            currentmonthstartdate = pm.StartDate

            IssuanceMonthHeaders.Clear()

            'Build the next 4 months
            m_IssuanceMonthCount = 4
            ' Produces four abbreviated month names in the current culture, starting at the
            ' participation month start; a start date in November gives Nov, Dec, Jan, Feb.
            For index = 0 To m_IssuanceMonthCount - 1
                IssuanceMonthHeaders.Add(currentmonthstartdate.AddMonths(index).ToString("MMM"))
            Next

        End If
    End Sub

    Public Property IssuanceMonthHeaders As ObservableCollection(Of String)
        Get
            ' Created lazily, so callers reading the headers before UpdateIssuanceMonthHeaders
            ' runs get an empty collection rather than Nothing.
            If m_IssuanceMonthHeaders Is Nothing Then
                m_IssuanceMonthHeaders = New ObservableCollection(Of String)
            End If
            Return m_IssuanceMonthHeaders
        End Get
        Set(value As ObservableCollection(Of String))
            m_IssuanceMonthHeaders = value
            RaisePropertyChanged("IssuanceMonthHeaders")
        End Set
    End Property

    Public ReadOnly Property ParentGuardian As ParentGuardianCareTaker
        Get
            ' Falls back in order: first guardian, then second guardian, then caretaker; the
            ' result is Nothing only when all three are Nothing.
            Return If(m_Family.ParentGuardian1, If(m_Family.ParentGuardian2, m_Family.CareTaker))
        End Get
    End Property

    Public ReadOnly Property ShowFormulaWizard As Boolean
        Get
            ' Visible as soon as at least one non-Nothing wizard exists, whether or not that
            ' wizard can issue.
            Return FormulaWizards.Where(Function(_Item) _Item IsNot Nothing).Count <> 0
        End Get
    End Property

    Public Property IsAttended As Boolean
        Get
            Return m_IsAttended
        End Get
        Set(value As Boolean)
            m_IsAttended = value

            'Set IsAttended property of each aggregation
            For Each FamilyIssuanceAggregation As FamilyAggregationHelper In FamilyAggregations
                ' Only aggregations whose flag differs are assigned, which avoids re-running their
                ' setters for unchanged values.
                If FamilyIssuanceAggregation.IsAttended <> value Then
                    FamilyIssuanceAggregation.IsAttended = value
                End If
            Next
            'Fire event to refresh family totals
            RaiseEvent OnAttendeeSelectionChanged()
            RaisePropertyChanged("IsAttended")
        End Set
    End Property

    Public Property AdjunctProgramVerification As AdjunctProgramVerification
        Get
            Return m_AdjunctProgramVerification
        End Get
        Private Set(value As AdjunctProgramVerification)
            m_AdjunctProgramVerification = value
            RaisePropertyChanged("AdjunctProgramVerification")
        End Set
    End Property


    Public ReadOnly Property ShowPreview As Boolean
        Get
            ' Preview is shown only when there is no current clinic or the current clinic's EBT
            ' flag is False.
            Return Not If(Model.Clinic.Current IsNot Nothing, Model.Clinic.Current.IsEBTEnabled, False).Value
        End Get
    End Property

    Public Overrides Property PageIsReadOnly As Boolean
        Get
            Return MyBase.PageIsReadOnly
        End Get
        Set(value As Boolean)
            ' Beyond its own notification, the four command properties are re-announced so bound
            ' controls re-read them after the read-only state changes.
            MyBase.PageIsReadOnly = value
            RaisePropertyChanged("PageIsReadOnly")
            RaisePropertyChanged("EditIssuanceFrequencyCommand")
            RaisePropertyChanged("EditFamilyIssuanceDayCommand")
            RaisePropertyChanged("ChangeRxCommand")
            RaisePropertyChanged("IssueCommand")
        End Set
    End Property

    Public Property GetPrintPreviewTemplates As PrintPreviewTemplate
        Get
            Return m_GetPrintPreviewTemplates
        End Get
        Set(value As PrintPreviewTemplate)
            m_GetPrintPreviewTemplates = value
            RaisePropertyChanged("GetPrintPreviewTemplates")
        End Set
    End Property

    Public Property IsCertified As Boolean
        Get
            Return m_IsCertified
        End Get
        Set(value As Boolean)
            m_IsCertified = value
            RaisePropertyChanged("IsCertified")
        End Set
    End Property

    Public ReadOnly Property CanEditFamilyIssuanceDay As Boolean
        Get
            'Special case handling for disconnected EBT
            Return If((Not DisconnectedParameters.Online AndAlso Model.Clinic.Current IsNot Nothing), Model.Clinic.Current.IsEBTEnabled.Value = False, True)
        End Get
    End Property


    Public ReadOnly Property IsVisibleFamilyIssuanceDay As Boolean
        Get
            ' The issuance day applies only to cycles that are not month-based, so it is hidden
            ' when SystemConfiguration reports a month-based cycle.
            Return Not SystemConfiguration.Current.IsMonthBasedIssuanceCycle
        End Get
    End Property


    Public ReadOnly Property NoBenefitsMessage As String
        Get
            ' GetValueOrDefault treats an unset EBT flag as False, so the food-instrument wording
            ' is used unless EBT is explicitly enabled.
            Return If(Model.Clinic.Current.IsEBTEnabled.GetValueOrDefault = True,
            StringTable.Food.FoodInstrument.ValidationErrorMessages.NoEBTTransactionsToPrint,
            StringTable.Food.FoodInstrument.ValidationErrorMessages.NoFoodInstrumentsToPrint)
        End Get
    End Property


    Public ReadOnly Property NoBenefitsTitle As String
        Get
            ' Title chosen by the same EBT test as NoBenefitsMessage, so the message and its title
            ' always match.
            Return If(Model.Clinic.Current.IsEBTEnabled.GetValueOrDefault = True,
                   StringTable.Food.FoodInstrument.ValidationErrorMessages.NoEBTTransactionsToPrintTitle,
                   StringTable.Food.FoodInstrument.ValidationErrorMessages.NoFoodInstrumentsToPrintTitle)
        End Get
    End Property

    Public Property ResponseMessagePopup As EBTResponseMessagePopup
        Get
            Return m_ResponseMessagePopup
        End Get

        Set
            ' Assigning the same popup instance again returns early, so no repeated change
            ' notification is raised.
            If m_ResponseMessagePopup Is Value Then
                Return
            End If
            m_ResponseMessagePopup = Value
            RaisePropertyChanged("ResponseMessagePopup")
        End Set
    End Property

#End Region

#Region "Methods"
    ''' <summary>
    ''' Sets the backing field directly, with no side effects beyond the notification.
    ''' </summary>
    Public Sub SetIsExpanded(value As Boolean)
        m_IsExpanded = value
        RaisePropertyChanged("IsExpanded")
    End Sub

    ''' <summary>
    ''' Unlike SetIsAttended, this pushes the value into every aggregation whose selection differs,
    ''' then runs the same update handler the aggregations themselves raise, passing False.
    ''' </summary>
    Public Sub SetIsSelected(Value As Boolean)
        m_IsSelected = Value

        For Each FamilyIssuanceAggregation As FamilyAggregationHelper In FamilyAggregations
            If FamilyIssuanceAggregation.IsSelected <> Value Then
                FamilyIssuanceAggregation.SetIsSelected(Value)
            End If
        Next
        Me.OnFamilyAggregationUpdate(False)
        RaisePropertyChanged("IsSelected")
    End Sub

    ''' <summary>
    ''' Only sets the field and notifies; unlike the IsAttended setter it neither pushes the value
    ''' to aggregations nor raises OnAttendeeSelectionChanged.
    ''' </summary>
    Public Sub SetIsAttended(Value As Boolean)
        m_IsAttended = Value
        RaisePropertyChanged("IsAttended")
    End Sub

    Private Sub UpdateMedicaidEligibility()

        ' Nothing to verify without aggregations; this also guards the loops below against a
        ' Nothing collection.
        If FamilyAggregations Is Nothing OrElse FamilyAggregations.Count = 0 Then
            Exit Sub
        End If


        For Each FamilyIssuanceAggregation As FamilyAggregationHelper In FamilyAggregations
            Dim ModelUpdated As Boolean = False
            For Each MemberHelper As FoodInstrumentIssuanceHelper In FamilyIssuanceAggregation.FoodIssuanceMembers
                ' Only members with a Medicaid prescription are checked; other members keep their
                ' current eligibility.
                If MemberHelper.FoodInstrumentIssuance.HasMedicaidPrescription = True Then
                    Dim MedicaidVerificationRecord As MedicaidVerification = MedicaidVerification.GetTodayVerificationRecord(MemberHelper.FoodInstrumentIssuance.Individual.ID)
                    If MedicaidVerificationRecord IsNot Nothing AndAlso MedicaidVerificationRecord.ctMedicaidVerificationResponseID IsNot Nothing Then
                        ' Response ID 2 disables this member's Medicaid foods; any other recorded
                        ' response leaves the member unchanged.
                        If MedicaidVerificationRecord.ctMedicaidVerificationResponseID = 2 Then
                            For PreparedFIIndex As Integer = 0 To FamilyIssuanceAggregation.PreparedFoodInstruments.Count - 1
                                ' The index is shared between PreparedFoodInstruments and
                                ' IsMedicaidExpired, so the flag at position i refers to the
                                ' prepared instrument at position i, matched by its FDTU date.
                                If (MemberHelper.FoodInstrumentIssuance.HasMedicaidFood(FamilyIssuanceAggregation.PreparedFoodInstruments(PreparedFIIndex).FDTU)) Then
                                    'Disable the medicaid food
                                    MemberHelper.IsMedicaidExpired(PreparedFIIndex) = True
                                End If
                            Next
                            ' Called once per affected member after all its instruments are
                            ' flagged, so eligibility is recomputed from the complete set of
                            ' expired flags.
                            MemberHelper.UpdateEligibility(False)
                            ModelUpdated = True
                        End If
                    Else
                        'Otherwise open the medicaid dialog
                        Dim MedicaidDialogPopup As AdjunctProgramVerification = New AdjunctProgramVerification(MemberHelper.FoodInstrumentIssuance.Individual.ID, 2)
                        AddHandler MedicaidDialogPopup.OnAdjunctVerificationPopupClosed, AddressOf OnAdjunctProgramVerificationResult
                        Me.AdjunctProgramVerification = MedicaidDialogPopup
                        Me.AdjunctProgramVerification.ShowPopup = True
                    End If
                End If
            Next
            ' The aggregation is recomputed only when at least one member's eligibility changed,
            ' skipping needless work for untouched families.
            If ModelUpdated = True Then
                FamilyIssuanceAggregation.UpdateFamilyIssuanceAggregation()
            End If
        Next


    End Sub

    ''' <summary>
    ''' Returns one participation month per prepared instrument, in the same order and keyed by its
    ''' LDTU; instruments in the same month give repeated entries.
    ''' </summary>
    Private Function GetParticipationMonths(ByVal PreparedFoodInstruments As IList(Of FoodInstrumentIssuancePreviewHelper)) As IList(Of ParticipationMonth)
        Dim PartcipationMonthList As New List(Of ParticipationMonth)
        For index As Integer = 0 To PreparedFoodInstruments.Count - 1
            PartcipationMonthList.Add(ParticipationMonth.GetParticipationMonth(PreparedFoodInstruments(index).LDTU))
        Next
        Return PartcipationMonthList
    End Function

    Private Function CreateFamilyAggregation(ByVal FoodIssuanceMembers As IList(Of FoodInstrumentIssuance),
                                                ByVal Participations As IList(Of Participation),
                                                ByVal DelayedSignatureParticipations As IList(Of DelayedSignatureParticipation),
                                                ByVal PreparedFoodInstruments As IList(Of FoodInstrumentIssuancePreviewHelper),
                                                ByVal ParticipationMonths As IList(Of ParticipationMonth),
                                                ByVal PrintName As String, ByVal FirstName As String, ByVal LastName As String, ByVal FoodPrescriptions As List(Of Tuple(Of DateTime, FoodPrescription))) As FamilyAggregationHelper
        ' Member IDs drive both filters below, so participations of individuals outside this
        ' aggregation are never handed to its helper.
        Dim FoodIssuanceMemberIDs As Integer() = FoodIssuanceMembers.Select(Function(_Item) _Item.Individual.ID).ToArray()

        ' Filter participations that belongs to this family issuance aggregations
        Dim PartcipationForThisFamilyAggregation As List(Of Participation) = Participations.Where(Function(p) FoodIssuanceMemberIDs.Contains(p.Individual.ID)).ToList()

        ' Filter delayed signature participations that belongs to this family issuance aggregations
        Dim DelaySignaturePartcipationForThisFamilyAggregation As List(Of DelayedSignatureParticipation) = DelayedSignatureParticipations.Where(Function(p) FoodIssuanceMemberIDs.Contains(p.DelayedSignatureIndividual.ID)).ToList()

        ' Pass the selected partcipations list to the family aggregation helper
        Dim LPreparedFoodInstruments As IList(Of FoodInstrumentIssuancePreviewHelper) = PrepareFoodInstruments(PreparedFoodInstruments, PrintName, FirstName, LastName)
        ' The participation months are passed through unfiltered, while participations are
        ' restricted to this aggregation's members.
        Dim NewFamilyAggregationHelper As FamilyAggregationHelper = New FamilyAggregationHelper(FoodIssuanceMembers, LPreparedFoodInstruments, PartcipationForThisFamilyAggregation, DelaySignaturePartcipationForThisFamilyAggregation, ParticipationMonths, FoodPrescriptions)
        ' Subscribing here is what lets each helper report changes back to this view model through
        ' OnFamilyAggregationUpdate.
        AddHandler NewFamilyAggregationHelper.OnFamilyAggregationUpdate, AddressOf OnFamilyAggregationUpdate
        Return NewFamilyAggregationHelper
    End Function

    Private Sub RefreshPreview()
        Dim VisibleLPreparedFoodInstruments As New List(Of FoodInstrumentIssuancePreviewHelper)()

        For FamilyAggregationIndex As Integer = 0 To FamilyAggregations.Count - 1 Step 1
            ' Only instruments flagged ShowAggregation are collected, so hidden instruments never
            ' reach FoodInstrumentsToIssue.
            Dim FAVisibleLPreparedFoodInstruments As List(Of FoodInstrumentIssuancePreviewHelper) = FamilyAggregations(FamilyAggregationIndex).PreparedFoodInstruments.Where(Function(_Item) _Item.ShowAggregation).ToList()
            ' A nonzero Count converts to True, so empty per-family lists are skipped.
            If (FAVisibleLPreparedFoodInstruments IsNot Nothing AndAlso FAVisibleLPreparedFoodInstruments.Count) Then
                VisibleLPreparedFoodInstruments.AddRange(FAVisibleLPreparedFoodInstruments)
            End If
        Next FamilyAggregationIndex
        ' Visible instruments from all families are passed together, in aggregation order.
        Me.UpdateFoodInstrumentsToIssue(VisibleLPreparedFoodInstruments)

        ' Quantities are redistributed only when either the family's clinic or the current clinic
        ' is not EBT-enabled; otherwise the prepared quantities stay as they are.
        If (Not m_Family.Clinic.IsEBTEnabled OrElse Not Model.Clinic.Current.IsEBTEnabled) Then
            SyncFamilyAggregationWithFoodInstrumentPreview()
        End If

        ' Raised last so CanIssue and CanPreview are re-read only after FoodInstrumentsToIssue and
        ' the quantities are up to date.
        RaisePropertyChanged("CanIssue", "CanPreview")
    End Sub

    Private Sub SyncFamilyAggregationWithFoodInstrumentPreview()

        ' One preview object is reused for every family; its summary list is replaced on each
        ' pass, so nothing carries over from one family to the next.
        Dim LFoodInstrumentsPreview As New FoodInstrumentsPreview
        For FamilyAggregationIndex As Integer = 0 To FamilyAggregations.Count - 1 Step 1
            Dim VisibleLPreparedFoodInstruments = FamilyAggregations(FamilyAggregationIndex).PreparedFoodInstruments.Where(Function(_Item) _Item.ShowAggregation).ToList()

            LFoodInstrumentsPreview.FoodInstrumentIssuanceSummaryList = VisibleLPreparedFoodInstruments
            FamilyAggregations(FamilyAggregationIndex).PreparedFoodInstrumentsAfterDistribution = LFoodInstrumentsPreview.FoodInstrumentIssuanceSummaryList
            ' Groups the distribution result by date; each visible instrument is matched to its
            ' group through its FDTU below.
            Dim DistributedFoodIssuanceAggregation As List(Of Tuple(Of Date, List(Of FoodIssuanceAggregation))) = FoodInstrumentsPreview.ApplyFoodDistributionRulesAndAggregateBenefits(LFoodInstrumentsPreview.FoodInstrumentIssuanceSummaryList)
            For Each FifiProductDetail As FoodInstrumentIssuancePreviewHelper In VisibleLPreparedFoodInstruments
                Dim fipd = FifiProductDetail
                ' Date match is exact DateTime equality; an instrument with no distributed group
                ' for its date keeps its quantities.
                Dim DistributedFoodIssuanceAggregationRecord As Tuple(Of Date, List(Of FoodIssuanceAggregation)) = DistributedFoodIssuanceAggregation.Find(Function(_Item) _Item.Item1 = fipd.FDTU)
                If DistributedFoodIssuanceAggregationRecord Is Nothing Then
                    Continue For
                End If
                ' Pairs each prepared aggregation with the distributed one sharing the same
                ' subcategory, alternate funding source and or-option choice; all three must be
                ' equal.
                Dim FoodIssuanceAggregationSet = From _AggregatedFIDetail As FoodIssuanceAggregationHelper In fipd.FoodIssuanceAggregationList _
                                                 Join _DistributedFIDetail As FoodIssuanceAggregation In DistributedFoodIssuanceAggregationRecord.Item2 _
                                                 On _AggregatedFIDetail.FoodIssuanceAggregation.FoodSubCategory.ID Equals _DistributedFIDetail.FoodSubCategory.ID _
                                                 And _AggregatedFIDetail.FoodIssuanceAggregation.AlternateFundingSourceID Equals _DistributedFIDetail.AlternateFundingSourceID _
                                                 And _AggregatedFIDetail.FoodIssuanceAggregation.IsOrOptionSelected Equals _DistributedFIDetail.IsOrOptionSelected _
                                                 Select _AggregatedFIDetail, _DistributedFIDetail

                For Each FoodIssuanceAggregationPair In FoodIssuanceAggregationSet
                    Dim _AggregatedFIDetail As FoodIssuanceAggregationHelper = FoodIssuanceAggregationPair._AggregatedFIDetail
                    Dim _DistributedFIDetail As FoodIssuanceAggregation = FoodIssuanceAggregationPair._DistributedFIDetail
                    ' Formula quantities are never overwritten. For other foods the distributed
                    ' quantity replaces the prepared one, so a prepared 3 with a distributed 2 for
                    ' the same key becomes 2.
                    If _AggregatedFIDetail.FoodSubCategory.IsFormula = False Then
                        _AggregatedFIDetail.Quantity = _DistributedFIDetail.Quantity
                    End If
                Next
            Next
        Next
    End Sub


#End Region

End Class
