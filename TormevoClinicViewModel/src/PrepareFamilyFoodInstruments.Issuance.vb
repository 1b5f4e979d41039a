' Turns a family's prepared issuance months into saved, printed food instruments and builds the
' participation records that signing counts. The flow runs from the preview helpers through
' CreateDistributedFoodInstruments and the formula wizard vouchers. Everything is sent through
' FoodIssuanceParameter.ReplacementIssuance. The saved IDs are then copied back, and the
' instruments are printed and handed to the print-and-sign popup or completed at once. Formula
' wizards and FamilyAggregations are paired by list index, so both lists must keep the same order.
' The alert helpers walk FamilyAggregations to set m_IsCertified or m_ValidationErrorMsg or to
' show message boxes. The certification due notice is mail-merged into m_DocumentXAML, which the
' printed handler later stores with a queue record.
Imports Microsoft.Practices.Composite.Events
Imports Tormevo.Clinic.ViewModel.Events
Imports Tormevo.Model
Imports System.Text
Imports System.ComponentModel
Imports Tormevo.Clinic.ViewModel.Reporting
Imports System.Xaml
Imports System.Printing
Imports System.Windows.Input

Partial Public Class PrepareFamilyFoodInstruments
    Inherits ViewModelBase

#Region " Declarations "
#End Region

