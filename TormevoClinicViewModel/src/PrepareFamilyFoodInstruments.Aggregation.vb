Imports Tormevo.Clinic.ViewModel.Events
Imports Tormevo.Model
Imports Microsoft.Practices.Composite.Events
Imports Microsoft.Practices.Composite.Presentation.Regions
Imports Tormevo.Framework.Constants
Imports System.Security
Imports Microsoft.Web.Administration
Imports Tormevo.ProxyService
Imports System.Printing
Imports System.IO.Packaging
Imports System.Windows.Xps.Packaging
Imports System.Windows.Xps
Imports System.Windows.Documents
Imports System.Transactions
Imports Tormevo.Clinic.ViewModel.Serializer
Imports System.Windows
Imports System.Web
Imports Tormevo.Common.WebServices
Imports Tormevo.Framework
Imports Tormevo.Framework.ServiceLocation
Imports System.Web.Util
Imports System.DirectoryServices
Imports Ionic.Zip

Partial Public Class PrepareFamilyFoodInstruments
    Inherits ViewModelBase


    ''' <summary>
    ''' Recalculates food to be aggregated
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub OnFamilyAggregationUpdate(KeepWizard As Boolean)
        'Lets start with some base Issue data - if necessary
        If Not KeepWizard Then
            'Step 1: Determine month aggregations

            Dim NewAggregations As New List(Of FormulaWizard)

            'Lets change to sep wizard for each month
            For index = 0 To FamilyAggregations.Count - 1
                Dim FamilyAggregate = FamilyAggregations(index)

                Dim tmpNewAggregation As New List(Of FormulaWizardHelper)

                ' The range is inclusive at both ends, and imidx indexes both
                ' PreparedFoodInstruments and IssuanceMonthHeaders, so the two lists must line up
                ' month for month.
                For imidx = FamilyAggregate.StartIssuanceMonthIndex To FamilyAggregate.EndIssuanceMonthIndex
                    Dim PreparedFoodInstrument = FamilyAggregate.PreparedFoodInstruments(imidx)
                    Dim NewIssuanceAggregationsPerMonth As New List(Of FoodIssuanceAggregation)

                    If PreparedFoodInstrument.ShowAggregation Then
                        'Step 2: Check if formulas are needed in respect to the precheck Results

                        For Each RequestedIssueFSC In (From _Item In PreparedFoodInstrument.FoodIssuanceAggregationList
                                                      Where _Item.FoodSubCategory.IsFormula())

                            'Check if a formula is already in the list
                            Dim ExistingFormula = (From _Item In NewIssuanceAggregationsPerMonth
                                          Where _Item.FoodSubCategory.ID = RequestedIssueFSC.FoodSubCategory.ID).FirstOrDefault

                            ' Each subcategory appears at most once per month, and later requests
                            ' for the same formula add to its quantity. If the first request was
                            ' dropped, the next one is checked against inventory again.
                            If ExistingFormula Is Nothing Then
                                'Add Formula to the Aggregation list from the UI
                                If RequestedIssueFSC.FoodSubCategory.IsInfantSpecialFormula() Or RequestedIssueFSC.FoodSubCategory.IsWEMF() Then
                                    ' Special infant formula and WEMF are added without any
                                    ' inventory check.
                                    NewIssuanceAggregationsPerMonth.Add(New FoodIssuanceAggregation(RequestedIssueFSC.FoodSubCategory, RequestedIssueFSC.Quantity))
                                Else
                                    ' Any other formula is silently dropped when there is no
                                    ' warehouse or the subcategory is not stocked, so that month
                                    ' may end up with no formula at all.
                                    If ClinicInventoryWarehouse IsNot Nothing Then
                                        If ClinicInventoryWarehouse.IsFoodSubcategoryInInventory(RequestedIssueFSC.FoodSubCategory.ID) Then
                                            NewIssuanceAggregationsPerMonth.Add(New FoodIssuanceAggregation(RequestedIssueFSC.FoodSubCategory, RequestedIssueFSC.Quantity))
                                        Else
                                            'Individual is eligible for formula and the requested type is not on the shelf.
                                            'just drop it from the aggregation for now
                                        End If
                                    Else
                                        'No inventory warehouse exists,
                                        'just drop it from the aggregation for now
                                    End If
                                End If
                            Else
                                'Add the requested amount to the already existing aggregation.
                                ExistingFormula.Quantity += RequestedIssueFSC.Quantity
                            End If
                        Next
                    End If

                    If Not NewIssuanceAggregationsPerMonth.Count = 0 Then
                        'Add Formula aggregations to the new aggregations that need to be deducted
                        Dim NewQDTU As New List(Of Tuple(Of FoodSubcategory, Integer))

                        'Calculate the required NewIssuanceAggregationsPerMonth quantity.
                        For Each plcFoodIssuanceAggregation In NewIssuanceAggregationsPerMonth
                            ' CInt throws if GetQuantityStringbyCategoryCode returns a non-numeric
                            ' string. The quantity depends on both the FDTU and the issue date of
                            ' this month.
                            NewQDTU.Add(New Tuple(Of FoodSubcategory, Integer)(plcFoodIssuanceAggregation.FoodSubCategory,
                                                                               CInt(plcFoodIssuanceAggregation.FoodSubCategory.GetQuantityStringbyCategoryCode(plcFoodIssuanceAggregation.Quantity, PreparedFoodInstrument.FDTU, PreparedFoodInstrument.IssueDate))))
                        Next
                        ' A month counts as authorized once its first date to use is today or
                        ' earlier.
                        Dim blnIsForAuthorizedMonth As Boolean = PreparedFoodInstrument.FDTU <= TormevoDate.Today
                        tmpNewAggregation.Add(New FormulaWizardHelper(IssuanceMonthHeaders(imidx), True, NewQDTU, blnIsForAuthorizedMonth))
                    Else
                        ' Months without formula still get a helper, so the wizard shows every
                        ' month in the range.
                        tmpNewAggregation.Add(New FormulaWizardHelper(IssuanceMonthHeaders(imidx), False, Nothing, False))
                    End If

                Next


                ' This stays Nothing when no wizard is needed or allowed.
                Dim frm As FormulaWizard = Nothing

                'Show formula wizard if necessary
                If (From _Item In tmpNewAggregation
                                        Where _Item.IsEligibleForBenefits).Count > 0 Then
                    'Can issue if they are able or the clinic is configured to issue without their eligibility 
                    If tmpNewAggregation(0).IsEligibleForBenefits OrElse SystemConfiguration.Current.CanIssueFromFormulaWarehouse Then
                        frm = New FormulaWizard(m_Family, tmpNewAggregation, MessageBoxVM, False)
                    End If
                End If


                ' Nothing is still added so that NewAggregations(index) keeps pairing with
                ' FamilyAggregations(index), which the loop below relies on.
                NewAggregations.Add(frm)

            Next

            ' The wizards are replaced only when KeepWizard is False. Otherwise the earlier
            ' wizards and their results are applied again.
            FormulaWizards = NewAggregations
        End If


        For index = 0 To FormulaWizards.Count - 1

            If FormulaWizards(index) IsNot Nothing Then

                ' Only a wizard closed with Ok changes its aggregation. Other results leave the
                ' aggregation as it was.
                If FormulaWizards(index).Result = FormulaWizard.PopupResultEnum.Ok Then

                    'Reset food Aggregations and recalculate
                    FamilyAggregations(index).OnFormulaWizardUpdate(FormulaWizards(index))

                End If
            End If

        Next

        ' The preview is refreshed on every call, even when no wizard applied anything.
        RefreshPreview()

    End Sub


    ''' <summary>
    ''' Recalculate if all Issue Checkboxes are Selected or not
    ''' </summary>
    ''' <param name="param"></param>
    ''' <remarks></remarks>
    Private Sub OnFoodBenefitsIssueSelectionChanged(param As Object)
        'Check if every Checkbox is Selected
        Dim intCount As Integer = (From _Item In FamilyAggregations
                                  Where _Item.IsSelected = True).Count

        ' With no aggregations at all, 0 equals 0 and the header checkbox becomes selected.
        If intCount = FamilyAggregations.Count Then
            'Select Father (All)
            m_IsSelected = True
        Else
            m_IsSelected = False
        End If
        ' The field is set directly, so the change notification has to be raised here.
        RaisePropertyChanged("IsSelected")
        ' This is a Shared event, so handlers from every instance receive it.
        RaiseEvent OnIssueSelectionChanged()

    End Sub

    ''' <summary>
    ''' Recalculates if all Attendees are selected
    ''' </summary>
    ''' <param name="param"></param>
    ''' <remarks></remarks>
    Private Sub OnAttendeesSelectionChangeEvent(param As Object)
        Dim aliveAttendeesSelectedCount As Integer
        For Each member As FamilyAggregationHelper In FamilyAggregations
            'Check to see if every Attendee is Selected
            Dim aliveIssueMembers As List(Of FoodInstrumentIssuanceHelper) = member.FoodIssuanceMembers.Where(Function(_Item) _Item.IsAttendedEnabled).ToList
            ' Only attendees with IsAttendedEnabled are counted. A member with none of them counts
            ' as fully attended, because 0 equals 0.
            Dim aliveIssueMembersIsAttendedCount As Integer = aliveIssueMembers.Where(Function(_Item) _Item.IsAttended).Count
            If aliveIssueMembersIsAttendedCount = aliveIssueMembers.Where(Function(_Item) _Item.IsAttendedEnabled).Count Then
                'We have a full family attendence
                member.SetIsAttended(True)
            Else
                member.SetIsAttended(False)
            End If
            ' The months hold the foods of the members attended now.
            member.UpdateFamilyIssuanceAggregation()
        Next


        'Check to see if every Attendee of every FamilyAggregations is Selected
        aliveAttendeesSelectedCount = FamilyAggregations.Where(Function(_Item) _Item.IsAttended).Count
        ' With no aggregations, the overall attendance is set to True.
        If aliveAttendeesSelectedCount = FamilyAggregations.Count Then
            'Select Father (All)
            SetIsAttended(True)
        Else
            SetIsAttended(False)
        End If
        RaiseEvent OnAttendeeSelectionChanged()
    End Sub


    ''' <summary>
    ''' Converts a list of Months to FoodInstrumentIssuancePreviewHelper objects so the Grid can
    ''' be updated on monthly basis with aggregation information
    ''' </summary>
    ''' <param name="PreparedFoodInstruments"></param>
    ''' <param name="PrintName"></param>
    ''' <param name="FirstName"></param>
    ''' <param name="LastName"></param>
    ''' <returns>A list of FoodInstrumentIssuancePreviewHelper list</returns>
    ''' <remarks></remarks>
    Private Function PrepareFoodInstruments(ByVal PreparedFoodInstruments As IList(Of FoodInstrumentIssuancePreviewHelper), ByVal PrintName As String, ByVal FirstName As String, ByVal LastName As String) As IList(Of FoodInstrumentIssuancePreviewHelper)
        Dim foodInstrumentIssuanceHelpers As New List(Of FoodInstrumentIssuancePreviewHelper)

        For Each FoodInstrument In PreparedFoodInstruments
            ' Only FDTU, LDTU and IssueDate are taken from each input. The name fields come from
            ' the parameters and replace whatever the input held.
            foodInstrumentIssuanceHelpers.Add(New FoodInstrumentIssuancePreviewHelper(FoodInstrument.FDTU, FoodInstrument.LDTU, FoodInstrument.IssueDate, PrintName, FirstName, LastName))
        Next
        Return foodInstrumentIssuanceHelpers
    End Function

    ''' <summary>
    ''' Coonverts a list of months to FoodInstrumentIssuancePreviewHelper objects so the Grid can
    ''' be updated on monthly basis with aggregation information
    ''' </summary>
    ''' <returns>A list of FoodInstrumentIssuancePreviewHelper list</returns>
    ''' <remarks></remarks>
    Private Function PrepareFoodInstruments() As IList(Of FoodInstrumentIssuancePreviewHelper)
        Dim foodInstrumentIssuanceHelpers As New List(Of FoodInstrumentIssuancePreviewHelper)
        Dim rangeFrom As DateTime
        Dim rangeTo As DateTime
        Dim currentDate = TormevoDateTime.Now
        Dim mostRecentFoodInstrument As FoodInstrument = Nothing
        Dim foodInstruments As New List(Of FoodInstrument)
        Dim issuanceDay = New FamilyIssuanceDay(FamilyIssuanceDay)

        ' rangeFrom and rangeTo get their starting values only from this call.
        issuanceDay.DetermineCurrentMonthIssuanceDays(rangeFrom, rangeTo)

        'Search for any existing Issued Food Instruments
        If ParticipantServicesNavigationManager.Current.CurrentFamily IsNot Nothing Then
            ' Without a current family there is no lookup, and the computed range stands.
            mostRecentFoodInstrument = DataServicesFactory.GetFoodDataService().GetMostRecentFIbyFamilyID(ParticipantServicesNavigationManager.Current.CurrentFamily.ID, rangeFrom, rangeTo)
        End If

        'Check if issued food instrument the current month

        If mostRecentFoodInstrument IsNot Nothing Then
            'Weird case but lets address if setup chops the 28th and LDTU is greater than month end
            'OR LDTU is greater than our current date
            If mostRecentFoodInstrument.LastUseDate.Value.Day > 28 Then
                ' This applies only when the last use date falls after the 28th. For example, a
                ' range ending on the 28th with a last use on the 30th is stretched to end on the
                ' 30th.
                If rangeTo < mostRecentFoodInstrument.LastUseDate Then
                    rangeTo = mostRecentFoodInstrument.LastUseDate
                End If
                ' If the last use date falls before the range start, the range starts the day
                ' after it. For example, a last use on the 29th moves a start of the 31st back to
                ' the 30th.
                If mostRecentFoodInstrument.LastUseDate.Value < rangeFrom Then
                    rangeFrom = DateAdd(DateInterval.Day, 1, mostRecentFoodInstrument.LastUseDate.Value)
                End If
            End If

        End If

        ' This is fixed at four months: the current one plus three that follow.
        m_IssuanceMonthCount = 4

        'Default date case
        foodInstrumentIssuanceHelpers.Add(New FoodInstrumentIssuancePreviewHelper(DateTime.SpecifyKind(rangeFrom, DateTimeKind.Utc), DateTime.SpecifyKind(rangeTo, DateTimeKind.Utc), currentDate, String.Empty, String.Empty, String.Empty))

        'set up remaining months based on the number of requested months
        Dim newIssuanceMonth = New Tuple(Of DateTime, DateTime)(rangeFrom, rangeTo)

        ' Each later month is worked out from the previous month's pair, so any change to the
        ' first range carries into all later months.
        For count = 1 To m_IssuanceMonthCount - 1

            newIssuanceMonth = issuanceDay.GetNextFoodIssuanceAggregationDates(newIssuanceMonth.Item1, newIssuanceMonth.Item2)
            foodInstrumentIssuanceHelpers.Add(New FoodInstrumentIssuancePreviewHelper(newIssuanceMonth.Item1, newIssuanceMonth.Item2, currentDate, String.Empty, String.Empty, String.Empty))

        Next
        Return foodInstrumentIssuanceHelpers
    End Function

    Private Sub LoadInitialData()
        ' The order matters. Participation months are built from the prepared instruments, and the
        ' headers are built after both.
        m_PreparedFoodInstruments = Me.PrepareFoodInstruments()

        m_ParticipationMonths = GetParticipationMonths(m_PreparedFoodInstruments)
        UpdateIssuanceMonthHeaders()

    End Sub

    Private Sub UpdateParticipations()
        ' m_Family must already be set here.
        m_CurrentParticipations = FoodIssuance.GetCurrentFoodInstrumentParticipations(m_Family.ID)

        For Each familyAggregateHelper In FamilyAggregations
            familyAggregateHelper.Update(m_CurrentParticipations)
        Next

    End Sub
    Private Sub UpdateDelayedSignatureParticipations(DelayedSignatureParticipations As IList(Of DelayedSignatureParticipation))
        For Each familyAggregateHelper In FamilyAggregations
            familyAggregateHelper.Update(DelayedSignatureParticipations)
        Next

    End Sub

