' Builds the family's food instrument aggregations when the view model starts, and issues
' replacement or EBT formula benefits on request. Initialize first handles delayed signatures left
' from earlier checks, unless it is running again after a concurrency error. It then wires the
' issuance-day and issuance-frequency selectors and loads the living eligible members. It applies
' the first-month proration and the prescriptions, then builds one aggregation for the
' parent/guardian group and one for each foster child. IssueReplacementFoodInstruments saves,
' prints and stamps the new instruments, then may open a print-and-sign popup; ShowEBTResponses
' surfaces unrecoverable EBT failures.
#Region " Imports "
Imports Tormevo.Framework.ExceptionHandling
Imports Tormevo.Model
Imports Tormevo.Framework.ViewModels
Imports Tormevo.Model.Food
Imports Tormevo.Model.Lookup
Imports Tormevo.Model.Printing
Imports Tormevo.Common.PrintManagement.Printers.Utilities
Imports Tormevo.Clinic.ViewModel.FoodInventoryManagement
Imports Tormevo.Logging
Imports Tormevo.Model.Args
Imports Tormevo.Model.Food.FoodInstrument
Imports Tormevo.Model.MicroBiometrics
Imports Tormevo.ProxyService
Imports Tormevo.Framework

#End Region

Partial Public Class PrepareFamilyFoodInstruments
    Inherits ViewModelBase

#Region "Private Fields"
    'Replacement Participation ids are only applicable in the case of Replace Current EBT Formula and Remove and Replace Current EBT Formula
    'In all other cases, this list will remain null

#End Region

#Region "Formula Return Properties"

#End Region