#Region " Private Methods "

    ''' <summary>
    ''' adds a communication queue record when the certification due notice is printed
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub OnNextCertificationDueNoticePrinted()
        ' The record is built as already sent by mail with today's date, so it logs a finished
        ' mailing rather than scheduling one. The outcome text carries the print date.
        Dim communicationQueueItem As New CommunicationQueue With {
            .ctCommunicationTemplateTypeID = Lookup.Lookup.Lookups.TemplateType.Clinic,
            .CommunicationTypeID = 11,
            .IndividualID = m_SelectedIndividualID,
            .FamilyID = m_Family.ID,
            .ClinicID = Model.AppUser.SelectedClinicLocation.ID,
            .TemplateEnumID = 26,
            .CommunicationSent = True,
            .CommunicationSentDate = TormevoDate.Today,
            .CommunicationSentEmail = False,
            .CommunicationSentMail = True,
            .CommunicationSentPhone = False,
            .LastModifiedByAppUser = Model.AppUser.LoggedInUser,
            .LastModifiedDate = TormevoDate.Today,
            .AutoDialerCallOutcome = "Printed " & TormevoDate.Today.Date.ToShortDateString
        }

        ' The XAML stored with the record is the one OnPrintNextCertificationDueNoticeCommand
        ' merged into m_DocumentXAML, so this handler depends on that command having run first.
        Dim communicationQueueSaved As Boolean = CommunicationQueue.AddOrUpdateToCommunicationQueueResults(communicationQueueItem, m_DocumentXAML)

    End Sub

    ''' <summary>
    ''' Builds one FoodInstrument per preview helper that has aggregated food. Helpers with an empty
    ''' FoodIssuanceAggregationList produce nothing, so the result can be shorter than the input or
    ''' empty, and IssueFoodInstruments treats an empty result as no benefits.
    ''' </summary>
    Private Function CreateDistributedFoodInstruments(ByVal DistributedFoodInstruments As IList(Of FoodInstrumentIssuancePreviewHelper), ByVal FICreationStatus As Model.Lookup.FICreationStatusEnum) As List(Of FoodInstrument)
        Dim list As New List(Of FoodInstrument)
        For Each previewHelper As FoodInstrumentIssuancePreviewHelper In DistributedFoodInstruments
            If previewHelper.FoodIssuanceAggregationList.Count > 0 Then
                Dim fi As New FoodInstrument With {
                    .FirstUseDate = previewHelper.FDTU,
                    .LastUseDate = previewHelper.LDTU,
                    .IssuedDate = TormevoDateTime.Now,
                    .FamilyID = m_Family.ID,
                    .ClinicID = Model.Clinic.Current.ID,
                    .ctFICreationStatusID = FICreationStatus,
                    .PrintName = previewHelper.PrintName,
                    .FirstName = previewHelper.FirstName,
                    .LastName = previewHelper.LastName
                }

                ' Each aggregated line becomes one detail. The subcategory ID is converted back
                ' through FoodPrescriptionDetail.ConvertFoodSubcategoryIDBack. The or-option flag
                ' is set when the subcategory itself uses the or-option or when the line had it
                ' selected.
                For Each distItem As FoodIssuanceAggregationHelper In previewHelper.FoodIssuanceAggregationList
                    fi.FoodInstrumentDetails.Add(New FoodInstrumentDetail With {
                        .FoodSubcategoryID = FoodPrescriptionDetail.ConvertFoodSubcategoryIDBack(distItem.FoodSubCategory.ID),
                        .Quantity = distItem.Quantity,
                        .IsOrOptionSelected = FoodPrescriptionDetail.IsOrOptionUtilized(distItem.FoodSubCategory.ID) OrElse distItem.IsOrOptionSelected,
                        .AlternateFundingSourceID = distItem.AlternateFundingSourceID
                    })
                Next

                ' Instruments keep the order of the input helpers, and CopyIDsAndSerialNumbers
                ' later matches saved IDs to them by position.
                list.Add(fi)
            End If
        Next

        Return list
    End Function

    ''' <summary>
    ''' Builds participations for one family aggregation over months 0 to
    ''' ConfigureIssuanceFrequency.Value - 1, plus one more month when AllowFourthMonthOfIssuance is
    ''' set. For example, a frequency of 3 with the fourth month allowed gives monthIndex 0 to 3.
    ''' The month index selects entries of m_ParticipationMonths and m_PreparedFoodInstruments, so
    ''' both need that many entries.
    ''' </summary>
    Private Function CreateParticipations(ByVal FoodInstruments As IList(Of FoodInstrument), ByVal FamilyAggregation As FamilyAggregationHelper) As List(Of DelayedSignatureParticipation)
        Dim list As New List(Of DelayedSignatureParticipation)
        ' The loop bound is inclusive, hence the minus one.
        Dim counter As Integer = ConfigureIssuanceFrequency.Value - 1
        If FamilyAggregation.AllowFourthMonthOfIssuance Then counter += 1

        For monthIndex As Integer = 0 To counter
            Dim monthlyMembers As IList(Of FoodInstrumentIssuance) = FamilyAggregation.GetMonthlyFoodIssuanceMembers(monthIndex)
            For Each monthlyFoodInstrument As FoodInstrumentIssuance In monthlyMembers
                ' The prescription is read as of the month's first day to use, and that month's
                ' FDTU and LDTU are passed as the participation's dates. Members for which
                ' CreateParticipation returns Nothing are left out.
                Dim p As DelayedSignatureParticipation = CreateParticipation(FamilyAggregation, FoodInstruments, monthlyFoodInstrument.Individual, monthlyFoodInstrument.Certification, m_ParticipationMonths(monthIndex).ID, monthlyFoodInstrument.RetrieveFoodPrescription(m_PreparedFoodInstruments(monthIndex).FDTU), m_PreparedFoodInstruments(monthIndex).FDTU, m_PreparedFoodInstruments(monthIndex).LDTU)
                If Not p Is Nothing Then list.Add(p)
            Next
        Next
        ' DisregardSecondParticipationInMonth receives the whole list together with the family's
        ' existing participations, so it must run after every month has been gathered.
        Participation.DisregardSecondParticipationInMonth(list, m_CurrentParticipations)

        Return list
    End Function

    ''' <summary>
    ''' This overload walks every family aggregation but only the configured frequency months, never
    ''' a fourth month. Months form the outer loop, so the list is ordered by month and then by
    ''' aggregation.
    ''' </summary>
    Private Function CreateParticipations(ByVal FoodInstruments As IList(Of FoodInstrument)) As List(Of DelayedSignatureParticipation)
        Dim list As New List(Of DelayedSignatureParticipation)

        For monthIndex As Integer = 0 To Me.ConfigureIssuanceFrequency.Value - 1
            For Each FamilyAggregation As FamilyAggregationHelper In Me.FamilyAggregations
                Dim monthlyMembers As IList(Of FoodInstrumentIssuance) = FamilyAggregation.GetMonthlyFoodIssuanceMembers(monthIndex)
                For Each monthlyFoodInstrument As FoodInstrumentIssuance In monthlyMembers
                    Dim p As DelayedSignatureParticipation = CreateParticipation(FamilyAggregation, FoodInstruments, monthlyFoodInstrument.Individual, monthlyFoodInstrument.Certification, m_ParticipationMonths(monthIndex).ID, monthlyFoodInstrument.RetrieveFoodPrescription(m_PreparedFoodInstruments(monthIndex).FDTU), m_PreparedFoodInstruments(monthIndex).FDTU, m_PreparedFoodInstruments(monthIndex).LDTU)
                    If Not p Is Nothing Then list.Add(p)
                Next
            Next
        Next
        Participation.DisregardSecondParticipationInMonth(list, m_CurrentParticipations)

        Return list
    End Function

    ''' <summary>
    ''' Returns a participation for one member in one month, or Nothing when no food classification
    ''' can be set. The operational month is always the given month. The counted month moves one
    ''' month later when DetermineIfParticipationPreceedsCertification is true for the last day to
    ''' spend.
    ''' </summary>
    Public Function CreateParticipation(ByVal FamilyAggregation As FamilyAggregationHelper, ByVal FoodInstruments As IList(Of FoodInstrument), ByVal FiIndividual As Individual, ByVal Cert As Certification, ByVal ParticipationMonthID As Integer, ByVal FoodRx As FoodPrescription, ByVal FDTS As Date, ByVal LDTS As Date) As DelayedSignatureParticipation
        Dim p As New DelayedSignatureParticipation
        p.OperationalParticipationMonthID = ParticipationMonthID
        If Participation.DetermineIfParticipationPreceedsCertification(FiIndividual, Cert, LDTS) Then
            ' For example, an operational month starting March 1 gives April 1, and the
            ' ParticipationMonth for April of that year becomes the counted month.
            Dim issuanceDate As Date = ParticipationMonth.GetParticipationMonth(ParticipationMonthID).StartDate.AddMonths(1)
            p.ParticipationMonthID = ParticipationMonth.GetByMonth(issuanceDate.Month, issuanceDate.Year).ID
        Else
            p.ParticipationMonthID = ParticipationMonthID
        End If
        p.IndividualID = FiIndividual.ID
        p.ClinicID = Me.m_Family.Clinic.ID
        p.FamilyCountyID = Participation.DetermineCountyID(Me.m_Family, 0)
        p.IsFoster = FiIndividual.IsFosterChild
        p.IsMigrant = Me.m_Family.lkMigrantStatusID IsNot Nothing
        ' Military is False when the family's military status is unset, and True for every set
        ' status except 3.
        p.IsMilitary = If(
            Me.m_Family.ctMilitaryStatusID Is Nothing,
            False,
            Not CBool(Me.m_Family.ctMilitaryStatusID = 3))
        p.IsMedicaid = Participation.DetermineMedicaid(FiIndividual, Cert, Me.m_Family)
        p.IsDisregarded = False
        ' With no certification, or a priority level of 0, the first configured priority level is
        ' used, so Configuration.Current.PriorityLevels must not be empty.
        If Cert IsNot Nothing AndAlso Cert.ctPriorityLevelID <> 0 Then
            p.ctPriorityLevelID = Cert.ctPriorityLevelID
        Else
            p.ctPriorityLevelID = Configuration.Current.PriorityLevels.Item(0).ID
        End If
        ' An established prescription supplies the classification directly. Otherwise a
        ' classification is derived below from the member's WIC category.
        If FoodRx IsNot Nothing AndAlso FoodRx.IsFoodPrescriptionEstablished Then
            p.FoodClassificationID = FoodRx.FoodClassificationID
            Dim foodClassification As FoodClassification = FoodClassification.GetByID(p.FoodClassificationID)
            ' For an infant classification whose formula given amount is 5, a latest contact
            ' showing breastfeeding replaces it. The replacement has the same WIC and age
            ' categories with formula amount 4.
            If foodClassification.ctFormulaGivenAmountID = 5 AndAlso foodClassification.ctWicCategoryID = WicCategory.InfantCategory Then
                Dim breastContact As BreastFeedingContact = BreastFeedingContact.LoadLatestContactByIndividual(FiIndividual.ID, 0)
                If breastContact IsNot Nothing AndAlso breastContact.IsBreastfeeding Then
                    foodClassification = DataServicesFactory.GetFoodDataService.GetFoodClassification(foodClassification.ctWicCategoryID, foodClassification.ctFoodAgeCategoryID, 4, False)
                    p.FoodClassificationID = foodClassification.ID
                End If
            End If
        Else
            ' Counts the ParticipantRelationships entries whose value is this individual. A member
            ' with no such entry keeps ID 0 and so yields Nothing.
            Dim foodCount As Integer = (From item In FamilyAggregation.ParticipantRelationships Where item.Value = FiIndividual.ID Select item.Key).Count
            If foodCount > 0 Then
                ' Infants get the infant classification for the age category computed at FDTS,
                ' with argument 2. Postpartum and breastfeeding women get fixed lookups. Any other
                ' member, or a lookup that finds nothing, leaves the ID at 0.
                If FiIndividual.IsChild AndAlso FiIndividual.GetWICCategory = WicCategory.InfantCategory Then
                    Dim calc As New FoodClassificationCalculation(FiIndividual, Cert, FDTS)
                    Dim ageCategory As Model.Lookup.FoodAgeCategory = calc.DetermineAgeCategory
                    Dim fc As FoodClassification = DataServicesFactory.GetFoodDataService.GetFoodClassification(WicCategory.InfantCategory, ageCategory.ID, 2, False)
                    If fc IsNot Nothing Then
                        p.FoodClassificationID = fc.ID
                    Else
                        p.FoodClassificationID = 0
                    End If
                ElseIf FiIndividual.IsWoman AndAlso FiIndividual.GetWICCategory = WicCategory.PostPartumCategory Then
                    Dim fc As FoodClassification = FoodClassificationCalculation.GetFoodClassification(WicCategory.PostPartumCategory, 7, 5, False)
                    If fc IsNot Nothing Then
                        p.FoodClassificationID = fc.ID
                    Else
                        p.FoodClassificationID = 0
                    End If
                ElseIf FiIndividual.IsWoman AndAlso FiIndividual.GetWICCategory = WicCategory.BreastFeedingCategory Then
                    Dim fc As FoodClassification = FoodClassificationCalculation.GetFoodClassification(WicCategory.BreastFeedingCategory, 7, 1, False)
                    If fc IsNot Nothing Then
                        p.FoodClassificationID = fc.ID
                    Else
                        p.FoodClassificationID = 0
                    End If
                End If
            End If
        End If

        ' A zero classification ID means no participation, which is why both CreateParticipations
        ' overloads skip Nothing results.
        Return If(p.FoodClassificationID = 0, Nothing, p)
    End Function

    ''' <summary>
    ''' This function checks if the family has medicaid material for the specified individual
    ''' </summary>
    ''' <param name="ForIndividualID"></param>
    ''' <param name="AdjunctDetails"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function DoesContainMedicaid(ByVal ForIndividualID As Integer, ByVal AdjunctDetails As IList(Of AdjunctDetail)) As Boolean
        'Don't bother issuing a medicaid approved warning if the current individual has adjunct material
        For Each adjunctDetail As AdjunctDetail In AdjunctDetails
            ' Only a verified Medicaid adjunct program recorded for this same individual counts.
            ' An empty list gives False.
            If adjunctDetail.IndividualID = ForIndividualID AndAlso adjunctDetail.AdjunctProgram.IsMedicaid AndAlso adjunctDetail.IsVerified Then Return True
        Next
        Return False
    End Function

    ''' <summary>
    ''' Publishing the issuance day lets the family banner refresh its food issuance status.
    ''' </summary>
    Private Sub OnFamilyIssuanceDaySelected()
        FamilyIssuanceDay = m_Family.IssuanceDay
        EventAggregatorService.EventService.GetEvent(Of UpdateFamilyBannerFoodIssuanceStatusEvent)().Publish(FamilyIssuanceDay)
    End Sub

    ''' <summary>
    ''' The fourth month is shown only for aggregations that allow it, and only when the chosen
    ''' frequency is 3 months. Any other frequency hides it again.
    ''' </summary>
    Private Sub OnIssuanceFrequencySelected()
        IssuanceFrequency = m_Family.IssuanceFrequency.NumberOfMonths
        For Each fam As FamilyAggregationHelper In FamilyAggregations
            fam.ShowFourthMonthOfIssuance = fam.AllowFourthMonthOfIssuance AndAlso m_Family.IssuanceFrequency.NumberOfMonths = 3
        Next
    End Sub


#End Region

#Region " Public Methods "

#End Region

#Region " Commands "

    ''' <summary>
    ''' Opens the preview popup already expanded, under permission code 10049.
    ''' </summary>
    Private Sub OnPreview(ByVal NavigateTo As Object)
        Preview.AppPermissionCode = 10049
        Preview.ShowPopup = True
        Preview.IsExpanded = True
    End Sub