#Region "Event Wrappers"
    Private Sub EBTFoodIssuanceRetry()
        ' Initialize runs before the banner event, so the banner is published after
        ' reinitializing.
        Initialize()
        EventAggregatorservice.EventService.GetEvent(Of UpdateFamilyBannerFoodIssuanceStatusEvent).Publish(Me.FamilyIssuanceDay)
    End Sub
    Private Sub SignatureSaved()
        Dim FarmersMarketSeason As FarmersMarketSeason

        PostStatusMessage(StringTable.Food.FoodInstrument.InformationMessages.FoodInstrumentIssuanceSuccess)

        If m_NavigateForwardToFarmersMarket Then
            If SystemConfiguration.Current.UtilizeFM Then
                'check to see if clinic is in a farmersmarket season
                FarmersMarketSeason = FoodIssuance.DetermineIfClinicIsInAFarmersMarketSeason(Tormevo.Model.Clinic.Current.ID)
                If FarmersMarketSeason IsNot Nothing Then
                    Dim eligibleFMMembers As IList(Of FoodInstrumentIssuance)

                    eligibleFMMembers = FoodIssuance.GetEligibleFarmersMarketFoodInstrumentIssuanceMembers(m_Family)
                    If eligibleFMMembers IsNot Nothing AndAlso eligibleFMMembers.Count > 0 Then
                        If SystemConfiguration.Current.ExamineFMFunds Then
                            'check to see if farmers market funds have been issued
                            Dim FMVoucherModel As New PrepareFarmersMarketFoodInstruments
                            Dim fundsUsed As Decimal
                            Dim fundingLevel As Decimal

                            fundsUsed = FMVoucherModel.CheckFundsUsed()
                            fundingLevel = FarmersMarketSeason.MaximumFundingLevel
                            ' Navigation goes ahead only when a funding level is set and funds
                            ' remain below it. For example, a level of 30 with 30 used shows the
                            ' no-funds message.
                            If fundingLevel <> 0 And fundingLevel > fundsUsed Then
                                Dim farmersMarketInstruments As PrepareFarmersMarketFoodInstruments

                                farmersMarketInstruments = New PrepareFarmersMarketFoodInstruments(m_Family, FarmersMarketSeason, eligibleFMMembers, m_SelectedIndividualID)
                                EventAggregatorservice.EventService.GetEvent(Of ParticipantServicesNavigateEvent).Publish(New NavMgrNavigationPayload With {.View = "PrepareFarmersMarketFoodInstruments", .ViewModel = farmersMarketInstruments})
                            Else
                                PostStatusMessage(StringTable.Food.FarmersMarket.FoodInstrument.InformationMessages.NoFundsToIssueFarmersMarketBenefits)

                                EventAggregatorservice.EventService.GetEvent(Of NavigationManagerNavigateEvent).Publish("VoidFI")
                            End If
                        Else
                            Dim farmersMarketInstruments As PrepareFarmersMarketFoodInstruments

                            farmersMarketInstruments = New PrepareFarmersMarketFoodInstruments(m_Family, FarmersMarketSeason, eligibleFMMembers, m_SelectedIndividualID)
                            EventAggregatorservice.EventService.GetEvent(Of ParticipantServicesNavigateEvent).Publish(New NavMgrNavigationPayload With {.View = "PrepareFarmersMarketFoodInstruments", .ViewModel = farmersMarketInstruments})
                        End If
                    Else
                        EventAggregatorservice.EventService.GetEvent(Of NavigationManagerNavigateEvent).Publish("VoidFI")
                    End If
                Else
                    PostStatusMessage(StringTable.Food.FarmersMarket.FoodInstrument.InformationMessages.FarmersMarketSeasonNotStarted)
                    EventAggregatorservice.EventService.GetEvent(Of NavigationManagerNavigateEvent).Publish("VoidFI")
                End If
            Else
                EventAggregatorservice.EventService.GetEvent(Of NavigationManagerNavigateEvent).Publish("VoidFI")
            End If

        Else
            ' Replacement and formula-return issuances leave this screen. A regular issuance stays
            ' here with refreshed participations.
            If m_ReplacementIssuance Or m_FormulaReturnIsssuance Then
                EventAggregatorservice.EventService.GetEvent(Of NavigationManagerNavigateEvent).Publish("VoidFI")
            Else
                UpdateParticipations()
                Initialize()
            End If
        End If

        ' The banner update is published on every path, after any navigation event.
        EventAggregatorservice.EventService.GetEvent(Of UpdateFamilyBannerFoodIssuanceStatusEvent).Publish(Me.FamilyIssuanceDay)
    End Sub

    Private Sub OnSignLater()
        ' The participations wait for the signature with their instruments, stored: their months count as issued here and
        ' on a page opened again, and the Delayed Signature List signs them.
        DelayedSignatureFoodInstrumentParticipation.SaveorUpdatedelayedSignatureParticipationtoFoodinstruments(m_PrintandSign.DelayedSignatureParticipationToFIs)
        UpdateDelayedSignatureParticipations(DelayedSignatureParticipation.CreateDelayedSignatureParticipations(GetDelayedSignatureFoodInstrumentParticipations()))
        ' For a regular issuance, signing later keeps the user on this screen.
        If m_ReplacementIssuance Or m_FormulaReturnIsssuance Then
            EventAggregatorservice.EventService.GetEvent(Of NavigationManagerNavigateEvent).Publish("VoidFI")
        End If
    End Sub


