Imports Tormevo.Clinic.ExtensionMethods
Imports Tormevo.Clinic.View
Imports Tormevo.Clinic.ViewModel.Events
Imports Tormevo.Core.Logging
Imports Tormevo.Core.Threads
Imports Tormevo.Framework.Extensions
Imports Tormevo.Framework.ViewModel
Imports Tormevo.Model
Imports Tormevo.ProxyService


Partial Public Class PrepareFamilyFoodInstruments : Inherits ViewModelBase


#Region " Members / Properties "

#End Region

#Region " Methods "

#Region " Methods - Process - Save Family Process "

    ''' <summary>
    ''' Completes delayed signatures for m_Family. With EBT enabled, status-1 FIs are issued
    ''' first, and then ordered FIs open the print and sign popup. With EBT disabled, status-1
    ''' FIs go straight to print and sign. Inventory and warehouse FIs are always kept in
    ''' separate lists.
    ''' </summary>
    Private Sub ProcessDelayedSignatures(ByVal DelayedSignatureFoodInstrumentParticipations As List(Of DelayedSignatureFoodInstrumentParticipation),
                                         ByVal DelayedSignatureParticipations As List(Of DelayedSignatureParticipation))
        ' Both lookups take the distinct FI IDs of the input. An ID returned by both ends up
        ' twice in sFoodInstrumentIDs, which the Contains checks below tolerate.
        Dim sWarehouseFoodInstrumentIDs As List(Of Integer) = FormulaInventoryFoodInstrument.FindFoodInstrumentIDListAssociatedToInventory((From _Item As DelayedSignatureFoodInstrumentParticipation In DelayedSignatureFoodInstrumentParticipations Select _Item.FoodInstrumentID).Distinct.ToList)
        Dim sWrehsFoodInstrumentIDs As List(Of Integer) = FormulaInventoryFoodInstrument.FindFoodInstrumentIDListAssociatedToCAPWarehouse((From _Item As DelayedSignatureFoodInstrumentParticipation In DelayedSignatureFoodInstrumentParticipations Select _Item.FoodInstrumentID).Distinct.ToList)
        Dim sFoodInstrumentIDs As New List(Of Integer)
        If sWarehouseFoodInstrumentIDs IsNot Nothing AndAlso sWarehouseFoodInstrumentIDs.Count <> 0 Then
            sFoodInstrumentIDs.AddRange(sWarehouseFoodInstrumentIDs)
        End If
        If sWrehsFoodInstrumentIDs IsNot Nothing AndAlso sWrehsFoodInstrumentIDs.Count <> 0 Then
            sFoodInstrumentIDs.AddRange(sWrehsFoodInstrumentIDs)
        End If

        ' Every Distinct over FoodInstrument below uses this comparer, so duplicates are
        ' judged by it and not by reference.
        Dim sEEC As New EntityEqualityComparer

        '   First we identify those delayed signatures that are of type EBT.
        '   We'll then go ahead and order EBT for these ones (to simplify, ALL of them).
        '   Delayed signatures that are only for reference (Created and not Order Created) are handled separately in the next step.
        If Model.Clinic.Current.IsEBTEnabled Then

            '   1.  EBT food (issuing or adjusting)

            Dim sEBTResponse As New FoodIssuanceReturnObject

            '   1.a.   Get the only necessary FIs to be sent to EBT.
            '       (there will only be ONE FI per ID here as the Linq above extracted all WarehouseFoodInstruemtns and CAPWarehouseFoodInstrumets)
            Dim sAllDelayedSignatureFoodInstrumentParticipations As List(Of DelayedSignatureFoodInstrumentParticipation) = DelayedSignatureFoodInstrumentParticipations.FindAll(Function(_Item As DelayedSignatureFoodInstrumentParticipation) _Item.FoodInstrument.ctFICreationStatusID = Model.Constants.CreationStatus.OrderCreated)
            ' When any inventory or warehouse IDs were found, only status-1 rows whose FI is
            ' among them are sent to EBT. When none were found, every status-1 row is sent.
            Dim sDistinctAllDelayedSignatureFoodInstrumentParticipations As List(Of DelayedSignatureFoodInstrumentParticipation) = Nothing
            If sAllDelayedSignatureFoodInstrumentParticipations IsNot Nothing AndAlso sAllDelayedSignatureFoodInstrumentParticipations.Count > 0 Then
                If sFoodInstrumentIDs IsNot Nothing AndAlso sFoodInstrumentIDs.Count <> 0 Then
                    ' Only include CAP/WrhsBatch FI's associated with this delayed signature batch
                    sDistinctAllDelayedSignatureFoodInstrumentParticipations = sAllDelayedSignatureFoodInstrumentParticipations.Where(Function(_Item As DelayedSignatureFoodInstrumentParticipation) sFoodInstrumentIDs.Contains(_Item.FoodInstrumentID)).ToList
                Else
                    sDistinctAllDelayedSignatureFoodInstrumentParticipations = sAllDelayedSignatureFoodInstrumentParticipations
                End If

                ' The filter may leave nothing. In that case no EBT call is made and
                ' sEBTResponse stays the default object created above.
                If Not (sDistinctAllDelayedSignatureFoodInstrumentParticipations Is Nothing OrElse sDistinctAllDelayedSignatureFoodInstrumentParticipations.Count = 0) Then
                    Dim sTupleListIndividualFoodInstrumentsToIssue As List(Of Tuple(Of Individual, List(Of FoodInstrument))) = Model.FoodIssuance.CreateFoodInstrumentsForEachFamilyAggregation(m_Family.LivingIndividuals, sDistinctAllDelayedSignatureFoodInstrumentParticipations)

                    Dim sKioskID As Integer
                    ' The kiosk ID is 1 when online; otherwise it is the disconnected server's
                    ' ID. The same Online flag, negated, is passed as the offline argument.
                    If DisconnectedParameters.Online Then
                        sKioskID = 1
                    Else
                        sKioskID = DisconnectedParameters.DisconnectedServerID
                    End If
                    sEBTResponse = FoodIssuance.IssueEBTBenefitsFirstCleaningUpAnyPreviousVoidErrorsForTheGivenFIs(sKioskID, m_Family.WicId, sTupleListIndividualFoodInstrumentsToIssue, Not DisconnectedParameters.Online, 0)

                    For Each sTupleListIndividualFoodInstrument As Tuple(Of Individual, List(Of FoodInstrument)) In sTupleListIndividualFoodInstrumentsToIssue
                        For Each sFoodInstrument As FoodInstrument In sTupleListIndividualFoodInstrument.Item2

                            Dim sFIToUpdate As FoodInstrument = sFoodInstrument  ' necessary to get around weird lambda restrictions
                            Dim sMatchingDList As List(Of DelayedSignatureFoodInstrumentParticipation) =
                                sDistinctAllDelayedSignatureFoodInstrumentParticipations.FindAll(Function(_DPtoFI) _DPtoFI.FoodInstrument.ID = sFIToUpdate.ID AndAlso
                                                                                                                  _DPtoFI.FoodInstrumentParticipation.ctFIParticipationTypeID = sFIToUpdate.ctFIParticipationTypeID)

                            For Each sDSFIPart As DelayedSignatureFoodInstrumentParticipation In sMatchingDList
                                ' Step 2 selects rows by ctFICreationStatusID = OrderCreated,
                                ' so this copy-back decides which rows are signed. Every
                                ' delayed-signature row sharing both the FI ID and the
                                ' participation type gets the issued status and serial number.
                                sDSFIPart.FoodInstrument.ctFICreationStatusID = sFIToUpdate.ctFICreationStatusID
                                sDSFIPart.FoodInstrument.SerialNumber = sFIToUpdate.SerialNumber
                            Next
                        Next
                    Next
                    ' The confirmation is posted only on successful communication; failures
                    ' are reported in step 3 or 4.
                    If (sEBTResponse.IsSuccessfullyCommunicated) Then
                        PostStatusMessage(StringTable.Food.FoodInstrument.InformationMessages.FoodBenefitsSent, StatusMessageTypeEnum.Informational)
                    End If
                End If
            End If

            '   2.  EBT and Paper delayed signatures
            '       (Delayed signatures that are only for reference (Created and not Order Created))

            '   2.a.   Get the only necessary FIs in order to generate the required DelayedSignatureParticipations for those delayed signatures already done (ordered).
            '       The logic requires us to generate a delayed signature participation
            '       for each "ordered" (EBT or P) delayed signature fi participation.
            Dim sDelayedSigFoodInstrPartcSent As List(Of DelayedSignatureFoodInstrumentParticipation) = DelayedSignatureFoodInstrumentParticipations.FindAll(Function(_DPtoFI) _DPtoFI.FoodInstrument.ctFICreationStatusID = Model.Constants.CreationStatus.OrderCreated)

            '   2.b.   Generate delayed signature participations. One for each Delayed Signature Food Instrument Participation.
            Dim sDelayedSigParticipationsSent As List(Of DelayedSignatureParticipation) = DelayedSignatureParticipation.CreateDelayedSignatureParticipations(sDelayedSigFoodInstrPartcSent)

            '   2.c.   Retrieve all FI ids to sign
            If Not (sDelayedSigFoodInstrPartcSent Is Nothing OrElse sDelayedSigFoodInstrPartcSent.Count = 0) Then

                ' A FI shared by several ordered rows is signed once.
                Dim sTmpFoodInstruments As List(Of FoodInstrument) = (From _DPtoFI As DelayedSignatureFoodInstrumentParticipation In sDelayedSigFoodInstrPartcSent Select _DPtoFI.FoodInstrument).Distinct(sEEC).ToList

                Dim sFoodInstrumentsToSign As List(Of FoodInstrument) = sTmpFoodInstruments
                Dim sDistinctWarehouseDelayedSignatureFoodInstrumentParticipations As List(Of FoodInstrument) = Nothing
                Dim sDistinctCAPWarehouseDelayedSignatureFoodInstrumentParticipations As List(Of FoodInstrument) = Nothing

                If sFoodInstrumentIDs IsNot Nothing AndAlso sFoodInstrumentIDs.Count <> 0 Then
                    ' FIs tied to formula inventory or CAP warehouse are removed from the
                    ' signing list and passed in their own lists below, so no FI appears in
                    ' both.
                    sFoodInstrumentsToSign = sTmpFoodInstruments.FindAll(Function(_FI As FoodInstrument) Not sFoodInstrumentIDs.Contains(_FI.ID))

                    '   2.d.   Retrieve warehouse food
                    If sWarehouseFoodInstrumentIDs IsNot Nothing AndAlso sWarehouseFoodInstrumentIDs.Count <> 0 Then
                        ' These rows are the same objects updated in step 1, so the
                        ' OrderCreated test sees the status copied back from the issued FIs,
                        ' not the status they had when first selected.
                        sDistinctWarehouseDelayedSignatureFoodInstrumentParticipations = sAllDelayedSignatureFoodInstrumentParticipations.Where(Function(_DPtoFI As DelayedSignatureFoodInstrumentParticipation) _DPtoFI.FoodInstrument.ctFICreationStatusID = Model.Constants.CreationStatus.OrderCreated AndAlso sWarehouseFoodInstrumentIDs.Contains(_DPtoFI.FoodInstrument.ID)).Select(Function(_DPtoFI As DelayedSignatureFoodInstrumentParticipation) _DPtoFI.FoodInstrument).Distinct(sEEC).ToList
                    End If

                    '   2.e.   Retrieve CAP warehouse food
                    If sWrehsFoodInstrumentIDs IsNot Nothing AndAlso sWrehsFoodInstrumentIDs.Count <> 0 Then
                        sDistinctCAPWarehouseDelayedSignatureFoodInstrumentParticipations = sAllDelayedSignatureFoodInstrumentParticipations.Where(Function(_DPtoFI As DelayedSignatureFoodInstrumentParticipation) _DPtoFI.FoodInstrument.ctFICreationStatusID = Model.Constants.CreationStatus.OrderCreated AndAlso sWrehsFoodInstrumentIDs.Contains(_DPtoFI.FoodInstrument.ID)).Select(Function(_DPtoFI As DelayedSignatureFoodInstrumentParticipation) _DPtoFI.FoodInstrument).Distinct(sEEC).ToList
                    End If
                End If

                '   Now we process the result. We do it in here to encapsulate the process and simplify.

                If Not sEBTResponse.IsUnrecoverableFailure Then
                    '   3.  If we don't have any unrecoverable failure, then sign the ones communicated already (paper and sent EBT).
                    PrintandSignVM = New PrintandSign(sEBTResponse.GetEBTErrorCode,
                                                      m_Family,
                                                      m_Family.ID,
                                                      sDelayedSigParticipationsSent,
                                                      Nothing,
                                                      sFoodInstrumentsToSign,
                                                      sDistinctWarehouseDelayedSignatureFoodInstrumentParticipations,
                                                      sDistinctCAPWarehouseDelayedSignatureFoodInstrumentParticipations
                           )
                    '       3.a.   Arranage the Failed EBT food to be re-issued.
                    AddHandler m_PrintandSign.RetryEBTClicked, New PrintandSign.RetryEBTClickedEventHandler(AddressOf EBTFoodIssuanceRetry)


                    ' The handlers are attached before ShowPopup is set, so a save or retry
                    ' from the popup is handled.
                    AddHandler m_PrintandSign.SaveButtonPressed, AddressOf Me.SignatureSaved
                    m_PrintandSign.ShowPopup = True
                Else
                    '   3'. We do have unrecoverable failures
                    '       We don't allow more paper to be printed as there are open EBT Benefits. The process, therefore is blocked.
                    '       3.a.  Print already given food
                    '               Nothing to do here, as the successful deliveries should have been printed already!!
                    '       3.b.  Process unrecoverable errors

                    '   3.b.1. Show the posible Already-Issued EBT errors. (this is a User Error).
                    Dim sVoidedCount As Integer = sEBTResponse.GetAutomaticallyVoidedFoodInstrumentCount
                    ' The second format argument is fixed at 0.
                    If sVoidedCount > 0 Then
                        PostStatusMessage(String.Format(StringTable.Food.FoodInstrument.InformationMessages.EBTFoodBenefitsVoidedConfirmation, sVoidedCount, 0))
                    End If
                    '   3.b.2  Show the EBT errors one by one
                    Me.ShowEBTResponses(Of EBTAdjustBenefitsRequest)(sEBTResponse.EBTResponses, AddressOf EBTFoodIssuanceRetry)

                End If

            Else
                '   4.b.  We have an unrecoverable failure, show error.
                If sEBTResponse.IsUnrecoverableFailure Then
                    '   4.b.1. Show the posible Already-Issued EBT errors. (this is a User Error).
                    Dim sVoidedCount As Integer = sEBTResponse.GetAutomaticallyVoidedFoodInstrumentCount
                    If sVoidedCount > 0 Then
                        PostStatusMessage(String.Format(StringTable.Food.FoodInstrument.InformationMessages.EBTFoodBenefitsVoidedConfirmation, sVoidedCount, 0))
                    End If
                    '       4.b.2  Show the EBT errors one by one
                    Me.ShowEBTResponses(Of EBTAdjustBenefitsRequest)(sEBTResponse.EBTResponses, AddressOf EBTFoodIssuanceRetry)
                ElseIf Not (sEBTResponse.IsSuccessfullyCommunicated) Then
                    '   4.b.3  As there are no locally generated events for Reissue EBT to be captured, we will show the Retry Error popup (aka "Network communication was not good enough")
                    PrintandSignVM = New PrintandSign(sEBTResponse.GetEBTErrorCode, m_Family, m_Family.ID, Nothing, Nothing, Nothing, Nothing, Nothing)

                    ' Reached only when no delayed signature is in OrderCreated status and the
                    ' EBT call did not communicate. The popup gets only the error code, so
                    ' staff can retry. When communication succeeded and nothing is ordered, no
                    ' popup opens.
                    AddHandler m_PrintandSign.RetryEBTClicked, New PrintandSign.RetryEBTClickedEventHandler(AddressOf EBTFoodIssuanceRetry)

                    AddHandler m_PrintandSign.SaveButtonPressed, AddressOf Me.SignatureSaved

                    m_PrintandSign.ShowPopup = True
                End If

            End If

        Else

            '   In case of being disabled, we continue to perform the modification
            Dim sFoodInstrumentsToPrint As List(Of FoodInstrument) = (From _Item As DelayedSignatureFoodInstrumentParticipation In DelayedSignatureFoodInstrumentParticipations Where _Item.FoodInstrument.ctFICreationStatusID = Model.Constants.CreationStatus.OrderCreated Select _Item.FoodInstrument).Distinct(sEEC).ToList

            ' Without any status-1 FI, no popup opens and the method ends.
            If (sFoodInstrumentsToPrint IsNot Nothing AndAlso
             sFoodInstrumentsToPrint.Count > 0) Then
                ' Only include CAP/WrhsBatch FI's associated with this delayed signature batch
                Dim sWarehouseDelayedSignatureFoodInstrumentParticipations As List(Of FoodInstrument) = Nothing
                Dim sCapWarehouseDelayedSignatureFoodInstrumentParticipations As List(Of FoodInstrument) = Nothing

                ' This starting value is replaced below once the inventory and warehouse FIs
                ' are excluded.
                Dim sAllDelayedSignatureFoodInstrumentParticipations As List(Of FoodInstrument) = sFoodInstrumentsToPrint

                If sWarehouseFoodInstrumentIDs IsNot Nothing AndAlso
                   sWarehouseFoodInstrumentIDs.Count <> 0 Then
                    sWarehouseDelayedSignatureFoodInstrumentParticipations = sFoodInstrumentsToPrint.FindAll(Function(_FI As FoodInstrument) sWarehouseFoodInstrumentIDs.Contains(_FI.ID))
                End If

                If sWrehsFoodInstrumentIDs IsNot Nothing AndAlso
                   sWrehsFoodInstrumentIDs.Count <> 0 Then
                    sCapWarehouseDelayedSignatureFoodInstrumentParticipations = sFoodInstrumentsToPrint.FindAll(Function(_FI As FoodInstrument) sWrehsFoodInstrumentIDs.Contains(_FI.ID))
                End If

                ' sFoodInstrumentIDs is created above and is never Nothing. When it is empty,
                ' every FI stays in the list.
                sAllDelayedSignatureFoodInstrumentParticipations = sFoodInstrumentsToPrint.FindAll(Function(_FI As FoodInstrument) Not sFoodInstrumentIDs.Contains(_FI.ID))

                ' Built from the full input list, not from the filtered FIs above.
                Dim sSIDelayedSignatureFoodInstrumentParticipations As List(Of DelayedSignatureFoodInstrumentParticipation) = DelayedSignatureParticipation.CreateDelayedSignatureParticipationToFIs(DelayedSignatureFoodInstrumentParticipations)

                ' Unlike the enabled branch, which regenerates participations in step 2.b, the
                ' DelayedSignatureParticipations passed in are used as they are.
                PrintandSignVM = New PrintandSign(sAllDelayedSignatureFoodInstrumentParticipations, DelayedSignatureParticipations, sWarehouseDelayedSignatureFoodInstrumentParticipations, sCapWarehouseDelayedSignatureFoodInstrumentParticipations, sSIDelayedSignatureFoodInstrumentParticipations)

                ' Handle view raised events
                AddHandler m_PrintandSign.SaveButtonPressed, AddressOf Me.SignatureSaved

                ' Show print and sign
                m_PrintandSign.ShowPopup = True

            End If
        End If
    End Sub

#End Region

#End Region

End Class