#Region " Private Methods "
    ''' <summary>
    ''' Initializes the view model and gets the list of food instrument aggregations for the family.
    ''' </summary>
    Private Sub Initialize()

        ' Starts as an empty list, so CreateFamilyAggregation below gets a non-null list even when
        ' the delayed-signature step is skipped or finds nothing.
        Dim DelayedSignaturesPriorToIssuance As New List(Of DelayedSignatureParticipation)
        ' After a concurrency error the delayed signatures are not reloaded; the flag is cleared
        ' further down, so only this one call skips them.
        If Not m_IsAfterConcurrentError Then
            Dim DelayedSignatureFoodInstrumentParticipations = GetDelayedSignatureFoodInstrumentParticipations()

            ' Just like when the check was first printed
            ' the FI was changed to reference preview products
            ' remove the FI ProductID to avoid PK constraint on subsequent save
            For Each DelayedSignatureFoodInstrumentParticipation In DelayedSignatureFoodInstrumentParticipations
                DelayedSignatureFoodInstrumentParticipation.FoodInstrument.FoodInstrumentDetails = New List(Of FoodInstrumentDetail)
                DelayedSignatureFoodInstrumentParticipation.FoodInstrument.ManualTemplate = Nothing
            Next
            ' The wrapper participations are built only when at least one delayed-signature
            ' instrument exists; otherwise the empty list from above is kept.
            If DelayedSignatureFoodInstrumentParticipations IsNot Nothing AndAlso DelayedSignatureFoodInstrumentParticipations.Count <> 0 Then
                DelayedSignaturesPriorToIssuance = DelayedSignatureParticipation.CreateDelayedSignatureParticipations(DelayedSignatureFoodInstrumentParticipations)

                ' On an EBT-enabled clinic that is offline, the signatures are not processed here
                ' but are still passed to the aggregations. Because Or is not short-circuiting,
                ' both sides are always evaluated.
                If Not Model.Clinic.Current.IsEBTEnabled Or DisconnectedParameters.Online Then
                    'process the delayedsignatures
                    ProcessDelayedSignatures(DelayedSignatureFoodInstrumentParticipations, DelayedSignaturesPriorToIssuance)
                End If

            End If

        End If

        ' Reset so the next Initialize call handles delayed signatures again.
        m_IsAfterConcurrentError = False

        ' An existing MessageBoxVM is reused, so the issuance-day and frequency selectors share
        ' the same message box as this view model.
        If MessageBoxVM Is Nothing Then
            MessageBoxVM = New MessageBoxVM
        End If

        ' The issuance-day selector is built from the days stored for this family.
        Dim FamilyIssuanceDays As IList(Of FamilyIssuanceDay) = FoodIssuance.GetFamilyIssuanceDays(m_Family.ID)
        m_ConfigureFamilyIssuanceDay = New ConfigureFamilyIssuanceDay(m_Family, FamilyIssuanceDays)
        AddHandler m_ConfigureFamilyIssuanceDay.OnFamilyIssuanceDaySelected, AddressOf OnFamilyIssuanceDaySelected
        m_ConfigureFamilyIssuanceDay.MessageBoxVM = MessageBoxVM
        ' m_FamilyIssuanceDay is overwritten only when the selector has a selected day; otherwise
        ' it keeps its earlier value.
        If Not m_ConfigureFamilyIssuanceDay.SelectedFamilyIssuanceDay Is Nothing Then
            m_FamilyIssuanceDay = m_ConfigureFamilyIssuanceDay.SelectedFamilyIssuanceDay.IssuanceDay
        End If
        AddHandler Me.ConfigureIssuanceFrequency.OnIssuanceFrequencySelected, AddressOf OnIssuanceFrequencySelected
        Me.ConfigureIssuanceFrequency.MessageBoxVM = MessageBoxVM
        ' The issuance frequency is stored as a number of months read from the selector's current
        ' selection.
        m_IssuanceFrequency = Me.ConfigureIssuanceFrequency.SelectedIssuanceFrequency.IssuanceFrequencyModel.NumberOfMonths

        Dim FoodInstrumentIssuanceMembers As List(Of Model.FoodInstrumentIssuance)
        Dim FoodInstrumentIssuanceHelpers As List(Of FoodInstrumentIssuanceHelper)

        Dim FirstMonthBenefitProration As Model.ProrationRule
        Dim ChildFoodInstrumentIssuanceMembers As List(Of Model.FoodInstrumentIssuance)
        Dim ParentAndIndividualFIIs As IList(Of Model.FoodInstrumentIssuance)
        Dim ParentGuardianIndividualsDemographicHelpers As List(Of FamilyAggregationHelper)
        ' Everything below runs only when m_FamilyIssuanceDay evaluates as True. With no issuance
        ' day, FamilyAggregations keeps its previous value.
        If m_FamilyIssuanceDay Then
            Dim EligibleFoodInstrumentIssuances As IList(Of Model.FoodInstrumentIssuance) = FoodIssuance.GetEligibleFoodInstrumentIssuanceMembers(m_Family)
            ' Deceased individuals are dropped, so they get no aggregation, prescriptions or
            ' proration.
            FoodInstrumentIssuanceMembers = EligibleFoodInstrumentIssuances.Where(Function(o) o.Individual.DeceasedDate Is Nothing).ToList()

            If FoodInstrumentIssuanceMembers IsNot Nothing AndAlso FoodInstrumentIssuanceMembers.Count <> 0 Then
                FoodInstrumentIssuanceHelpers = New List(Of FoodInstrumentIssuanceHelper)

                ' Current participations are kept in a field because every CreateFamilyAggregation
                ' call below receives them.
                m_CurrentParticipations = FoodIssuance.GetCurrentFoodInstrumentParticipations(m_Family.ID)

                LoadInitialData()

                ' One proration rule, derived from the family issuance day, is shared by every
                ' eligible member.
                FirstMonthBenefitProration = FoodIssuance.GetFirstMonthBenefitProration(m_FamilyIssuanceDay)

                For Each FoodInstrumentIssuanceMember In FoodInstrumentIssuanceMembers
                    FoodInstrumentIssuanceMember.FirstBenefitProration = FirstMonthBenefitProration
                Next

                ' Only foster children are split out; non-foster children stay with the parent
                ' group.
                ChildFoodInstrumentIssuanceMembers = FoodInstrumentIssuanceMembers.Where(Function(_Item) _Item.Individual.IsChild AndAlso DirectCast(_Item.Individual, Child).IsFosterChild).ToList()
                If ChildFoodInstrumentIssuanceMembers Is Nothing OrElse ChildFoodInstrumentIssuanceMembers.Count = 0 Then
                    ParentAndIndividualFIIs = FoodInstrumentIssuanceMembers.ToList()
                Else
                    ' Holds the IDs of the foster children, used to exclude them from the parent
                    ' group.
                    Dim ParentsAndChildrenWithNewFormulas = ChildFoodInstrumentIssuanceMembers.Select(Function(_Item) _Item.Individual.ID).ToArray()
                    ' For members A (parent), B (child) and C (foster child), the foster list is
                    ' {C} and this list is {A, B}.
                    ParentAndIndividualFIIs = FoodInstrumentIssuanceMembers.Where(Function(_Item) Not ParentsAndChildrenWithNewFormulas.Contains(_Item.Individual.ID)).ToList()
                End If

                ParentGuardianIndividualsDemographicHelpers = New List(Of FamilyAggregationHelper)

                ' The member IDs are kept in a field and also drive the prescription lookup.
                m_IndividualIDs = (From _Ind In FoodInstrumentIssuanceMembers Select _Ind.Individual.ID).ToList()
                ' First-use and last-use dates come from the same prepared instruments in the same
                ' order, so each index refers to the same instrument in both lists.
                Dim FirstUseDates = (From _FI In m_PreparedFoodInstruments Select _FI.FDTU).ToList()
                Dim LastUseDates = (From _FI In m_PreparedFoodInstruments Select _FI.LDTU).ToList()
                Dim FoodPrescriptions = FoodPrescription.GetFoodPrescriptions(m_IndividualIDs, FirstUseDates)

                ' Alternating-quantity rules are applied to the prescriptions before any
                ' aggregation is built, so every aggregation sees the adjusted quantities.
                FoodAlternatingQuantity.ApplyAlternatingQuantityRules(FoodPrescriptions, LastUseDates)

                'Show only the selected Individual's aggregation
                If m_SelectedIndividualID <> 0 Then
                    ' Narrows the members to the selected individual; the list is empty if that
                    ' individual is not an eligible living member.
                    Dim SelectedChildFoodInstrumentIssuanceMembers = FoodInstrumentIssuanceMembers.Where(Function(_Item) _Item.Individual.ID = m_SelectedIndividualID).ToList()
                    ' A selected foster child gets an aggregation under the child's own name. Any
                    ' other case, including a selected ID not found among the members, falls
                    ' through to the parent group.
                    If SelectedChildFoodInstrumentIssuanceMembers IsNot Nothing _
                        AndAlso SelectedChildFoodInstrumentIssuanceMembers.Count <> 0 _
                        AndAlso SelectedChildFoodInstrumentIssuanceMembers(0).Individual.IsChild _
                        AndAlso DirectCast(SelectedChildFoodInstrumentIssuanceMembers(0).Individual, Child).IsFosterChild Then
                        ParentGuardianIndividualsDemographicHelpers.Add(CreateFamilyAggregation(SelectedChildFoodInstrumentIssuanceMembers,
                                                                                          m_CurrentParticipations,
                                                                                          DelayedSignaturesPriorToIssuance,
                                                                                          m_PreparedFoodInstruments,
                                                                                          m_ParticipationMonths,
                                                                                          DirectCast(SelectedChildFoodInstrumentIssuanceMembers(0).Individual, Child).FullName,
                                                                                          DirectCast(SelectedChildFoodInstrumentIssuanceMembers(0).Individual, Child).FirstNameMiddleInitial,
                                                                                          DirectCast(SelectedChildFoodInstrumentIssuanceMembers(0).Individual, Child).LastName, FoodPrescriptions))
                    Else
                        ' The aggregation holds the whole parent group, not only the selected
                        ' non-foster individual, and uses the parent/guardian's name.
                        ParentGuardianIndividualsDemographicHelpers.Add(CreateFamilyAggregation(ParentAndIndividualFIIs, m_CurrentParticipations, DelayedSignaturesPriorToIssuance, m_PreparedFoodInstruments, m_ParticipationMonths, ParentGuardian.FullName, ParentGuardian.FirstNameMiddleInitial, ParentGuardian.LastName, FoodPrescriptions))
                    End If

                Else
                    ' Create family-level food instrument
                    ParentGuardianIndividualsDemographicHelpers.Add(CreateFamilyAggregation(ParentAndIndividualFIIs, m_CurrentParticipations, DelayedSignaturesPriorToIssuance, m_PreparedFoodInstruments, m_ParticipationMonths, ParentGuardian.FullName, ParentGuardian.FirstNameMiddleInitial, ParentGuardian.LastName, FoodPrescriptions))
                    ' In family mode the parent aggregation is always added first, then one per
                    ' foster child. Two foster children give three helpers.
                    If _
                        (ChildFoodInstrumentIssuanceMembers IsNot Nothing) AndAlso _
                        (ChildFoodInstrumentIssuanceMembers.Count <> 0) Then
                        For Each ChildFoodInstrumentIssuanceMember In ChildFoodInstrumentIssuanceMembers
                            ' A one-item list, so each foster child's aggregation holds only that
                            ' child's benefits.
                            Dim CFoodInstrumentIssuanceMembers As New List(Of Model.FoodInstrumentIssuance) From {ChildFoodInstrumentIssuanceMember}
                            ParentGuardianIndividualsDemographicHelpers.Add(
                                CreateFamilyAggregation(CFoodInstrumentIssuanceMembers,
                                                        m_CurrentParticipations,
                                                        DelayedSignaturesPriorToIssuance,
                                                m_PreparedFoodInstruments,
                                                        m_ParticipationMonths,
                                                        DirectCast(ChildFoodInstrumentIssuanceMember.Individual, Child).FullName,
                                                        DirectCast(ChildFoodInstrumentIssuanceMember.Individual, Child).FirstNameMiddleInitial,
                                                        DirectCast(ChildFoodInstrumentIssuanceMember.Individual, Child).LastName, FoodPrescriptions)
                               )
                        Next
                    End If
                End If
                ' Assigned only after the whole list is built. With no eligible members, this line
                ' is not reached.
                FamilyAggregations = ParentGuardianIndividualsDemographicHelpers
            End If
        End If
    End Sub
    ''' <summary>
    ''' Clears the signature, farmers-market, replacement and formula-return flags together.
    ''' </summary>
    Private Sub InitializeBooleanOptions()
        m_PromptForSignature = False
        m_NavigateForwardToFarmersMarket = False
        m_ReplacementIssuance = False
        m_FormulaReturnIsssuance = False
    End Sub

    ''' <summary>
    ''' The message appears only when the popup is not hidden and signature prompting is on. It
    ''' always returns False, so callers treat the issuance as not done.
    ''' </summary>
    Private Function ShowNoBenefitsMessage() As Boolean

        If Not HideNoBenefitsPopup AndAlso m_PromptForSignature Then
            MessageBoxVM.Show(NoBenefitsMessage,
                              StringTable.Food.FoodInstrument.ValidationErrorMessages.NoEBTTransactionsToPrintTitle,
                              MessageBoxButton.OK, MessageBoxImage.Exclamation, Nothing)
        End If

        Return False

    End Function

    ''' <summary>
    ''' Runs the replacement flow in order: build the instruments, save them to the server and copy
    ''' back IDs, print them, stamp print dates, then optionally prompt for signature.
    ''' </summary>
    Private Function IssueReplacementFoodInstruments() As Boolean

        Dim DistributedFoodInstruments = CreateDistributedFoodInstruments(FoodInstrumentsToIssue, FICreationStatusEnum.Issued)

        ' With nothing to distribute, no server call or printing happens and the result is False.
        If DistributedFoodInstruments Is Nothing OrElse DistributedFoodInstruments.Count < 1 Then
            Return ShowNoBenefitsMessage()
        End If

        Dim ReplacementIssuanceParams As New List(Of Model.FoodIssuanceParameter)

        'Creating mandatory food instruments
        Dim IssueFoodInstrumentsParams As New Model.FoodIssuanceParameter
        IssueFoodInstrumentsParams.FoodInstrumentsNormal.AddRange(DistributedFoodInstruments)
        ' The participation IDs come from m_ReplacementParticipationIDs, which the field comment
        ' ties to the two replace-formula paths.
        IssueFoodInstrumentsParams.ParticipationIDs = m_ReplacementParticipationIDs

        'Adding above instruments to the return
        ReplacementIssuanceParams.Add(IssueFoodInstrumentsParams)

        ' Online issuance uses server ID 1; offline issuance uses the configured disconnected
        ' server.
        Dim ServerID = If(DisconnectedParameters.Online, 1, DisconnectedParameters.DisconnectedServerID)
        Dim IssuanceReturnObjects = Model.FoodIssuanceParameter.ReplacementIssuance(ServerID, ReplacementIssuanceParams)

        'Updates primary keys and serial numbers of saved FIs reflected in Distributed FIs
        PopulateIDsAndSerialNumbers(IssuanceReturnObjects, ReplacementIssuanceParams, Nothing, Nothing, DistributedFoodInstruments, InventoryTransactionIDsIssuedOnFormulaReturn)

        ' Show the replaced FoodInstruments
        FIsIssuedOnReturnFormulas = New List(Of FoodInstrument)
        ' The distributed instruments are kept for display as the replaced food instruments.
        FIsIssuedOnReturnFormulas = DistributedFoodInstruments
        'Instantiate the new checkprocess object with just ONE of the food instruments
        Dim MyCheckProcess As New CheckProcess
        ' Printing happens after IDs and serial numbers are copied back from the server, and print
        ' dates are stamped only after printing.
        MyCheckProcess.PrintFoodInstrumentsAndCashValueVouchers(DistributedFoodInstruments, m_Family, Model.Clinic.Current)

        'Sets the print date of all the food instruments that have been just issued
        FoodInstrument.UpdatePrintDates(DistributedFoodInstruments)

        'Create the delayed Signature participations in case of ebt replacement issuance
        If m_PromptForSignature And DistributedFoodInstruments.Count > 0 Then
            ' These two lists are created empty and handed to PrintandSign.
            Dim DelayedSignatureFoodInstrumentParticipation As New List(Of FoodInstrument)
            Dim DelayedSignatureCashValueVoucherParticipation As New List(Of FoodInstrument)

            ' Set up for printing and signature after issuance complete...
            ' One (1) Check, One-To-Many Food Instruments
            'Prepare the Print and Sign Popup
            PrintandSignVM = New PrintandSign(DistributedFoodInstruments, IssueFoodInstrumentsParams.ParticipationsTemporaryStorage, DelayedSignatureFoodInstrumentParticipation, DelayedSignatureCashValueVoucherParticipation, _
                                              IssueFoodInstrumentsParams.ParticipationToFITemporaryStorage)
            ' Save goes to SignatureSaved and sign-later goes to OnSignLater; the popup is shown
            ' only after both handlers are attached.
            AddHandler m_PrintandSign.SaveButtonPressed, AddressOf SignatureSaved
            AddHandler m_PrintandSign.SaveLaterButtonClicked, AddressOf OnSignLater
            m_PrintandSign.ShowPopup = True

        End If
        ' Returns True whenever instruments were issued, whether or not a signature popup was
        ' opened.
        Return True

    End Function


    ''' <summary>
    ''' Replaces the selected individual's current EBT formula with the new one through one
    ''' data-service call, and returns its result as a one-item list.
    ''' </summary>
    Private Function ReplaceCurrentEBTFormulaBenefits() As List(Of FoodIssuanceReturnObject)

        Dim MyIssuanceReturnObjects As New List(Of Model.FoodIssuanceReturnObject)

        'Get Current monthily IssuanceDays
        Dim CurrentMonthlyIssuanceDay As DateTime = DateTime.MinValue
        Dim CurrentMonthlyLastIssuanceDay As DateTime = DateTime.MinValue
        ' A family with no stored issuance day is treated as issuing on day 1.
        Dim FamilyIssuanceDay As New FamilyIssuanceDay(m_Family.IssuanceDay.GetValueOrDefault(1))

        'Get the minimum issuance day for the month
        FamilyIssuanceDay.DetermineCurrentMonthIssuanceDays(CurrentMonthlyIssuanceDay, CurrentMonthlyLastIssuanceDay)

        ' The service expects lists, so the single current and new formula aggregations are each
        ' wrapped in a one-item list.
        Dim mCurrentFormula As New List(Of FoodIssuanceAggregation)
        mCurrentFormula.Add(CurrentFormula)

        Dim mNewFormula As New List(Of FoodIssuanceAggregation)
        mNewFormula.Add(NewFormula)

        ' One participation is created for the selected individual. IsFoster is False when
        ' SelectedIndividual is Nothing, and the participation month comes from the month's last
        ' issuance day.
        Dim mReplacementParticipationIDs As New List(Of Participation)
        mReplacementParticipationIDs.Add(
            New Participation() With {.IndividualID = m_SelectedIndividualID, .IsFoster = SelectedIndividual IsNot Nothing AndAlso SelectedIndividual.IsFosterChild, .OperationalParticipationMonthID = ParticipationMonth.GetParticipationMonth(CurrentMonthlyLastIssuanceDay).ID})

        ' The server ID follows the same online/offline rule as the replacement issuance.
        Dim ServerID = If(DisconnectedParameters.Online, 1, DisconnectedParameters.DisconnectedServerID)

        Dim ReplaceCurrentEBTFormulaReturnObject As Model.FoodIssuanceReturnObject = DataServicesFactory.GetFoodDataService.ReplaceCurrentEBTFormulaBenefits(ServerID, m_Family.ID, Model.Clinic.Current.ID, CurrentMonthlyIssuanceDay, _
                                                                                                                                                         CurrentMonthlyLastIssuanceDay, mNewFormula, mCurrentFormula, mReplacementParticipationIDs)

        MyIssuanceReturnObjects.Add(ReplaceCurrentEBTFormulaReturnObject)

        Return MyIssuanceReturnObjects
    End Function

    ''' <summary>
    ''' When pairs is Nothing, pairs?.Any yields Nothing, which If treats as False, so no popup is
    ''' shown. A popup appears only if at least one pair failed unrecoverably, and it lists every
    ''' request and response.
    ''' </summary>
    Private Sub ShowEBTResponses(Of T)(pairs As List(Of EBTRequestResponsePair(Of T)), Optional cancelAction As Action = Nothing)
        If pairs?.Any(Function(r) r.IsUnrecoverableFailure()) Then
            ResponseMessagePopup = New EBTResponseMessagePopup(pairs.GetRequests(), pairs.GetResponses())

            ' A cancel handler is attached only when the caller supplies an action.
            If cancelAction IsNot Nothing Then
                AddHandler ResponseMessagePopup.PopupCancelled, Sub() cancelAction()
            End If
            ResponseMessagePopup.ShowPopup = True
        End If
    End Sub

#End Region
End Class