#Region " Formula Wizard Commands "

    ''' <summary>
    ''' Applies the closed wizard's result to the family aggregation at the same index as the wizard
    ''' in FormulaWizards. With no selected wizard, or a wizard not in the list, it returns without
    ''' change.
    ''' </summary>
    Private Sub OnFormulaWizardComplete(ByVal param As Object)
        If Me.SelectedFormulaWizard Is Nothing Then Return
        Dim index As Integer = Me.FormulaWizards.IndexOf(Me.SelectedFormulaWizard)
        If index = -1 Then Return

        Dim FamilyAggregation As FamilyAggregationHelper = Me.FamilyAggregations(index)

        If index <> -1 Then
            ' On Ok, the start month gets the wizard summary if there is one. Otherwise it gets
            ' the warehouse issuance's first summary, but only when that summary is non-empty.
            If Me.SelectedFormulaWizard.Result = FormulaWizard.PopupResultEnum.Ok Then
                If Me.SelectedFormulaWizard.FormulaWizardSummary IsNot Nothing Then
                    FamilyAggregation.PreparedFoodInstruments(FamilyAggregation.StartIssuanceMonthIndex).OnFormulaWizardUpdate(Me.SelectedFormulaWizard.FormulaWizardSummary.IssuanceSummary)
                ElseIf Me.SelectedFormulaWizard.FormulaWarehouseIssuance IsNot Nothing Then
                    If Me.SelectedFormulaWizard.FormulaWarehouseIssuance.IssuanceSummary.Item(0) IsNot Nothing AndAlso Me.SelectedFormulaWizard.FormulaWarehouseIssuance.IssuanceSummary.Item(0).Count <> 0 Then FamilyAggregation.PreparedFoodInstruments(FamilyAggregation.StartIssuanceMonthIndex).OnFormulaWizardUpdate(Me.SelectedFormulaWizard.FormulaWarehouseIssuance.IssuanceSummary.Item(0))
                End If

                ' Warehouse summaries are indexed from 0 at the start month, so summary n goes to
                ' month StartIssuanceMonthIndex + n. For example, start 1 and end 3 sends
                ' summaries 1 and 2 to months 2 and 3.
                If Me.SelectedFormulaWizard.FormulaWarehouseIssuance IsNot Nothing Then
                    Dim n As Integer = 1
                    For q As Integer = FamilyAggregation.StartIssuanceMonthIndex + 1 To FamilyAggregation.EndIssuanceMonthIndex
                        If Me.SelectedFormulaWizard.FormulaWarehouseIssuance.IssuanceSummary.Item(n) IsNot Nothing AndAlso Me.SelectedFormulaWizard.FormulaWarehouseIssuance.IssuanceSummary.Item(n).Count <> 0 Then FamilyAggregation.PreparedFoodInstruments(q).OnFormulaWizardUpdate(Me.SelectedFormulaWizard.FormulaWarehouseIssuance.IssuanceSummary.Item(n))
                        n += 1
                    Next
                End If
            Else
                ' Any result other than Ok clears special infant formulas from every prepared
                ' month. It then sets each nonzero local or warehouse requested quantity back to
                ' "0" through its display value.
                For Each foodInstrumentIssuancePreviewHelperObject As FoodInstrumentIssuancePreviewHelper In Me.FamilyAggregations.Item(index).PreparedFoodInstruments
                    foodInstrumentIssuancePreviewHelperObject.ResetInfantSpecialFormulas()
                Next

                If Me.SelectedFormulaWizard.LocalInventoryIssuance IsNot Nothing Then
                    For Each item As LocalInventoryIssuance.ProductInventoryHelper In Me.SelectedFormulaWizard.LocalInventoryIssuance.ProductInventories
                        If item.Requested <> 0 Then item.RequestedQuantityDisplayValue = "0"
                    Next
                End If

                If Me.SelectedFormulaWizard.FormulaWarehouseIssuance IsNot Nothing AndAlso Me.SelectedFormulaWizard.FormulaWarehouseIssuance.Formulas IsNot Nothing AndAlso Me.SelectedFormulaWizard.FormulaWarehouseIssuance.Formulas.Count <> 0 Then
                    For Each warehouseFormulaSelectionHelperObject As FormulaWarehouseIssuance.WarehouseFormulaSelectionHelper In Me.SelectedFormulaWizard.FormulaWarehouseIssuance.Formulas
                        For Each warehouseFormulaSelectionByMonthHelperObject As FormulaWarehouseIssuance.WarehouseFormulaSelectionByMonthHelper In warehouseFormulaSelectionHelperObject.MonthlyFormulaSelections
                            If warehouseFormulaSelectionByMonthHelperObject.Requested <> 0 Then warehouseFormulaSelectionByMonthHelperObject.RequestedQuantityDisplayValue = "0"
                        Next
                    Next
                End If
            End If
            ' The preview is rebuilt after either branch so it reflects the changed months.
            RefreshPreview()
        End If
    End Sub

    ''' <summary>
    ''' Clears special infant formulas in the aggregation paired with the selected wizard. It then
    ''' opens each non-null wizard in turn under permission 10116. Each one becomes
    ''' SelectedFormulaWizard, so the last one opened stays selected.
    ''' </summary>
    Private Sub OnFormulaWizardRequest(ByVal NavigateTo As Object)
        Dim index As Integer = Me.FormulaWizards.IndexOf(Me.SelectedFormulaWizard)
        If index <> -1 Then
            For Each foodInstrumentIssuancePreviewHelperObject As FoodInstrumentIssuancePreviewHelper In Me.FamilyAggregations.Item(index).PreparedFoodInstruments
                foodInstrumentIssuancePreviewHelperObject.ResetInfantSpecialFormulas()
            Next
        End If

        For Each item As FormulaWizard In Me.FormulaWizards
            If item Is Nothing Then
                Continue For
            End If
            Me.SelectedFormulaWizard = item
            Me.SelectedFormulaWizard.AppPermissionCode = 10116
            Me.SelectedFormulaWizard.ShowPopup = True
        Next
    End Sub

    ''' <summary>
    ''' Opens the first non-null wizard that has local product on hand, provided the wizard command
    ''' can execute, and stops there. Every wizard visited becomes SelectedFormulaWizard, even when
    ''' no popup opens.
    ''' </summary>
    Private Sub InitializeFormulaWizard()
        For Each wizard As FormulaWizard In Me.FormulaWizards
            If wizard Is Nothing Then Continue For
            Me.SelectedFormulaWizard = wizard
            Me.SelectedFormulaWizard.AppPermissionCode = 10116

            If FormulaWizardCommand.CanExecute(Nothing) Then
                If wizard.LocalInventoryIssuance IsNot Nothing AndAlso wizard.LocalInventoryIssuance.ProductInventories IsNot Nothing Then

                    For Each product As LocalInventoryIssuance.ProductInventoryHelper In wizard.LocalInventoryIssuance.ProductInventories
                        If product.OnHand > 0 Then
                            Me.SelectedFormulaWizard.ShowPopup = True
                            Return
                        End If
                    Next
                End If
            End If
        Next
    End Sub

#End Region

    ''' <summary>
    ''' Lists every member without a certification in one message. It also sets IsCertified for the
    ''' selected individual: false when that member has no certification, when the effective end
    ''' date is before today, or when the certification has a termination.
    ''' </summary>
    Private Sub CheckForNotCertifiedAlert()
        Dim notCertifiedCount As Integer = 0
        Dim notCertifiedMembers As New StringBuilder
        ' Starts as true, so a selected individual found in no aggregation stays certified unless
        ' the aggregation list is empty.
        m_IsCertified = True
        For Each FamilyAggregation As FamilyAggregationHelper In Me.FamilyAggregations
            For Each FoodIssuanceMember As FoodInstrumentIssuanceHelper In FamilyAggregation.FoodIssuanceMembers
                If FoodIssuanceMember.FoodInstrumentIssuance.Certification Is Nothing Then
                    If FoodIssuanceMember.FoodInstrumentIssuance.Individual IsNot Nothing AndAlso FoodIssuanceMember.FoodInstrumentIssuance.Individual.ID = Me.m_SelectedIndividualID Then Me.m_IsCertified = False
                    notCertifiedMembers.AppendLine(FoodIssuanceMember.ParticipantName)
                    notCertifiedCount += 1
                ElseIf FoodIssuanceMember.FoodInstrumentIssuance.Individual IsNot Nothing AndAlso FoodIssuanceMember.FoodInstrumentIssuance.Individual.ID = Me.m_SelectedIndividualID Then
                    Dim cert As Certification = FoodIssuanceMember.FoodInstrumentIssuance.Certification

                    Me.m_IsCertified = (cert.TheEffectiveEndDate >= TormevoDate.Today.Date)
                    Me.m_IsCertified = Me.m_IsCertified AndAlso Certification.GetCertificationTermination(cert.ID) Is Nothing
                End If
            Next
        Next
        ' With no aggregations nobody can be issued, so IsCertified is forced to false before the
        ' change is raised.
        If FamilyAggregations Is Nothing Or FamilyAggregations.Count = 0 Then
            Me.m_IsCertified = False
        End If
        RaisePropertyChanged("IsCertified")
        If notCertifiedCount > 0 Then
            ' For example, two uncertified members produce "The following individuals are not
            ' certified." followed by their names, one per line.
            notCertifiedMembers.Insert(0, "The following individual" & If(notCertifiedCount > 1, "s are", " is") & " not certified." & Environment.NewLine)
            ShowMessageBox(notCertifiedMembers.ToString, "Certification Notification", MessageBoxButton.OK, MessageBoxImage.Information, Nothing, False)
        End If
    End Sub

    ''' <summary>
    ''' Each aggregation with a message overwrites both message and header, so only the last
    ''' aggregation with a non-empty message is shown.
    ''' </summary>
    Private Sub CheckForRestrictionMessages()
        Dim message As String = String.Empty
        Dim header As String = String.Empty
        For Each fam As FamilyAggregationHelper In Me.FamilyAggregations
            If fam.WarningOrRestrictionMessage IsNot Nothing AndAlso fam.WarningOrRestrictionMessage.Length > 0 Then
                message = fam.WarningOrRestrictionMessage & Environment.NewLine
                header = fam.WarningOrRestrictionHeader
            End If
        Next
        If message.Length > 0 Then
            ShowMessageBox(message, header, MessageBoxButton.OK, MessageBoxImage.Information, Nothing, False)
        End If
    End Sub

    ''' <summary>
    ''' Uses the same last-one-wins scan as the restriction check, but stores the message in
    ''' m_ValidationErrorMsg instead of showing a box.
    ''' </summary>
    Private Sub CheckForExpiredMedicalDocumentationMessages()
        Dim message As String = String.Empty
        Dim header As String = String.Empty
        For Each fam As FamilyAggregationHelper In Me.FamilyAggregations
            If fam.ExpiredMedicalDocumentationMessage IsNot Nothing AndAlso fam.ExpiredMedicalDocumentationMessage.Length > 0 Then
                message = fam.ExpiredMedicalDocumentationMessage & Environment.NewLine
                header = fam.ExpiredMedicalDocumentationHeader
            End If
        Next
        If message.Length > 0 Then
            m_ValidationErrorMsg = message
        End If
    End Sub

    ''' <summary>
    ''' restringing issuance eligibility for medicaid if the member is not eligible for medicaid approved services
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub OnAdjunctProgramVerificationResult()
        ' A verification record is written unless the dialog was canceled. A failed verification
        ' then marks Medicaid as expired for each prepared month in which the member has Medicaid
        ' food, and refreshes the member's eligibility and the aggregation's totals.
        If AdjunctProgramVerification IsNot Nothing Then
            If Not AdjunctProgramVerification.WasCanceled Then
                AdjunctProgramVerification.WriteMedicaidVerificationRecord()
            End If
            If Not AdjunctProgramVerification.VerificationResult Then
                For Each FamilyAggregation As FamilyAggregationHelper In Me.FamilyAggregations
                    ' The member is matched by IndividualID. FirstOrDefault gives Nothing when the
                    ' member is not in this aggregation, and the search moves on.
                    Dim currentMember As FoodInstrumentIssuanceHelper = (From _Item As FoodInstrumentIssuanceHelper In FamilyAggregation.FoodIssuanceMembers _
                        Where _Item.FoodInstrumentIssuance.Individual.ID = AdjunctProgramVerification.IndividualID _
                        ).FirstOrDefault
                    If currentMember IsNot Nothing Then
                        For index As Integer = 0 To FamilyAggregation.PreparedFoodInstruments.Count - 1
                            If currentMember.FoodInstrumentIssuance.HasMedicaidFood(FamilyAggregation.PreparedFoodInstruments(index).FDTU) Then
                                currentMember.IsMedicaidExpired(index) = True
                            End If
                        Next
                        'refresh eligibility
                        currentMember.UpdateEligibility(False)
                        FamilyAggregation.UpdateFamilyIssuanceAggregation()
                        ' Stops at the first aggregation that contains the member.
                        Exit For
                    End If
                Next
            End If
        End If
    End Sub