#End Region


    Private Function GetDelayedSignatureFoodInstrumentParticipations() As List(Of DelayedSignatureFoodInstrumentParticipation)
        Dim result As List(Of DelayedSignatureFoodInstrumentParticipation)
        ' With no selected individual, the family list is returned without filtering.
        If (Not SelectedIndividual Is Nothing) Then
            If SelectedIndividual.IsFosterChild Then
                ' A foster child's delayed signatures are looked up by individual, not by family.
                result = DelayedSignatureFoodInstrumentParticipation.GetDelayedSignatureFoodInstrumentParticipationsByIndividualID(m_SelectedIndividualID)
            Else
                result = DelayedSignatureFoodInstrumentParticipation.GetDelayedSignatureFoodInstrumentParticipations(m_Family.ID)
                ' A Nothing or empty result is returned as it is.
                If result IsNot Nothing AndAlso result.Count <> 0 Then
                    Dim livingNonFosterIndividualIDs = (From _Item In m_Family.LivingIndividuals
                                                        Where Not _Item.IsFosterChild
                                                        Select _Item.ID).ToList

                    Dim L2 = (From _Item In (From _Item In result
                               Where _Item.DelayedSignatureParticipation IsNot Nothing
                               Select _Item)
                             Select _Item).ToList

                    Dim L1 = (From _Item In (From _Item In result
                               Where _Item.DelayedSignatureParticipation Is Nothing
                               Select _Item)
                             Select _Item).ToList

                    ' Entries with a participation are kept only for living individuals who are
                    ' not foster children. Entries without a participation are all kept and
                    ' appended after them, so the order of the list changes.
                    result = L2.FindAll(Function(_Item) livingNonFosterIndividualIDs.Contains(_Item.IndividualID))


                    result.AddRange((From _Item In L1
                               Select _Item).ToList())

                End If


            End If
        Else
            result = DelayedSignatureFoodInstrumentParticipation.GetDelayedSignatureFoodInstrumentParticipations(m_Family.ID)
        End If
        Return result
    End Function

End Class
