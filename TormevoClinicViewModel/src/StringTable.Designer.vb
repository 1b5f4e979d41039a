Option Strict On
Option Explicit On

Partial Public Class StringTable
    Partial Public Class Food
        Partial Public Class FoodInstrument
            Partial Public Class ValidationErrorMessages
                Public Shared ReadOnly Property EndingBookletNumberZero() As String
                    Get
                        Return "Ending Booklet Number must be greater than Zero."
                    End Get
                End Property

                Public Shared ReadOnly Property BookletNumberZeroEmpty() As String
                    Get
                        Return "Booklet Number must be empty or greater than Zero."
                    End Get
                End Property

                Public Shared ReadOnly Property EmptyPrintedDate() As String
                    Get
                        Return "Please provide a Printed Date."
                    End Get
                End Property

                Public Shared ReadOnly Property StandardFoodPackageCountZero() As String
                    Get
                        Return "The Standard Food Package Count should be greater than Zero."
                    End Get
                End Property

                Public Shared ReadOnly Property ManualTemplateCountZero() As String
                    Get
                        Return "The Manual Template Count should be greater than Zero."
                    End Get
                End Property
                Public Shared ReadOnly Property SelectStandardFoodPackageType() As String
                    Get
                        Return "Please select a Standard Food package type."
                    End Get
                End Property

                Public Shared ReadOnly Property SelectManualTemplateType() As String
                    Get
                        Return "Please select a Manual Template Type."
                    End Get
                End Property

                Public Shared ReadOnly Property QuantityGreaterthanZero() As String
                    Get
                        Return "Please enter Quantity greater than Zero."
                    End Get
                End Property

                Public Shared ReadOnly Property MaxQuantityAllowed() As String
                    Get
                        Return "The maximum Quantity allowed is {0}."
                    End Get
                End Property

                Public Shared ReadOnly Property SelectFoodCategory() As String
                    Get
                        Return "Please select food Category."
                    End Get
                End Property

                Public Shared ReadOnly Property SelectFoodSubCategory() As String
                    Get
                        Return "Please select food subcategory."
                    End Get
                End Property

                Public Shared ReadOnly Property SelectFoodInstrument() As String
                    Get
                        Return "No Food Instrument(s) was selected."
                    End Get
                End Property

                Public Shared ReadOnly Property NoFoodPrescription() As String
                    Get
                        Return "Food prescription doesn't exist for at least one individual. Please create."
                    End Get
                End Property

                Public Shared ReadOnly Property SignatureRequired() As String
                    Get
                        Return "Please Sign the Signaturepad before saving."
                    End Get
                End Property

                Public Shared ReadOnly Property SelectFoodCategorytoReplace() As String
                    Get
                        Return "Please select food Category to Replace."
                    End Get
                End Property

                Public Shared ReadOnly Property SelectFoodCategorytoReturn() As String
                    Get
                        Return "Please select food subcategory to return. If you are not attempting to change formula and are only issuing an increased amount, select the same formula to return and replace."
                    End Get
                End Property

                Public Shared ReadOnly Property SelectFoodSubCategorytoReplace() As String
                    Get
                        Return "Please select food subcategory to Replace."
                    End Get
                End Property

                Public Shared ReadOnly Property InvalidFormulaQuantity() As String
                    Get
                        Return "Cans requested must be less than or equal to available cans."
                    End Get
                End Property

                Public Shared ReadOnly Property SelectedFoodInstruments() As String
                    Get
                        Return "Please select Food Instruments to Replace"
                    End Get
                End Property

                Public Shared ReadOnly Property RequestedQuantityGreaterThanOnHand() As String
                    Get
                        Return "{0}: Requested quantity cannot be greater than quantity on hand."
                    End Get
                End Property

                Public Shared ReadOnly Property RequestedQuantityGreaterThanPrescribed() As String
                    Get
                        Return "{0}-{1}: Requested quantity cannot be greater than prescribed."
                    End Get
                End Property

                Public Shared ReadOnly Property MaxFoodCategoryQuantityAllowed() As String
                    Get
                        Return "Quantity cannot be greater than 9999.99."
                    End Get
                End Property

                Public Shared ReadOnly Property MedicalDocQtylessThanMaxQuantity() As String
                    Get
                        Return "Medical Documentation Quantity cannot be less than Maximum Quantity"
                    End Get
                End Property

                Public Shared ReadOnly Property NoIndividualtoMatchFoodInstrument() As String
                    Get
                        Return "No individual to match foodinstrument."
                    End Get
                End Property

                Public Shared ReadOnly Property ReplacedCansCannotExceedIssuedCans() As String
                    Get
                        Return "Replaced Cans cannot exceed Issued Cans."
                    End Get
                End Property

                Public Shared ReadOnly Property ReturnedCansCannotExceedIssuedCans() As String
                    Get
                        Return "Returned Cans cannot exceed Issued Cans."
                    End Get
                End Property

                Public Shared ReadOnly Property InHandCansCannotExceedPurchasedCans() As String
                    Get
                        Return "Quantity in Hand being physically returned cannot exceed the number purchased ( # issued - # still left in the EBT account)."
                    End Get
                End Property

                Public Shared ReadOnly Property ReplaceFoodSubcategorycannotbethesameastheIssued() As String
                    Get
                        Return "Exchanging the same quantity of the same Formula is not allowed."
                    End Get
                End Property

                Public Shared ReadOnly Property MultipleFIReplacement() As String
                    Get
                        Return "Only one food instrument can be replaced at a time."
                    End Get
                End Property

                Public Shared ReadOnly Property FINotOverriden() As String
                    Get
                        Return "Selected Food Instrument(s) cannot be overridden."
                    End Get
                End Property
                Public Shared ReadOnly Property FewFISCannotBeOverriden() As String
                    Get
                        Return "{0} Food Instrument(s) cannot be overridden, because they are in the wrong status."
                    End Get
                End Property

                Public Shared ReadOnly Property MaxQuantityAllowedForCVV() As String
                    Get
                        Return "The maximum Quantity allowed for Fruit and Vegetables Cash Value is {0}."
                    End Get
                End Property

                Public Shared ReadOnly Property VendorMustBeSameForPaymentOverride() As String
                    Get
                        Return "When performing a payment override, all the selected food instruments must be for the same vendor."
                    End Get
                End Property

                Public Shared ReadOnly Property NoManualFIMatched() As String
                    Get
                        Return "No participants have been matched to manual food instruments."
                    End Get
                End Property

                Public Shared ReadOnly Property NoFoodInstrumentsToPrintTitle() As String
                    Get
                        Return "No Food Instruments To Print"
                    End Get
                End Property

                Public Shared ReadOnly Property NoFoodInstrumentsToPrint() As String
                    Get
                        Return "There are no food instrument(s) with food quantities for issuance.  No food instrument(s) will be printed."
                    End Get
                End Property

                Public Shared ReadOnly Property NoEBTTransactionsToPrintTitle() As String
                    Get
                        Return "No Benefits To Issue"
                    End Get
                End Property

                Public Shared ReadOnly Property NoEBTTransactionsToPrint() As String
                    Get
                        Return "There are no benefits(s) with food quantities for issuance.  No benefit(s) will be issued."
                    End Get
                End Property

                Public Shared ReadOnly Property QuantityOfEBTToExchangeCannotExceedIssuedCans() As String
                    Get
                        Return "Quantity from EBT Account cannot exceed Issued Cans."
                    End Get
                End Property

            End Class

            Partial Public Class PromptMessages
                Public Shared ReadOnly Property DeleteFoodItem() As String
                    Get
                        Return "Do you want to remove this food item?"
                    End Get
                End Property

                Public Shared ReadOnly Property FoodCatandSubcatRequired() As String
                    Get
                        Return "Category and Subcategory must be selected."
                    End Get
                End Property

                Public Shared ReadOnly Property FoodPackageRemoveMessage() As String
                    Get
                        Return "The selected Food Package will be removed."
                    End Get
                End Property

                Public Shared ReadOnly Property FoodInstrumentDetailRemoveMessage() As String
                    Get
                        Return "The selected Food Instrument Detail will be removed."
                    End Get
                End Property

                Public Shared ReadOnly Property CancelMessage() As String
                    Get
                        Return "All the changes will be lost. Do you want to continue?"
                    End Get
                End Property

                Public Shared ReadOnly Property SelectFItoPrint() As String
                    Get
                        Return "Please Select a Food Instrument to Print."
                    End Get
                End Property

                Public Shared ReadOnly Property NoResultsMessage() As String
                    Get
                        Return "No results found."
                    End Get
                End Property

                Public Shared ReadOnly Property EmptyPackageInfo() As String
                    Get
                        Return "Please Select a Package/Template Type and Provide Package Count."
                    End Get
                End Property

                Public Shared ReadOnly Property IsExactMessage() As String
                    Get
                        Return "If enabled, the associated value must be an exact match."
                    End Get
                End Property

                Public Shared ReadOnly Property RemovePackage() As String
                    Get
                        Return "Remove Package."
                    End Get
                End Property

                Public Shared ReadOnly Property RemoveFoodSubCategory() As String
                    Get
                        Return "Remove Food Subcategory"
                    End Get
                End Property

                Public Shared ReadOnly Property PrintedCheckListNote() As String
                    Get
                        Return "Have the family confirm receipt by signing electronically for checks {0}{1} To sign later click the Sign Later button."
                    End Get
                End Property

                Public Shared ReadOnly Property PrintedFMCheckListNote() As String
                    Get
                        Return "Have the family confirm receipt by signing electronically for checks {0}. To sign later click the Sign Later button."
                    End Get
                End Property

                Public Shared ReadOnly Property FarmersMarketEBTNote() As String
                    Get
                        Return "Have the family confirm receipt by signing electronically. To sign later click the Sign Later button."
                    End Get
                End Property

                Public Shared ReadOnly Property FoodInstrumentPrintandSignTitle() As String
                    Get
                        Return "Print WIC Food Instruments and Sign"
                    End Get
                End Property

                Public Shared ReadOnly Property FoodInstrumentstoVoidandPrintTitle() As String
                    Get
                        Return "WIC Food Instruments to Void and Reprint"
                    End Get
                End Property

                Public Shared ReadOnly Property IncorrectStartDate() As String
                    Get
                        Return "From Date is a required field."
                    End Get
                End Property

                Public Shared ReadOnly Property IncorrectEndDate() As String
                    Get
                        Return "To Date is a required field."
                    End Get
                End Property

                Public Shared ReadOnly Property EndDateLessThanStartDate() As String
                    Get
                        Return "To Date must be greater than From Date."
                    End Get
                End Property

                Public Shared ReadOnly Property StartDateGreaterThanENdDate() As String
                    Get
                        Return "From Date must be less than To Date."
                    End Get
                End Property

                Public Shared ReadOnly Property FoodInstrumentGenerationCancelMessage() As String
                    Get
                        Return "Food instrument generation has been cancelled."
                    End Get
                End Property

                Public Shared ReadOnly Property FoodInstrumentPrintSuccess() As String
                    Get
                        Return "   Do you want to go back to Vendor Folder Screen?"
                    End Get
                End Property

                Public Shared ReadOnly Property PromptMessageOnCancel() As String
                    Get
                        Return " Are you sure you want to Cancel?"
                    End Get
                End Property

                Public Shared ReadOnly Property ExitReprintScreen() As String
                    Get
                        Return " Are you sure you want to EXIT from Reprint Screen?"
                    End Get
                End Property

                Public Shared ReadOnly Property ConfirmDeleteFullyBreastFedParticipations() As String
                    Get
                        Return " {0} has been participated as fully breastfed. Do you want to delete the participations?"
                    End Get
                End Property

                Public Shared ReadOnly Property ReplaceCurrentMonthFI() As String
                    Get
                        Return "Are you sure you want to replace existing FI Details with new FI Details"
                    End Get
                End Property

                Public Shared ReadOnly Property FormulaWizardConfirmation() As String
                    Get
                        Return "Are you sure you want to save formula wizard changes?"
                    End Get
                End Property

                Public Shared ReadOnly Property ConfirmCancelWithoutPrinting() As String
                    Get
                        Return "Are you sure you want to quit without printing?"
                    End Get
                End Property

                Public Shared ReadOnly Property VoidConfirmation() As String
                    Get
                        Return "Are you sure you want to void selected food instruments?"
                    End Get
                End Property

                Public Shared ReadOnly Property VerifyManualTemplateSetup() As String
                    Get
                        Return "There are no food instruments to be printed. Please verify manual template setup"
                    End Get
                End Property

                Public Shared ReadOnly Property ConfirmMFIRegisterPrint() As String
                    Get
                        Return "Have you printed the manual food instrument register?"
                    End Get
                End Property

                Public Shared ReadOnly Property ConfirmManualFIConflict() As String
                    Get
                        Return "There is a conflict with the food package prescribed and the participant’s category. Would you like to proceed with matching the Manual Food Instrument to the participant?"
                    End Get
                End Property

            End Class

            Partial Public Class InformationMessages

                Public Shared ReadOnly Property FoodInstrumentForcePayIssuance() As String
                    Get
                        Return "ForcePay Food Instrument was issued successfully."
                    End Get
                End Property

                Public Shared ReadOnly Property FoodInstrumentIssuanceSuccess() As String
                    Get
                        Return "Food Instrument was issued successfully."
                    End Get
                End Property

                Public Shared ReadOnly Property FoodInstrumentIssuanceDelayed() As String
                    Get
                        Return "You have chosen to delay the collection of a signature. The food instruments are not yet valid."
                    End Get
                End Property

                Public Shared ReadOnly Property FoodInstrumentIssuanceFail() As String
                    Get
                        Return "Error occurred attempting to issue Food Instrument."
                    End Get
                End Property

                Public Shared ReadOnly Property PendingFISearchResults() As String
                    Get
                        Return "{0} search results."
                    End Get
                End Property

                Public Shared ReadOnly Property Printconfirmation() As String
                    Get
                        Return "The Food Instruments have been sent to print. If you have a printing problem, please use the Reprint button."
                    End Get
                End Property

                Public Shared ReadOnly Property PrintConfirmationQuestion() As String
                    Get
                        Return "Did the food instruments print successfully?"
                    End Get
                End Property

                Public Shared ReadOnly Property FoodDetailsSaveConfirmation() As String
                    Get
                        Return "Serial Number: {0} food details were saved successfully."
                    End Get
                End Property

                Public Shared ReadOnly Property FoodInstrumentsVoidedConfirmation() As String
                    Get
                        Return "{0} Food Instrument(s) Voided."
                    End Get
                End Property

                Public Shared ReadOnly Property EBTFoodBenefitsVoidedConfirmation() As String
                    Get
                        Return "{0} total Food Instrument(s) voided and {1} of those were EBT Food Benefit(s)."
                    End Get
                End Property

                Public Shared ReadOnly Property NoResultFound() As String
                    Get
                        Return "No Results Found"
                    End Get
                End Property

                Public Shared ReadOnly Property VoidPendingFoodInstrumentsConfirmation() As String
                    Get
                        Return "The Food Instruments {0} which were in the process of printing must be voided. Do you want to continue?"
                    End Get
                End Property

                Public Shared ReadOnly Property SerialNumberShouldbegreaterthan0() As String
                    Get
                        Return "Serial Number should be greater than Zero."
                    End Get
                End Property

                Public Shared ReadOnly Property CheckAddedSucessfully() As String
                    Get
                        Return "Returned Check was added successfully."
                    End Get
                End Property

                Public Shared ReadOnly Property CheckWithSameserialNumberAdded() As String
                    Get
                        Return "Check with the Serial Number {0} already added."
                    End Get
                End Property

                Public Shared ReadOnly Property CheckNotFound() As String
                    Get
                        Return "Check With Serial Number {0} not found."
                    End Get
                End Property

                Public Shared ReadOnly Property CheckNotIssuedforCurrentMonth() As String
                    Get
                        Return "Check With Serial Number {0} not Issued for current month and cannot be returned."
                    End Get
                End Property

                Public Shared ReadOnly Property CheckSucessfullyRemoved() As String
                    Get
                        Return "Check with Serial Number {0} was removed successfully."
                    End Get
                End Property

                Public Shared ReadOnly Property CheckNotIssuedtothisFamily() As String
                    Get
                        Return "Check with Serial Number {0} not issued to this family."
                    End Get
                End Property

                Public Shared ReadOnly Property FoodInstrumentdoesnotcontainParticipationsforthisMoth() As String
                    Get
                        Return "No Participations assigned to the Food Instrument for this month."
                    End Get
                End Property

                Public Shared ReadOnly Property CheckdoesnotContainSelectedFormula() As String
                    Get
                        Return "Check does not contain Selected Formula"
                    End Get
                End Property

                Public Shared ReadOnly Property OnlyPaperChecksAllowed() As String
                    Get
                        Return "Only paper check Food Instruments can be returned using this section of the screen."
                    End Get
                End Property

                Public Shared ReadOnly Property NoProductAvailablewiththeselectedFoodsubcategory() As String
                    Get
                        Return "No Product available for the selected Food Subcategory."
                    End Get
                End Property

                Public Shared ReadOnly Property CannotReturnVoidedCheck() As String
                    Get
                        Return "Voided Check cannot be returned."
                    End Get
                End Property

                Public Shared ReadOnly Property CannotReturnRedeemedCheck() As String
                    Get
                        Return "Redeemed Check cannot be returned."
                    End Get
                End Property

                Public Shared ReadOnly Property FormulaRequestSuccess() As String
                    Get
                        Return "Formula Request Success."
                    End Get
                End Property

                Public Shared ReadOnly Property FormulaRequestFail() As String
                    Get
                        Return "Formula Request Failed."
                    End Get
                End Property

                Public Shared ReadOnly Property MatchedFISucessfulMessage() As String
                    Get
                        Return "Matched Food Instruments were saved successfully."
                    End Get
                End Property

                Public Shared ReadOnly Property SignatureSavedSucessfully() As String
                    Get
                        Return "Signature was saved successfully."
                    End Get
                End Property

                Public Shared ReadOnly Property FoodInstrumentsPrinting() As String
                    Get
                        Return "Food Instruments were sent to printer successfully."
                    End Get
                End Property

                Public Shared ReadOnly Property FoodBenefitsSent() As String
                    Get
                        Return "EBT Benefits were sent successfully."
                    End Get
                End Property

                Public Shared ReadOnly Property LocalInventoryQuantityOnHandMessage() As String
                    Get
                        Return "Do you want to issue from Local Inventory?"
                    End Get
                End Property

                Public Shared ReadOnly Property LocalInventoryQuantityNotOnHandMessage() As String
                    Get
                        Return "Local Inventory doesn't have enough stock. Do you want to request a transfer from another Local Agency/Clinic?"
                    End Get
                End Property

                Public Shared ReadOnly Property FIStatus() As String
                    Get
                        Return "Selected Food Instrument(s) cannot be replaced."
                    End Get
                End Property

                Public Shared ReadOnly Property FICurrentMonth() As String
                    Get
                        Return "Selected Food Instrument(s) must belong to current month."
                    End Get
                End Property

                Public Shared ReadOnly Property FIFamily() As String
                    Get
                        Return "Selected Food Instrument(s) must belong to same family."
                    End Get
                End Property

                Public Shared ReadOnly Property FoodInstrumentsPrintTitle() As String
                    Get
                        Return "Print Food Instruments and Sign"
                    End Get
                End Property

                Public Shared ReadOnly Property ReplaceCurrentMonthFISuccess() As String
                    Get
                        Return "Replace current month food instrument is successful."
                    End Get
                End Property

                Public Shared ReadOnly Property ReplaceCurrentMonthFIFail() As String
                    Get
                        Return "Replace current month food instrument failed"
                    End Get
                End Property

                Public Shared ReadOnly Property ReplaceCurrentMonthBenefitsNotAllowedWithOutRx() As String
                    Get
                        Return "'The Replace Current Month Benefits screen can only be used to modify benefits if a new prescription has been established. If you are attempting to correct a prescription mistake done today, you may void the benefits and reissue them using the normal process."
                    End Get
                End Property

                Public Shared ReadOnly Property NoBenefitsToReplaceBenefits() As String
                    Get
                        Return "Family does not have benefit balance to replace benefits."
                    End Get
                End Property

                Public Shared ReadOnly Property NoFoodInstrumentSelectedtoReplace() As String
                    Get
                        Return "No Food Instrument selected to be replaced. Please navigate to the Food Instruments list and use the replace button."
                    End Get
                End Property

                Public Shared ReadOnly Property InventoryOperationFailed() As String
                    Get
                        Return "Inventory operation failed. Reason: {0}"
                    End Get
                End Property

                Public Shared ReadOnly Property InfantFormulaRequestWICTaskDescription() As String
                    Get
                        Return "Formula Request from clinic ID:{0}, Formula:{1}, Quantity:{2}"
                    End Get
                End Property

                Public Shared ReadOnly Property FoodInstrumentsExpiredAndCannotbeReplaced() As String
                    Get
                        Return "These Food Instruments have expired and cannot be Replaced."
                    End Get
                End Property

                Public Shared ReadOnly Property NullParticipantID() As String
                    Get
                        Return "The search could not be performed because the Participant ID was not entered."
                    End Get
                End Property

                Public Shared ReadOnly Property ParticipantSuccessfullLookup() As String
                    Get
                        Return "Participant ID: {0}, Successful Lookup."
                    End Get
                End Property

                Public Shared ReadOnly Property ParticipantUnSuccessfullLookup() As String
                    Get
                        Return "Participant ID: {0}, Unsuccessful Lookup."
                    End Get
                End Property

                Public Shared ReadOnly Property ParticipantIsnotCertified() As String
                    Get
                        Return "Participant ({0}), is not Certified. Please certify the Participant to proceed."
                    End Get
                End Property

                Public Shared ReadOnly Property NoPrescriptionAvailable() As String
                    Get
                        Return "Participant ({0}), does not have any food prescribed. Prescribe food to the participant and proceed."
                    End Get
                End Property

                Public Shared ReadOnly Property EBTBenefitsWillBeIssuedWhenClinicIsConnected() As String
                    Get
                        Return "Selected clinic is disconnected, Benefits will be communicated after clinic is connected."
                    End Get
                End Property

                Public Shared ReadOnly Property ConcurrentOperationDetectedWhileMatchingPendingManualFI() As String
                    Get
                        Return "Another user has already issued the selected manual food instruments.\nThe save operation was aborted and this screen will be refreshed."
                    End Get
                End Property

                Public Shared ReadOnly Property ConcurrentOperationDetectedWhileSavingPendingManualFI() As String
                    Get
                        Return "Selected manual food instrument details are updated by another user after it is retrieved.\nThe save operation was aborted and this screen will be refreshed."
                    End Get
                End Property

                Public Shared ReadOnly Property LocalAgencyOrClinicsRequiresWarehouseSetup() As String
                    Get
                        Return "The following local agency or clinics requires warehouse setup: {0}."
                    End Get
                End Property

                Public Shared ReadOnly Property ReplacementNotAllowedForForcePayFI() As String
                    Get
                        Return "Selected food instrument is a force pay food instrument and is not available for replacement."
                    End Get
                End Property

                Public Shared ReadOnly Property DyadLinkToolTip() As String
                    Get
                        Return "The following dyad linked participant(s) will be recorded as participating based on this issuance: {0}"
                    End Get
                End Property

            End Class

        End Class

        Public Class FarmersMarket
            Partial Public Class FoodInstrument
                Partial Public Class PromptMessages

                    Public Shared ReadOnly Property FMFoodInstrumentPrintandSignTitle() As String
                        Get
                            Return "Print Farmers Market Food Instruments and Sign"
                        End Get
                    End Property

                    Public Shared ReadOnly Property FMFoodInstrumentstoVoidandPrintTitle() As String
                        Get
                            Return "Farmers Market Food Instruments to Void and Reprint"
                        End Get
                    End Property

                    Public Shared ReadOnly Property FMFoodInstrumentsIssueBooklets() As String
                        Get
                            Return "Issue Farmers Market Booklets"
                        End Get
                    End Property

                    Public Shared ReadOnly Property RedemptionPeriodDeleteConfirmation() As String
                        Get
                            Return "Do you want to delete this Redemption Period?"
                        End Get
                    End Property

                End Class
                Partial Public Class ValidationErrorMessages

                    Public Shared ReadOnly Property InValidMaximumBenefit() As String
                        Get
                            Return "Maximum benefit should be multiple of check denomination and should be less than maximum quantity allowed."
                        End Get
                    End Property

                    Public Shared ReadOnly Property NoFarmersMarketSeason() As String
                        Get
                            Return "Farmers market season has not started."
                        End Get
                    End Property

                    Public Shared ReadOnly Property NoParticipantsForFarmersMarketBenefits() As String
                        Get
                            Return "No eligible participants to receive farmers market benefits."
                        End Get
                    End Property

                    Public Shared ReadOnly Property NoFoodInstrumentVoidable() As String
                        Get
                            Return "Selected Food instrument(s) cannot be voided."
                        End Get
                    End Property

                    Public Shared ReadOnly Property SingleFoodInstrumentNotVoidable() As String
                        Get
                            Return "Food instrument not Voidable."
                        End Get
                    End Property

                    Public Shared ReadOnly Property SelectReason() As String
                        Get
                            Return "Please Select a Reason."
                        End Get
                    End Property

                    Public Shared ReadOnly Property NoFMFoodInstrumentSelectedtoOverride() As String
                        Get
                            Return "Please Select a Farmers FoodInstrument to Override"
                        End Get
                    End Property

                    Public Shared ReadOnly Property FoodInstrumentVoidNotAllowed() As String
                        Get
                            Return "Selected food instrument(s) cannot be voided for one of the following reasons: The food instrument is {0}."
                        End Get
                    End Property

                    Public Shared ReadOnly Property ActionNotAllowed() As String
                        Get
                            Return "This action is not allowed, but can be performed through the Food Instrument Investigation Tool."
                        End Get
                    End Property

                    Public Shared ReadOnly Property NoFarmersMarketFIProcessed() As String
                        Get
                            Return "No farmers market food instruments were processed."
                        End Get
                    End Property

                End Class
                Partial Public Class InformationMessages

                    Public Shared ReadOnly Property FoodInstrumentIssuanceSuccess() As String
                        Get
                            Return "Farmers Market Food Instrument issuance was successful."
                        End Get
                    End Property

                    Public Shared ReadOnly Property FoodInstrumentIssuanceFail() As String
                        Get
                            Return "Farmers Market Food Instrument issuance failed."
                        End Get
                    End Property

                    Public Shared ReadOnly Property FMNotFunded() As String
                        Get
                            Return "Farmers Market has not been funded."
                        End Get
                    End Property

                    Public Shared ReadOnly Property FMFundsRunningLow() As String
                        Get
                            Return "Maximum funding level is running low."
                        End Get
                    End Property

                    Public Shared ReadOnly Property RPNotAvailable() As String
                        Get
                            Return "No available redemption periods."
                        End Get
                    End Property

                    Public Shared ReadOnly Property MaxFundingLimit() As String
                        Get
                            Return "Maximum funding limit reached."
                        End Get
                    End Property

                    Public Shared ReadOnly Property LowFMBookletInventory() As String
                        Get
                            Return "Inventory does not exist to issue farmers market booklets."
                        End Get
                    End Property

                    Public Shared ReadOnly Property DifferedFMBooklets() As String
                        Get
                            Return "Some selected Booklet numbers are no longer available in inventory. New Booklet numbers need to be fetched from inventory."
                        End Get
                    End Property

                    Public Shared ReadOnly Property IssuingFMChecks() As String
                        Get
                            Return "Maximum funding limit reached. Only issuing first {0} checks."
                        End Get
                    End Property

                    Public Shared ReadOnly Property NoFundsToIssueFarmersMarketBenefits() As String
                        Get
                            Return "No Funds available For Issuance of Farmer's Market Food Instruments."
                        End Get
                    End Property

                    Public Shared ReadOnly Property FarmersMarketSeasonNotStarted() As String
                        Get
                            Return "Farmer's Market not in season."
                        End Get
                    End Property

                    Public Shared ReadOnly Property FarmersMarketFoodInstrumentsVoidedConfirmation() As String
                        Get
                            Return "{0} Farmers Market Food Instrument(s) Voided."
                        End Get
                    End Property

                    Public Shared ReadOnly Property FarmersMarketFoodInstrumentIssuanceDelayed() As String
                        Get
                            Return "You have chosen to delay the collection of a signature. The farmers market food instruments are not yet valid."
                        End Get
                    End Property

                End Class
            End Class
            Partial Public Class SeasonMaintenance
                Partial Public Class PromptMessages

                    Public Shared ReadOnly Property ConfirmCancel() As String
                        Get
                            Return "All entered data will be lost. Are you sure you want to cancel?"
                        End Get
                    End Property

                    Public Shared ReadOnly Property ConfirmDelete() As String
                        Get
                            Return "Are you sure you want to delete the selected row?"
                        End Get
                    End Property

                End Class
                Partial Public Class ValidationErrorMessages

                    Public Shared ReadOnly Property LastAcceptance() As String
                        Get
                            Return "Last Acceptance Date must be after the Last Deposit Date."
                        End Get
                    End Property
                    Public Shared ReadOnly Property LastDeposit() As String
                        Get
                            Return "Last Deposit Date must be after the Season End Date."
                        End Get
                    End Property
                    Public Shared ReadOnly Property AvailabilityEnd() As String
                        Get
                            Return "Availability End Date must be after the Availability Start Date."
                        End Get
                    End Property

                    Public Shared ReadOnly Property AvailabilityStartFiscalYear() As String
                        Get
                            Return "Availability Start Date year must be the fiscal year."
                        End Get
                    End Property

                    Public Shared ReadOnly Property AvailabilityEndFiscalYear() As String
                        Get
                            Return "Availability End Date year must be the fiscal year."
                        End Get
                    End Property

                    Public Shared ReadOnly Property SeasonStartDateAvailability() As String
                        Get
                            Return "Season Start Date can't be before the Availability Start Date."
                        End Get
                    End Property

                    Public Shared ReadOnly Property SeasonEndDateAvailability() As String
                        Get
                            Return "Season End Date can't be after the Availability End Date."
                        End Get
                    End Property

                    Public Shared ReadOnly Property RedemptionStart() As String
                        Get
                            Return "Redemption Period Start Dates can't be before the Season Start Date."
                        End Get
                    End Property

                    Public Shared ReadOnly Property RedemptionEnd() As String
                        Get
                            Return "Redemption Period End Dates can't be after the Season End Date."
                        End Get
                    End Property

                    Public Shared ReadOnly Property RedemptionPeriodsStartEnd() As String
                        Get
                            Return "Redemption Period Start Dates can't be after the Redemption Period End Dates."
                        End Get
                    End Property

                    Public Shared ReadOnly Property SeasonStartDate() As String
                        Get
                            Return "Season Start Date can't be after the Season End Date."
                        End Get
                    End Property

                    Public Shared ReadOnly Property FamilyTotalMustBeDivisor() As String
                        Get
                            Return "The Total Maximum Benefit per Family must be an exact divisor of the denomination."
                        End Get
                    End Property

                    Public Shared ReadOnly Property LocalAgency() As String
                        Get
                            Return "Please select a Local Agency."
                        End Get
                    End Property
                    Public Shared ReadOnly Property Clinic() As String
                        Get
                            Return "Please select a Clinic."
                        End Get
                    End Property
                    Public Shared ReadOnly Property OverlapingRedemptionPeriods() As String
                        Get
                            Return "Redemption Periods cannot overlap."
                        End Get
                    End Property
                    Public Shared ReadOnly Property NoRedemptionPeriods() As String
                        Get
                            Return "At least one Redemption Period must be defined for a season."
                        End Get
                    End Property
                    Public Shared ReadOnly Property CouponDenomination() As String
                        Get
                            Return "Please Enter the Coupon Denomination."
                        End Get
                    End Property

                    Public Shared ReadOnly Property MaxFamilyBenefit() As String
                        Get
                            Return "Please Enter the Maximum Family Benefit Amount."
                        End Get
                    End Property

                    Public Shared ReadOnly Property InvalidSeasonStartDate() As String
                        Get
                            Return "Select a season start date."
                        End Get
                    End Property
                    Public Shared ReadOnly Property InvalidSeasonEndDate() As String
                        Get
                            Return "Select a season end date."
                        End Get
                    End Property
                End Class
            End Class
        End Class
        Partial Public Class FoodPrescription
            Partial Public Class PromptMessages

                Public Shared ReadOnly Property DeleteFormulaFromFuturePrescriptionsConfirmation() As String
                    Get
                        Return "Do you want to delete this formula {0} from future prescriptions?"
                    End Get
                End Property

                Public Shared ReadOnly Property DeleteMedicalDocumentationConfirmation() As String
                    Get
                        Return "Do you want to delete medical documentation for this formula {0}"
                    End Get
                End Property

            End Class
            Partial Public Class InformationMessages

                Public Shared ReadOnly Property FoodPrescriptionSaveSuccess() As String
                    Get
                        Return "Food Prescription {0} was saved successfully."
                    End Get
                End Property

                Public Shared ReadOnly Property FoodPrescriptionSaveFail() As String
                    Get
                        Return "Error occurred attempting to save Food Prescription."
                    End Get
                End Property

                Public Shared ReadOnly Property MedicalDocumentationSuccessSaved() As String
                    Get
                        Return "Medical Documentation was saved successfully."
                    End Get
                End Property

                Public Shared ReadOnly Property QuantitiesUpdated() As String
                    Get
                        Return "Food Quantities were updated successfully."
                    End Get
                End Property

                Public Shared ReadOnly Property CategoryExceeded() As String
                    Get
                        Return "Category maximum exceeded for {0} "
                    End Get
                End Property

                Public Shared ReadOnly Property FoodPrescriptionSaveNotPossible() As String
                    Get
                        Return "Cannot save the food prescription."
                    End Get
                End Property

                Public Shared ReadOnly Property FoodPackageSavedSucessfully() As String
                    Get
                        Return "Food Package was saved successfully."
                    End Get
                End Property

                Public Shared ReadOnly Property AlternateFoodPackageSavedSucessfully() As String
                    Get
                        Return "Alternating Food Products cannot be saved in the default Food Package and so they have been returned to First Product selected. The remainder of the Food Package was saved."
                    End Get
                End Property

                Public Shared ReadOnly Property MedicalDocumentationExists() As String
                    Get
                        Return "There already exists a medical documentation record for this food."
                    End Get
                End Property

                Public Shared ReadOnly Property CategoryMaximumExceeded() As String
                    Get
                        Return "Category maximum exceeded for {0} for prescription with date {1}"
                    End Get
                End Property

                Public Shared ReadOnly Property MedicalDocumentationWithICDCodeRequired() As String
                    Get
                        Return "Medical documentation with ICD code must be collected within 30 days."
                    End Get
                End Property

                Public Shared ReadOnly Property MedicalDocumentationDeleteSuccessful() As String
                    Get
                        Return "Medical Documentation deleted successfully for the selected formula: {0}."
                    End Get
                End Property

                Public Shared ReadOnly Property CVVCategoryNeedsMaximum() As String
                    Get
                        Return "Fruits & Vegetables Cash Value - Quantity must equal the Maximum Quantity before Fruits & Vegetables Cash Value can be substituted for Fruits and Vegetables."
                    End Get
                End Property

                Public Shared ReadOnly Property IFVCategoryNeedsMaximum() As String
                    Get
                        Return "Infant Fruits and Vegetables - Quantity must be equal to Maximum Quantity before Infant Fruits and Vegetables can be substituted for Fresh Fruits & Vegetables Cash Value voucher."
                    End Get
                End Property

            End Class
            Partial Public Class ValidationErrorMessages

                Public Shared ReadOnly Property InValidMaxMilkSubstitution() As String
                    Get
                        Return "Federal regulations restrict the amount of substitutions on default food package for milk to {0}"
                    End Get
                End Property

                Public Shared ReadOnly Property InValidMilkSubstitution() As String
                    Get
                        Return "Please check milk substitution."
                    End Get
                End Property

                Public Shared ReadOnly Property NoWicOrAgeCategorySelected() As String
                    Get
                        Return "Select a WIC Category and a Food Age Category to start."
                    End Get
                End Property

                Public Shared ReadOnly Property NoFormulaGivenAmountSelected() As String
                    Get
                        Return "Formula Given Amount must be selected."
                    End Get
                End Property

                Public Shared ReadOnly Property QuantityMustBeLessThanMaxQuantity() As String
                    Get
                        Return "{0} - Quantity must be less than or equal to Maximum Quantity."
                    End Get
                End Property

                Public Shared ReadOnly Property SelectFoodCategory() As String
                    Get
                        Return "Please select a Food Category."
                    End Get
                End Property

                Public Shared ReadOnly Property SelectFoodSubcategory() As String
                    Get
                        Return "Please select a food subcategory."
                    End Get
                End Property

                Public Shared ReadOnly Property QuantityGreaterThanZero() As String
                    Get
                        Return "A value greater than zero is required in Quantity field."
                    End Get
                End Property

                Public Shared ReadOnly Property QuantityLessThan() As String
                    Get
                        Return "The Quantity field must be less than 99999.99."
                    End Get
                End Property

                Public Shared ReadOnly Property QuantityLessThanForPrescriptionDetail() As String
                    Get
                        Return "{0} - Quantity field must be less than 99999.99."
                    End Get
                End Property

                Public Shared ReadOnly Property NoFoodPrescriptionItems() As String
                    Get
                        Return "Please add food prescription items."
                    End Get
                End Property

                Public Shared ReadOnly Property MedicalDocumentationRequired() As String
                    Get
                        Return "Quantity exceeds the Max Quantity Allowed. Medical Documentation Required."
                    End Get
                End Property

                Public Shared ReadOnly Property MedicalReasonRequired() As String
                    Get
                        Return "Medical Reason is a Required Field."
                    End Get
                End Property

                Public Shared ReadOnly Property ICDCodeRequired() As String
                    Get
                        Return "ICD Code is a Required Field."
                    End Get
                End Property

                Public Shared ReadOnly Property FoodPrescriptionAlreadyExists() As String
                    Get
                        Return "Food prescription already exists for the selected new prescription date and food classification."
                    End Get
                End Property

                Public Shared ReadOnly Property FoodPrescriptionDateRequired() As String
                    Get
                        Return "New Food Prescription date is a required field."
                    End Get
                End Property

                Public Shared ReadOnly Property InValidPrescriptionDate() As String
                    Get
                        Return "New Food Prescription Date cannot be in the past."
                    End Get
                End Property

                Public Shared ReadOnly Property MedicalDocumentationExpired() As String
                    Get
                        Return "Medical Documentation for this food has expired."
                    End Get
                End Property

                Public Shared ReadOnly Property WICFundingExceeded() As String
                    Get
                        Return "More than the allowable formula has been allocated to WIC funding."
                    End Get
                End Property

                Public Shared ReadOnly Property InfantFoodsAndExcessFormula() As String
                    Get
                        Return "6 to 11 month old Infants may not receive Food Products when the amount of Formula prescribed exceeds the Full Nutrition Benefit for WIC."
                    End Get
                End Property

                Public Shared ReadOnly Property FoodSubcategoryRequired() As String
                    Get
                        Return "Food Subcategory selection is required for category {0}."
                    End Get
                End Property

                Public Shared ReadOnly Property InCorrectFormulaSetup() As String
                    Get
                        Return "This Formula {0} is not correctly setup for issuance. Please contact state staff."
                    End Get
                End Property
            End Class
        End Class


    End Class
End Class