#End Region

#Region " Form Buttons Commands "

    ''' <summary>
    ''' Publishing the back-navigation event with no payload leaves the page.
    ''' </summary>
    Private Sub OnCancel(ByVal NavigateTo As Object)
        EventAggregatorservice.EventService.GetEvent(Of NavigationManagerNavigateBackEvent).Publish(Nothing)
    End Sub

    ''' <summary>
    ''' The count of issued instruments is fetched once and cached in the nullable field. While that
    ''' count is above zero, an information message replaces the issuance day popup.
    ''' </summary>
    Private Sub OnFamilyIssuanceDayEdit(ByVal NavigateTo As Object)
        If Not m_IssueFoodInstrumentCountLDTUGreaterThanToday.HasValue Then
            m_IssueFoodInstrumentCountLDTUGreaterThanToday = FoodInstrument.GetIssuedOrPreviouslyIssuedFoodInstrumentCount(m_Family.ID)
        End If
        If m_IssueFoodInstrumentCountLDTUGreaterThanToday.Value > 0 Then
            ShowMessageBox(StringTable.Food.FamilyIssuanceDayConfiguration.InformationMessages.FamilyHasIssuedBenefitsLDTUGreateThanToday, "Family Issuance Day Configuration", MessageBoxButton.OK, MessageBoxImage.Information, Nothing, False)
        Else
            m_ConfigureFamilyIssuanceDay.AppPermissionCode = 10050
            m_ConfigureFamilyIssuanceDay.ShowPopup = True
        End If
    End Sub

    Private Sub OnIssuanceFrequencyEdit(ByVal NavigateTo As Object)
        ConfigureIssuanceFrequency.AppPermissionCode = 10051
        ConfigureIssuanceFrequency.ShowPopup = True
    End Sub

    ''' <summary>
    ''' The row's participant is made the current applicant before navigating, so PrescribeFood
    ''' opens on that participant's application.
    ''' </summary>
    Private Sub OnChangeRx(ByVal e As Object)
        Dim foodInstrumentIssuanceRow As FoodInstrumentIssuanceHelper = DirectCast(e, FoodInstrumentIssuanceHelper)
        Dim participant As Individual = foodInstrumentIssuanceRow.FoodInstrumentIssuance.Individual
        Dim prescribeFoodVM As New PrescribeFood(participant.Application)
        EventAggregatorservice.EventService.GetEvent(Of UpdateCurrentApplicantEvent).Publish(participant)
        EventAggregatorservice.EventService.GetEvent(Of ParticipantServicesNavigateEvent).Publish(New NavMgrNavigationPayload With {.View = "PrescribeFood", .ViewModel = prescribeFoodVM})
    End Sub

#End Region

#Region " Aggregation "
    'CommandOrder: 1
    Public ReadOnly Property FormulaWizardCommand() As ICommand
        Get
            ' Each read of this property creates a new RelayCommand, and CanBeginFormulaWizard
            ' decides whether it is enabled.
            Return New RelayCommand(AddressOf OnFormulaWizardRequest, AddressOf CanBeginFormulaWizard)
        End Get
    End Property

    'CommandOrder: 2
    Public ReadOnly Property PreviewCommand() As ICommand
        Get
            Return New RelayCommand(AddressOf OnPreview, AddressOf CanExecutePreview)
        End Get
    End Property

    'CommandOrder: 3
    Public ReadOnly Property IssueCommand() As ICommand
        Get
            Return New RelayCommand(AddressOf OnIssue, AddressOf CanExecuteIssue)
        End Get
    End Property

    ''' <summary>
    ''' No CanExecute is given, so the notice command is always enabled.
    ''' </summary>
    Public ReadOnly Property PrintNextCertificationDueNoticeCommand() As ICommand
        Get
            Return New RelayCommand(AddressOf OnPrintNextCertificationDueNoticeCommand)
        End Get
    End Property
#End Region

#Region " Form Buttons "
    Public ReadOnly Property BPCancelCommand() As ICommand
        Get
            Return New RelayCommand(AddressOf OnCancel)
        End Get
    End Property
#End Region


#Region " Issue "

    Private Function CanExecutePreview(ByVal param As Object) As Boolean
        Return CanPreview
    End Function

    ''' <summary>
    ''' A read-only page blocks issuing whatever CanIssue says.
    ''' </summary>
    Private Function CanExecuteIssue(ByVal param As Object) As Boolean
        Return Not PageIsReadOnly AndAlso CanIssue
    End Function

    Private Function CanBeginFormulaWizard(ByVal param As Object) As Boolean
        Return Not PageIsReadOnly AndAlso ShowFormulaWizard
    End Function

    Private Sub OnIssue(ByVal param As Object)
        IssueFoodInstruments()
    End Sub

    ''' <summary>
    ''' Issues the benefits queued to issue. A replacement or formula-return issuance goes through
    ''' IssueReplacementFoodInstruments. Otherwise the distributed food instruments, with the vouchers
    ''' of each formula wizard closed with Ok (CreateFormulaWizardChanges: its local-inventory voucher,
    ''' whose cans leave the clinic's stock, and its formula-warehouse vouchers with their orders), are
    ''' issued on this server (saved and numbered), printed and given today's print date; then the
    ''' print-and-sign popup, listing them all, takes the signature when the page asks for one
    ''' (PromptForSignature), else the issuance completes at once. Participations recorded since the
    ''' page read them (another page issued) are taken in first, so a month already issued holds no food
    ''' and gets no instrument; otherwise the months stay as prepared (with the formula wizard's choices).
    ''' Returns False when nothing was distributed, or nothing issued because the clinic's stock lacks the cans.
    ''' </summary>
    Public Function IssueFoodInstruments() As Boolean
        ' Replacement and formula-return issuances take their own path and skip every step below.
        If m_ReplacementIssuance OrElse m_FormulaReturnIsssuance Then
            Return IssueReplacementFoodInstruments()
        End If

        ' If the family's stored participation count differs from the one the page loaded, the
        ' participations are reloaded before any instrument is built.
        If FoodIssuance.GetCurrentFoodInstrumentParticipations(m_Family.ID).Count <> m_CurrentParticipations.Count Then UpdateParticipations()
        Dim DistributedFoodInstruments = CreateDistributedFoodInstruments(FoodInstrumentsToIssue, Model.Lookup.FICreationStatusEnum.Issued)
        If DistributedFoodInstruments Is Nothing OrElse DistributedFoodInstruments.Count < 1 Then
            Return ShowNoBenefitsMessage()
        End If

        Dim IssueFoodInstrumentsParams As New Model.FoodIssuanceParameter With {.ClinicID = Model.Clinic.Current.ID}
        IssueFoodInstrumentsParams.FoodInstrumentsNormal.AddRange(DistributedFoodInstruments)
        ' Each family aggregation's wizard closed with Ok adds its vouchers, formula orders and cans from the clinic's stock.
        For Index As Integer = 0 To Math.Min(FamilyAggregations.Count, FormulaWizards.Count) - 1
            FormulaWizard.CreateFormulaWizardChanges(IssueFoodInstrumentsParams, FormulaWizards(Index), FamilyAggregations(Index), m_Family.ID, ParentGuardianName, ParentGuardianFirstName, ParentGuardianLastName)
        Next
        Dim IssuanceParams As New List(Of Model.FoodIssuanceParameter) From {IssueFoodInstrumentsParams}

        ' Server ID 1 is used when online, otherwise the disconnected server's ID.
        Dim ServerID = If(DisconnectedParameters.Online, 1, DisconnectedParameters.DisconnectedServerID)
        FoodIssuanceReturnObjects = Model.FoodIssuanceParameter.ReplacementIssuance(ServerID, IssuanceParams)
        ' If any return object reports insufficient formula, nothing is printed and False is
        ' returned. The message is suppressed when HideNoBenefitsPopup is set.
        If FoodIssuanceReturnObjects.Any(Function(_R) _R.FormulaInsufficient) Then
            If Not HideNoBenefitsPopup Then MessageBoxVM.Show(StringTable.Appointment.Scheduling.NutritionEducationClassSchedule.InformationMessages.FormulaInventoryIssueFailed, StringTable.Food.FoodInstrument.ValidationErrorMessages.NoEBTTransactionsToPrintTitle, MessageBoxButton.OK, MessageBoxImage.Exclamation, Nothing)
            Return False
        End If
        ' No inventory transaction list is passed here; that argument is for formula returns.
        PopulateIDsAndSerialNumbers(FoodIssuanceReturnObjects, IssuanceParams, IssueFoodInstrumentsParams.FoodInstrumentsFormulaWarehouse, IssueFoodInstrumentsParams.FoodInstrumentsLocalInventory, DistributedFoodInstruments, Nothing)

        ' The print list is the distributed instruments, then the local-inventory vouchers, then
        ' the warehouse vouchers. Print dates are stamped only after printing.
        Dim PrintedFoodInstruments = DistributedFoodInstruments.Concat(IssueFoodInstrumentsParams.FoodInstrumentsLocalInventory).Concat(IssueFoodInstrumentsParams.FoodInstrumentsFormulaWarehouse).ToList()
        Dim MyCheckProcess As New CheckProcess
        MyCheckProcess.PrintFoodInstrumentsAndCashValueVouchers(PrintedFoodInstruments, m_Family, Model.Clinic.Current)
        FoodInstrument.UpdatePrintDates(PrintedFoodInstruments)

        If m_PromptForSignature Then
            ' The signature is taken, or put off, in the print-and-sign popup, as for a replacement issuance;
            ' signing counts the participations of each family aggregation's members in the months issued. Signing later
            ' keeps each participation waiting on its month's instrument of its family aggregation (same last day and name).
            For Each FamilyAggregation As FamilyAggregationHelper In FamilyAggregations
                Dim Participations = CreateParticipations(DistributedFoodInstruments, FamilyAggregation)
                IssueFoodInstrumentsParams.ParticipationsTemporaryStorage.AddRange(Participations)
                ' Each participation's operational month ID is located in m_ParticipationMonths,
                ' and that position selects the aggregation's prepared month. Each distributed
                ' instrument with that month's LDTU and print name is then linked to the
                ' participation. For example, a second-month participation links to instruments
                ' whose last use date equals the second prepared month's LDTU.
                IssueFoodInstrumentsParams.ParticipationToFITemporaryStorage.AddRange(
                    From p In Participations Let Month = FamilyAggregation.PreparedFoodInstruments(m_ParticipationMonths.Select(Function(m) m.ID).ToList().IndexOf(p.OperationalParticipationMonthID))
                    From fi In DistributedFoodInstruments Where fi.LastUseDate.Value = Month.LDTU AndAlso fi.PrintName = Month.PrintName
                    Select New DelayedSignatureFoodInstrumentParticipation With {.DelayedSignatureParticipation = p, .FoodInstrumentID = fi.ID, .FoodInstrument = fi})
            Next
            ' The popup receives the instruments, participations and links. Saving completes
            ' through SignatureSaved, and signing later goes through OnSignLater.
            PrintandSignVM = New PrintandSign(DistributedFoodInstruments, IssueFoodInstrumentsParams.ParticipationsTemporaryStorage, IssueFoodInstrumentsParams.FoodInstrumentsLocalInventory, IssueFoodInstrumentsParams.FoodInstrumentsFormulaWarehouse, IssueFoodInstrumentsParams.ParticipationToFITemporaryStorage)
            AddHandler m_PrintandSign.SaveButtonPressed, AddressOf SignatureSaved
            AddHandler m_PrintandSign.SaveLaterButtonClicked, AddressOf OnSignLater
            m_PrintandSign.ShowPopup = True
        Else
            ' Without a signature prompt, the issuance completes immediately.
            SignatureSaved()
        End If
        Return True
    End Function

    ''' <summary>
    ''' Copies the IDs and serial numbers the issuance gave the saved instruments, and their saved
    ''' details (with the food subcategories the printing reads), onto the distributed instruments
    ''' and the formula wizard's warehouse and local-inventory vouchers, in the order they were sent;
    ''' the inventory transactions of a formula return are added to that list when one is given.
    ''' </summary>
    Private Sub PopulateIDsAndSerialNumbers(ByVal IssuanceReturnObjects As List(Of FoodIssuanceReturnObject),
                                            ByVal IssuanceParams As List(Of Model.FoodIssuanceParameter),
                                            ByVal FormulaWarehouseFoodInstruments As List(Of FoodInstrument),
                                            ByVal LocalInventoryFoodInstruments As List(Of FoodInstrument),
                                            ByVal DistributedFoodInstruments As List(Of FoodInstrument),
                                            ByVal InventoryTransactionIDs As List(Of Integer))
        ' Returns without change when the save returned nothing or there are no distributed
        ' instruments to fill.
        If IssuanceReturnObjects Is Nothing OrElse DistributedFoodInstruments Is Nothing Then Return
        ' Each category's saved instruments are flattened across all return objects in order,
        ' skipping null objects and lists, and then copied by position onto the matching local
        ' list.
        CopyIDsAndSerialNumbers(IssuanceReturnObjects.Where(Function(_R) _R IsNot Nothing AndAlso _R.IssuedFoodInstruments IsNot Nothing).SelectMany(Function(_R) _R.IssuedFoodInstruments).ToList(), DistributedFoodInstruments)
        CopyIDsAndSerialNumbers(IssuanceReturnObjects.Where(Function(_R) _R IsNot Nothing AndAlso _R.IssuedFormulaWarehouseFoodInstruments IsNot Nothing).SelectMany(Function(_R) _R.IssuedFormulaWarehouseFoodInstruments).ToList(), FormulaWarehouseFoodInstruments)
        CopyIDsAndSerialNumbers(IssuanceReturnObjects.Where(Function(_R) _R IsNot Nothing AndAlso _R.IssuedLocalInventoryFoodInstruments IsNot Nothing).SelectMany(Function(_R) _R.IssuedLocalInventoryFoodInstruments).ToList(), LocalInventoryFoodInstruments)
    End Sub

    ''' <summary>
    ''' Copies by index up to the shorter list, so with a count mismatch the trailing instruments
    ''' keep their old values. A Nothing target list is skipped. Details are replaced by the saved
    ''' ones.
    ''' </summary>
    Private Shared Sub CopyIDsAndSerialNumbers(ByVal Saved As List(Of FoodInstrument), ByVal FoodInstruments As List(Of FoodInstrument))
        If FoodInstruments Is Nothing Then Return
        For Index As Integer = 0 To Math.Min(Saved.Count, FoodInstruments.Count) - 1
            FoodInstruments(Index).ID = Saved(Index).ID
            FoodInstruments(Index).SerialNumber = Saved(Index).SerialNumber
            FoodInstruments(Index).FoodInstrumentDetails = Saved(Index).FoodInstrumentDetails
        Next
    End Sub

    ''' <summary>
    ''' Shows the selected member's next certification due notice (communication type 11, template
    ''' 26) for printing; once it is printed it is logged as sent by mail.
    ''' </summary>
    Private Sub OnPrintNextCertificationDueNoticeCommand(ByVal param As Object)
        Dim CT As Model.CommunicationType = Model.CommunicationType.GetCommunicationTypeByID(11)
        Dim Templates As List(Of CommunicationTemplate) = CommunicationTemplate.GetCommunicationTemplatesByTemplateEnumID(26, CT.ID)
        Dim Template As CommunicationTemplate = Nothing
        ' Template manager 1 picks a template with neither a local agency nor a clinic. Manager 2
        ' picks one for the user's selected local agency with no clinic, and manager 3 picks one
        ' for the selected clinic. Any other value leaves Template as Nothing.
        Select Case CT.TemplateManagerID
            Case 1
                Template = Templates.Where(Function(_temp) (Not _temp.LocalAgencyID.HasValue) And (Not _temp.ClinicID.HasValue)).FirstOrDefault
            Case 2
                Template = Templates.Where(Function(_temp) _temp.LocalAgencyID = AppUser.SelectedLocalAgency.ID And (Not _temp.ClinicID.HasValue)).FirstOrDefault
            Case 3
                Template = Templates.Where(Function(_temp) _temp.ClinicID = AppUser.SelectedClinicLocation.ID).FirstOrDefault
        End Select
        ' The record is marked not sent; the sent record is added by
        ' OnNextCertificationDueNoticePrinted after printing.
        Dim Queue As New CommunicationQueue With {.IndividualID = m_SelectedIndividualID,
                                                  .FamilyID = m_Family.ID,
                                                  .CommunicationTypeID = CT.ID,
                                                  .TemplateEnumID = 26,
                                                  .ctCommunicationTemplateTypeID = Lookup.Lookup.Lookups.TemplateType.Clinic,
                                                  .ClinicID = AppUser.SelectedClinicLocation.ID,
                                                  .CommunicationSent = False}
        ' The merged XAML is kept in m_DocumentXAML for the printed handler and is also parsed
        ' into a FlowDocument. TryCast gives Nothing when the root element is not a FlowDocument.
        m_DocumentXAML = CommunicationModule.FamilyCommunicationMailMerge(Queue, Template, Nothing, Nothing, Nothing)
        Dim Reader As System.Xml.XmlReader = System.Xml.XmlReader.Create(New System.IO.StringReader(m_DocumentXAML))
        Dim Document As System.Windows.Documents.FlowDocument = TryCast(System.Windows.Markup.XamlReader.Load(Reader), System.Windows.Documents.FlowDocument)
        GetPrintPreviewTemplates = New PrintPreviewTemplate(Document)
        ' The queue record is written only when the preview raises NotificationPrinted, not when
        ' the preview merely opens.
        AddHandler GetPrintPreviewTemplates.NotificationPrinted, AddressOf OnNextCertificationDueNoticePrinted
        GetPrintPreviewTemplates.ShowPopup = True
    End Sub

#End Region

End Class
