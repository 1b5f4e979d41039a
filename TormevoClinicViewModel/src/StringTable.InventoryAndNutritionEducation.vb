' Supplies fixed user-facing text and image paths for the clinic screens, grouped into nested
' classes by feature and then by kind of message, such as validation errors, informational
' notices, prompts and labels. Every member is a Shared ReadOnly property whose getter returns a
' literal, so there is no state, no initialization order and nothing to instantiate; callers reach
' a value through its full path, for example
' StringTable.InventoryAudit.ValidationErrorMessages.CloseDate. Strings containing {0} or {1} are
' composite-format templates meant for String.Format, which throws FormatException if fewer
' arguments are passed than the highest index requires. Strings ending in a colon and a space have
' no placeholder and are built to have text appended. The pack URI properties return paths only;
' the image is resolved when a view assigns the path to an image source.
Partial Public Class StringTable

    Partial Public Class IDCardIssuance

        ''' <summary>
        ''' The property name speaks of deactivation while the returned text asks for a replacement
        ''' reason, so search for usages by this name rather than by the wording.
        ''' </summary>
        Public Shared ReadOnly Property DeactivateReasonRequired() As String
            Get
                Return "Please select a replacement reason."
            End Get
        End Property

        ''' <summary>
        ''' Fixed sentence with no placeholder, unlike FosterChildHaveIDCard below, which needs one
        ''' argument.
        ''' </summary>
        Public Shared ReadOnly Property AllMemebersHaveIDCard() As String
            Get
                Return "Currently all family members possess active Identification Cards."
            End Get
        End Property

        ''' <summary>
        ''' Single placeholder {0} at the very start, so the argument becomes the sentence subject:
        ''' String.Format(FosterChildHaveIDCard, "Child A") gives "Child A already has active
        ''' Identification Cards." Shown without String.Format, the braces appear literally.
        ''' </summary>
        Public Shared ReadOnly Property FosterChildHaveIDCard() As String
            Get
                Return "{0} already has active Identification Cards."
            End Get
        End Property

        ''' <summary>
        ''' Family-wide version of the certification rule, with no placeholder;
        ''' FosterCertificationRequiredMessage is the per-person variant that names one participant.
        ''' </summary>
        Public Shared ReadOnly Property CertificationRequiredMessage() As String
            Get
                Return "At least one Participant in the family needs to be certified to issue an ID Card."
            End Get
        End Property

        ''' <summary>
        ''' Takes one argument in {0}, e.g. "Child A" gives "Child A needs to be certified to issue
        ''' an ID Card." Omitting the argument in String.Format throws FormatException.
        ''' </summary>
        Public Shared ReadOnly Property FosterCertificationRequiredMessage() As String
            Get
                Return "{0} needs to be certified to issue an ID Card."
            End Get
        End Property

        ''' <summary>
        ''' Carries no detail of what failed, so any exception text has to be reported through some
        ''' other channel if it is needed.
        ''' </summary>
        Public Shared ReadOnly Property ErrorOnSaving() As String
            Get
                Return "Error occurred attempting to save ID Card information."
            End Get
        End Property

        ''' <summary>
        ''' {0} has no format specifier, so a numeric or string card number is inserted as its
        ''' ToString result; an argument of 1234 gives "New ID Card 1234 was issued successfully."
        ''' </summary>
        Public Shared ReadOnly Property NewCardIssued() As String
            Get
                Return "New ID Card {0} was issued successfully."
            End Get
        End Property

        ''' <summary>
        ''' Unlike NewCardIssued this has no placeholder, so the new card's number cannot appear in
        ''' this message even when String.Format is applied.
        ''' </summary>
        Public Shared ReadOnly Property CardDeactivated() As String
            Get
                Return "The current ID Card was deactivated. A new ID Card was issued successfully."
            End Get
        End Property

        ''' <summary>
        ''' Fixed text with no placeholder, so the number that was entered is not echoed back to the
        ''' user.
        ''' </summary>
        Public Shared ReadOnly Property InValidCardNumber() As String
            Get
                Return "No ID Card currently in inventory under that number."
            End Get
        End Property

    End Class

    ''' <summary>
    ''' Holds image locations as strings, not loaded images; a view must turn each path into an
    ''' image source, and only then is a missing resource noticed.
    ''' </summary>
    Public Class Images

        Public Shared ReadOnly Property Applicant() As String
            Get
                ' Pack URI into the Tormevo.Clinic.View assembly. The file is looked up at
                ' run time, so a wrong path goes unnoticed until an image source is set from
                ' it.
                Return "/Tormevo.Clinic.View;component/resources/images/applicant.png"
            End Get
        End Property

    End Class

    ''' <summary>
    ''' Separates input validation wording from post-save status wording for the immunization
    ''' screen.
    ''' </summary>
    Public Class ImmunizationContact

        Public Class ValidationErrorMessages

            ''' <summary>
            ''' Returns the same sentence as
            ''' InventoryAudit.ValidationErrorMessages.SelectedInventoryStauts, but they are
            ''' independent properties, so editing one leaves the other unchanged.
            ''' </summary>
            Public Shared ReadOnly Property StatusRequired() As String
                Get
                    Return "Status is a required field."
                End Get
            End Property

        End Class

        ''' <summary>
        ''' Messages formatted after a save completes, as opposed to the validation text above.
        ''' </summary>
        Public Class PostStatusMessages

            ''' <summary>
            ''' {0} comes before the dash, e.g. an argument "Child A" yields "Child A - Immunization
            ''' was saved successfully."
            ''' </summary>
            Public Shared ReadOnly Property ImmunizationSave() As String
                Get
                    Return "{0} - Immunization was saved successfully."
                End Get
            End Property

        End Class

    End Class

    ''' <summary>
    ''' Validation text for income and family-size entry; the nested IncomeDetail class covers
    ''' individual income rows.
    ''' </summary>
    Public Class IncomeContact

        Public Class ValidationErrorMessages

            ''' <summary>
            ''' Only the upper bound is a placeholder; the lower bound 1 is fixed in the text. With
            ''' 8 the result is "Family Size is outside normal range of 1 and 8", with no closing
            ''' period.
            ''' </summary>
            Public Shared ReadOnly Property FamilySizeWarning() As String
                Get
                    Return "Family Size is outside normal range of 1 and {0}"
                End Get
            End Property

            ''' <summary>
            ''' Two placeholders, lower bound first: String.Format(FamilySizeError, 1, 20) gives
            ''' "Family size should be between 1 and 20". Passing only one argument throws
            ''' FormatException because {1} has no value.
            ''' </summary>
            Public Shared ReadOnly Property FamilySizeError() As String
                Get
                    Return "Family size should be between {0} and {1}"
                End Get
            End Property

            ''' <summary>
            ''' Same two-argument shape and order as FamilySizeError: {0} receives the lower bound
            ''' and {1} the upper.
            ''' </summary>
            Public Shared ReadOnly Property ExpectedInfantSizeError() As String
                Get
                    Return "No. of Expected Infants should be between {0} and {1}"
                End Get
            End Property

            ''' <summary>
            ''' Same shape as FamilySizeWarning: the lower bound 1 is fixed and {0} is the upper
            ''' bound, and there is likewise no closing period.
            ''' </summary>
            Public Shared ReadOnly Property ExpectedInfantSizeWarning() As String
                Get
                    Return "No. of Expected Infants is outside normal range of 1 and {0}"
                End Get
            End Property

            ''' <summary>
            ''' Two bounds again, {0} lower and {1} upper; distinct from FamilySizeError so the
            ''' total can be reported with its own limits.
            ''' </summary>
            Public Shared ReadOnly Property TotalFamilySizeError() As String
                Get
                    Return "Total family size should be between {0} and {1}"
                End Get
            End Property

            ''' <summary>
            ''' States the rule that more than one expected infant requires proof; this property
            ''' only provides the wording and enforces nothing.
            ''' </summary>
            Public Shared ReadOnly Property ProofOfMultipleGestationRequired() As String
                Get
                    Return "If number of expected infants is greater than 1 then proof of multiple gestation is required."
                End Get
            End Property

            ''' <summary>
            ''' One message covers both the case where neither income field is filled and the case
            ''' where both are, since the wording asks for exactly one of them.
            ''' </summary>
            Public Shared ReadOnly Property EitherSelfDeclaredIncomeOrRange() As String
                Get
                    Return "Please enter either Self Declared Income or Self Declared Income Range."
                End Get
            End Property

            ''' <summary>
            ''' No placeholder, so the threshold that was exceeded is never shown to the user
            ''' through this text.
            ''' </summary>
            Public Shared ReadOnly Property SelfDeclaredIncomeExceeds() As String
                Get
                    Return "Self Declared Income is too high, Please double check."
                End Get
            End Property

            ''' <summary>
            ''' Like SelfDeclaredIncomeExceeds, this has no placeholder for the limit or the entered
            ''' total.
            ''' </summary>
            Public Shared ReadOnly Property TotalIncomeExceeds() As String
                Get
                    Return "Total Income is too high, Please double check your income declaration."
                End Get
            End Property

            ''' <summary>
            ''' Nested one level deeper than its siblings, so the full path is
            ''' StringTable.IncomeContact.ValidationErrorMessages.IncomeDetail; despite sitting
            ''' under validation messages it also holds save-success and delete-confirmation text.
            ''' </summary>
            Public Class IncomeDetail

                ''' <summary>
                ''' The family size that was looked up is not included, since the text has no
                ''' placeholder.
                ''' </summary>
                Public Shared ReadOnly Property IncomeEligibilityError() As String
                    Get
                        Return "Income eligibilty amount for given total family size does not exist"
                    End Get
                End Property

                ''' <summary>
                ''' One message covers both a missing selection and an invalid one, so the user is
                ''' not told which of the two occurred.
                ''' </summary>
                Public Shared ReadOnly Property IncomeProofRequired() As String
                    Get
                        Return "Either Income Proof is not selected or selected Income Proof is not valid."
                    End Get
                End Property

                Public Shared ReadOnly Property IncomeSourceRequired() As String
                    Get
                        Return "Income Source must be selected."
                    End Get
                End Property

                Public Shared ReadOnly Property IncomeFrequencyRequired() As String
                    Get
                        Return "Income Frequency must be selected."
                    End Get
                End Property

                ''' <summary>
                ''' The wording says greater than 0, so it describes zero as rejected as well as
                ''' negatives.
                ''' </summary>
                Public Shared ReadOnly Property IncomeDetailAmountError() As String
                    Get
                        Return "Income Amount must be greater than 0."
                    End Get
                End Property

                ''' <summary>
                ''' Same greater-than-zero wording as IncomeDetailAmountError, applied to the
                ''' duration field.
                ''' </summary>
                Public Shared ReadOnly Property IncomeDetailDurationError() As String
                    Get
                        Return "Income Duration must be greater than 0."
                    End Get
                End Property

                ''' <summary>
                ''' Lower bound 1 is fixed in the text and {0} is the upper bound; an argument of 52
                ''' gives "Income Duration should be between 1 and 52."
                ''' </summary>
                Public Shared ReadOnly Property IncomeDetailDurationInvalid() As String
                    Get
                        Return "Income Duration should be between 1 and {0}."
                    End Get
                End Property

                ''' <summary>
                ''' A success notice kept in this validation group; it has no placeholder.
                ''' </summary>
                Public Shared ReadOnly Property IncomeDetailsSaveSuccess() As String
                    Get
                        Return "Income information was saved successfully."
                    End Get
                End Property

                ''' <summary>
                ''' Phrased as a question, so it suits a yes/no confirmation before a delete.
                ''' </summary>
                Public Shared ReadOnly Property IncomeDetailsDeleteConfirmation() As String
                    Get
                        Return "Do you want to delete the income detail?"
                    End Get
                End Property

                ''' <summary>
                ''' Greater-than-zero wording, matching the amount and duration messages above.
                ''' </summary>
                Public Shared ReadOnly Property HoursPerWeekRequired() As String
                    Get
                        Return "Hours Per Week must be greater than 0."
                    End Get
                End Property

            End Class

        End Class

    End Class

    ''' <summary>
    ''' Text for the inventory audit screens, split into validation errors, informational notices
    ''' and the label strings in Lables.
    ''' </summary>
    Public Class InventoryAudit

        Public Class ValidationErrorMessages

            ''' <summary>
            ''' Shares its name with Investigation.ValidationErrorMessages.CloseDate but returns
            ''' different text, so references must keep the outer class to pick the right one.
            ''' </summary>
            Public Shared ReadOnly Property CloseDate() As String
                Get
                    Return "Close Date is a required field."
                End Get
            End Property

            ''' <summary>
            ''' The required-field messages in this group all have no placeholder and can be shown
            ''' directly.
            ''' </summary>
            Public Shared ReadOnly Property InventoryAuditAssessment() As String
                Get
                    Return "Assessment is a required field."
                End Get
            End Property

            Public Shared ReadOnly Property SelectedInvestigator() As String
                Get
                    Return "Investigator is a required field."
                End Get
            End Property

            ''' <summary>
            ''' Returns the same sentence as
            ''' ImmunizationContact.ValidationErrorMessages.StatusRequired.
            ''' </summary>
            Public Shared ReadOnly Property SelectedInventoryStauts() As String
                Get
                    Return "Status is a required field."
                End Get
            End Property

            Public Shared ReadOnly Property SelectedInventoryAuditDataSource() As String
                Get
                    Return "Data Source is a required field."
                End Get
            End Property

            Public Shared ReadOnly Property SelectedInventoryAuditPriceFactorLevel() As String
                Get
                    Return "Price Factor is a required field."
                End Get
            End Property

            ''' <summary>
            ''' Pairs with EmptyFoodCategory below; both ask for a selection rather than reporting
            ''' an invalid value.
            ''' </summary>
            Public Shared ReadOnly Property EmptyFoodSubCategory() As String
                Get
                    Return "Please select a Food Subcategory."
                End Get
            End Property

            ''' <summary>
            ''' The name covers both an empty and an invalid UPC, yet one fixed text is returned for
            ''' both, so the user cannot tell which case applied.
            ''' </summary>
            Public Shared ReadOnly Property EmptyOrInvalidUPC() As String
                Get
                    Return "Product not found."
                End Get
            End Property

            Public Shared ReadOnly Property EmptyFoodCategory() As String
                Get
                    Return "Please select a Food Category."
                End Get
            End Property

            ''' <summary>
            ''' Together with SecondInventoryAuditEntry this expresses an order: the initial audit
            ''' before the final one.
            ''' </summary>
            Public Shared ReadOnly Property FirstInventoryAuditEntryComplete() As String
                Get
                    Return "Please Complete Initial Inventory Audit First."
                End Get
            End Property

            ''' <summary>
            ''' Asks for a save of a newly added subcategory before continuing; no placeholder names
            ''' the subcategory.
            ''' </summary>
            Public Shared ReadOnly Property SaveTheNewFoodSubcategoryAdded() As String
                Get
                    Return "Please Save the newly Added Food Subcategory First"
                End Get
            End Property

            ''' <summary>
            ''' Counterpart to FirstInventoryAuditEntryComplete for the final audit step.
            ''' </summary>
            Public Shared ReadOnly Property SecondInventoryAuditEntry() As String
                Get
                    Return "Please Complete Final Inventory Audit First."
                End Get
            End Property

            ''' <summary>
            ''' Start of a run of serial number messages for distinct cases: not entered, invalid,
            ''' redeemed or not issued, already in the list, and already used in an audit.
            ''' </summary>
            Public Shared ReadOnly Property FISerialNumber() As String
                Get
                    Return "Enter Food Instrument Serial Number First."
                End Get
            End Property

            Public Shared ReadOnly Property InvalidFISerialNumber() As String
                Get
                    Return "Invalid Food Instrument Serial Number."
                End Get
            End Property

            ''' <summary>
            ''' One message for two different states, redeemed or not issued, so the text does not
            ''' say which applies.
            ''' </summary>
            Public Shared ReadOnly Property RedeemedOrNotIssuedFISerialNumber() As String
                Get
                    Return "This Serial Number is Either Redeemed or Not Issued."
                End Get
            End Property

            ''' <summary>
            ''' Covers a duplicate within the current list, whereas UsedFISerialNumber covers one
            ''' already included in an audit.
            ''' </summary>
            Public Shared ReadOnly Property ExistingFISerialNumber() As String
                Get
                    Return "This Serial Number has already been added to the list."
                End Get
            End Property

            Public Shared ReadOnly Property UsedFISerialNumber() As String
                Get
                    Return "This Food Instrument has already been included in Inventory Audit."
                End Get
            End Property

            Public Shared ReadOnly Property SelectedVisitingStaff() As String
                Get
                    Return "Visiting Staff Member is a required field."
                End Get
            End Property

            ''' <summary>
            ''' Date and time are separate required messages, so each field can report its own
            ''' error.
            ''' </summary>
            Public Shared ReadOnly Property VisitingDate() As String
                Get
                    Return "Date is a required field."
                End Get
            End Property

            Public Shared ReadOnly Property VisitingTime() As String
                Get
                    Return "Time is a required field."
                End Get
            End Property

            ''' <summary>
            ''' Rejects future dates by wording only; no date value is formatted into the text.
            ''' </summary>
            Public Shared ReadOnly Property VisitingDateFuture() As String
                Get
                    Return "Date of Audit cannot be a future date."
                End Get
            End Property

            ''' <summary>
            ''' FirstVisitingDate and SecondVisitingDate state the same ordering from each side, so
            ''' the error can be attached to whichever field was edited.
            ''' </summary>
            Public Shared ReadOnly Property FirstVisitingDate() As String
                Get
                    Return "First Visit should be before the Second Visit."
                End Get
            End Property

            Public Shared ReadOnly Property SecondVisitingDate() As String
                Get
                    Return "Second Visit should be after the First Visit."
                End Get
            End Property

            ''' <summary>
            ''' Says greater than, so by its wording an end date equal to the start date is also an
            ''' error.
            ''' </summary>
            Public Shared ReadOnly Property EndDate() As String
                Get
                    Return "End Date must be greater than the Start Date."
                End Get
            End Property

            ''' <summary>
            ''' A summary message with no count, pointing the user back to the individual values.
            ''' </summary>
            Public Shared ReadOnly Property AuditValuesInvalid() As String
                Get
                    Return "There are Audit Values with validation errors."
                End Get
            End Property

            ''' <summary>
            ''' Paired with FirstPriceInvalid: this one is for a missing price, that one for a price
            ''' of zero or less.
            ''' </summary>
            Public Shared ReadOnly Property FirstPrice() As String
                Get
                    Return "Shelf Price is a required field."
                End Get
            End Property

            Public Shared ReadOnly Property FirstPriceInvalid() As String
                Get
                    Return "Shelf Price must be greater than 0."
                End Get
            End Property

            ''' <summary>
            ''' Shelf and storage quantities have separate required messages, like the price pair
            ''' above.
            ''' </summary>
            Public Shared ReadOnly Property FirstShelfQty() As String
                Get
                    Return "Shelf Quantity is a required field."
                End Get
            End Property

            Public Shared ReadOnly Property FirstStorageQty() As String
                Get
                    Return "Storage Quantity is a required field."
                End Get
            End Property

            Public Shared ReadOnly Property SelectedInventoryAuditDetail() As String
                Get
                    Return "Audited Food Item is a required field."
                End Get
            End Property

            Public Shared ReadOnly Property DateReceived() As String
                Get
                    Return "Invoice Date is a required field."
                End Get
            End Property

            Public Shared ReadOnly Property FormulaSupplier() As String
                Get
                    Return "Formula Supplier is a required field."
                End Get
            End Property

            Public Shared ReadOnly Property GrocerySupplier() As String
                Get
                    Return "Grocery Supplier is a required field."
                End Get
            End Property

            ''' <summary>
            ''' Greater-than-zero wording, so zero is described as invalid, as with UnitPricePaid
            ''' below.
            ''' </summary>
            Public Shared ReadOnly Property QuantityReceived() As String
                Get
                    Return "Quantity Received must be greater than 0."
                End Get
            End Property

            Public Shared ReadOnly Property UnitPricePaid() As String
                Get
                    Return "Unit Price must be greater than 0."
                End Get
            End Property

            ''' <summary>
            ''' No placeholder for the total or any limit, so the text cannot tell the user how far
            ''' over they are.
            ''' </summary>
            Public Shared ReadOnly Property TotalTooHigh() As String
                Get
                    Return "Total Price Paid is too high. Please reduce the Quantity Received and/or Unit Price Paid"
                End Get
            End Property

            ''' <summary>
            ''' The :MM/dd/yyyy specifier takes effect only when the argument is IFormattable, such
            ''' as a DateTime: two-digit month, two-digit day, four-digit year, with each "/"
            ''' replaced by the current culture's date separator. A string argument is inserted as
            ''' is and the specifier is ignored.
            ''' </summary>
            Public Shared ReadOnly Property DateReceivedTwo() As String
                Get
                    Return "Invoice Date must be less than or equal to {0:MM/dd/yyyy}."
                End Get
            End Property

            ''' <summary>
            ''' Lower-bound counterpart of DateReceivedTwo, using the same date format rules; One is
            ''' the earliest allowed invoice date and Two the latest.
            ''' </summary>
            Public Shared ReadOnly Property DateReceivedOne() As String
                Get
                    Return "Invoice Date must be greater than or equal to {0:MM/dd/yyyy}."
                End Get
            End Property

            ''' <summary>
            ''' No placeholder, so the survey period or vendor is not identified in the text.
            ''' </summary>
            Public Shared ReadOnly Property NoActivePriceSurvey() As String
                Get
                    Return "No active price survey found."
                End Get
            End Property

            ''' <summary>
            ''' The three in-use messages that follow differ in scope: a broadband subcategory, a
            ''' specific subcategory, and a single product.
            ''' </summary>
            Public Shared ReadOnly Property BroadbandInUse() As String
                Get
                    Return "The broadband food subcategory is already being audited. Please select a different item for auditing."
                End Get
            End Property

            Public Shared ReadOnly Property SubcategoryInUse() As String
                Get
                    Return "The food subcategory is already being audited. Please select a different item for auditing."
                End Get
            End Property

            Public Shared ReadOnly Property ProductInUse() As String
                Get
                    Return "The selected product is already being audited. Please select a different item for auditing."
                End Get
            End Property

            ''' <summary>
            ''' First and second visit incomplete messages are separate properties so each step can
            ''' be named on its own.
            ''' </summary>
            Public Shared ReadOnly Property FirstVisitIncomplete() As String
                Get
                    Return "The first visit has not been completed."
                End Get
            End Property

            Public Shared ReadOnly Property SecondVisitIncomplete() As String
                Get
                    Return "The second visit has not been completed."
                End Get
            End Property

        End Class

        ''' <summary>
        ''' Notices and confirmation prompts for the inventory audit screens, as distinct from the
        ''' validation text above.
        ''' </summary>
        Public Class InformationalMessages

            Public Shared ReadOnly Property InventoryAuditSaved() As String
                Get
                    Return "Inventory Audit Invoice was saved successfully."
                End Get
            End Property

            ''' <summary>
            ''' Titles and bodies come in separate properties, so a dialog takes its caption from
            ''' one and its message from the other.
            ''' </summary>
            Public Shared ReadOnly Property RemoveFoodSubCategoryTitle() As String
                Get
                    Return "Remove Food Subcategory?"
                End Get
            End Property

            ''' <summary>
            ''' Ends with a colon and a space and has no placeholder, so the subcategory name is
            ''' added by concatenation; running it through String.Format alone adds nothing.
            ''' </summary>
            Public Shared ReadOnly Property RemoveFoodSubCategory() As String
                Get
                    Return "Are you sure you want to remove Food Subcategory: "
                End Get
            End Property

            Public Shared ReadOnly Property RemoveUPCTitle() As String
                Get
                    Return "Remove Product?"
                End Get
            End Property

            ''' <summary>
            ''' Same trailing colon-and-space pattern as RemoveFoodSubCategory, ready for the
            ''' product text to be appended.
            ''' </summary>
            Public Shared ReadOnly Property RemoveUPC() As String
                Get
                    Return "Are you sure you want to remove the Product: "
                End Get
            End Property

            ''' <summary>
            ''' Also ends in a colon and a space for an appended serial number; there is no separate
            ''' title property for this prompt.
            ''' </summary>
            Public Shared ReadOnly Property RemoveUnRedeemedFISerialNumber() As String
                Get
                    Return "Are you sure you want to remove the Serial Number: "
                End Get
            End Property

            Public Shared ReadOnly Property RemoveInventoryAuditInvoice() As String
                Get
                    Return "Are you sure you want to remove the Inventory Audit Invoice?"
                End Get
            End Property

            Public Shared ReadOnly Property InventoryAuditSaveConfirmation() As String
                Get
                    Return "Inventory Audit was saved successfully."
                End Get
            End Property

            ''' <summary>
            ''' Returns the same text as InitialInventoryAuditCreateConfirmation; they are separate
            ''' properties, so the save and create wording can change independently.
            ''' </summary>
            Public Shared ReadOnly Property InitialInventoryAuditSaveConfirmation() As String
                Get
                    Return "Initial Inventory Audit was saved successfully."
                End Get
            End Property

            Public Shared ReadOnly Property FoodInstrumentSerialNumberDeletionConfirmation() As String
                Get
                    Return "Food Instrument Serial Number was deleted successfully."
                End Get
            End Property

            Public Shared ReadOnly Property InventoryAuditFoodSubcategoryDeletionConfirmation() As String
                Get
                    Return "Inventory Audit Food SubCategory was deleted successfully."
                End Get
            End Property

            Public Shared ReadOnly Property InventoryAuditInvoiceDeletionConfirmation() As String
                Get
                    Return "Inventory Audit Invoice was deleted successfully."
                End Get
            End Property

            ''' <summary>
            ''' Same text as FinalInventoryAuditCreateConfirmation, kept as a separate property like
            ''' the initial pair.
            ''' </summary>
            Public Shared ReadOnly Property FinalInventoryAuditSaveConfirmation() As String
                Get
                    Return "Final Inventory Audit was saved successfully."
                End Get
            End Property

            Public Shared ReadOnly Property InventoryAuditCreateConfirmation() As String
                Get
                    Return "New Inventory Audit was opened and saved successfully."
                End Get
            End Property

            Public Shared ReadOnly Property InitialInventoryAuditCreateConfirmation() As String
                Get
                    Return "Initial Inventory Audit was saved successfully."
                End Get
            End Property

            Public Shared ReadOnly Property FinalInventoryAuditCreateConfirmation() As String
                Get
                    Return "Final Inventory Audit was saved successfully."
                End Get
            End Property

            ''' <summary>
            ''' The save and edit invoice confirmations differ only in their verb; neither says how
            ''' many invoices were affected.
            ''' </summary>
            Public Shared ReadOnly Property InventoryAuditInvoicetSaveConfirmation() As String
                Get
                    Return "Inventory Invoices were saved successfully."
                End Get
            End Property

            Public Shared ReadOnly Property InventoryAuditInvoicetEditConfirmation() As String
                Get
                    Return "Inventory Invoices were edited successfully."
                End Get
            End Property

            ''' <summary>
            ''' No closing period, unlike most messages here; the text is shown exactly as returned.
            ''' </summary>
            Public Shared ReadOnly Property NoInsufficiencyPromptMessage() As String
                Get
                    Return "No insufficient inventory occurred during the audit period"
                End Get
            End Property

        End Class

        ''' <summary>
        ''' Both labels end in a colon and a space, so the audit period or other text is appended
        ''' after them.
        ''' </summary>
        Public Class Lables

            Public Shared ReadOnly Property RedemptionAuditPeriod() As String
                Get
                    Return "Redemption Transactions for Audited Food Items: "
                End Get
            End Property

            Public Shared ReadOnly Property HighRedemptionAuditPeriod() As String
                Get
                    Return "High Redemption Calculations for Audited Food Items: "
                End Get
            End Property

        End Class

    End Class

    ''' <summary>
    ''' Text for the inventory survey screens, in validation and informational groups.
    ''' </summary>
    Public Class InventorySurvey

        Public Class ValidationErrorMessages

            ''' <summary>
            ''' Date and time of the survey have separate required messages so each input can show
            ''' its own error.
            ''' </summary>
            Public Shared ReadOnly Property OpenedDateRequired() As String
                Get
                    Return "Survey Date is a required field."
                End Get
            End Property

            Public Shared ReadOnly Property OpenTimeRequired() As String
                Get
                    Return "Survey Time is a required field."
                End Get
            End Property

            ''' <summary>
            ''' OpenedDate covers future dates, while OpenedDateInvalid covers the earliest allowed
            ''' date, which is written into its text rather than passed as an argument.
            ''' </summary>
            Public Shared ReadOnly Property OpenedDate() As String
                Get
                    Return "Survey Date cannot be a future date."
                End Get
            End Property

            Public Shared ReadOnly Property OpenedDateInvalid() As String
                Get
                    Return "Survey Date must be greater than January 1, 1900."
                End Get
            End Property

            Public Shared ReadOnly Property PerformedBy() As String
                Get
                    Return "Survey Performed By is a required field."
                End Get
            End Property

            Public Shared ReadOnly Property InventorySurveyStatus() As String
                Get
                    Return "Inventory Survey Status is a required field."
                End Get
            End Property

            Public Shared ReadOnly Property ItemNotMeetRequirement() As String
                Get
                    Return "There are food items that don't meet requirement."
                End Get
            End Property

            ''' <summary>
            ''' The completed-date messages cover invalid input, missing input, future values, and
            ''' values before the survey start.
            ''' </summary>
            Public Shared ReadOnly Property ValidCompeletedDate() As String
                Get
                    Return "Please enter a valid Complete Date."
                End Get
            End Property

            Public Shared ReadOnly Property CompletedDateRequired() As String
                Get
                    Return "Completed date is a required field."
                End Get
            End Property

            Public Shared ReadOnly Property CompletedDate() As String
                Get
                    Return "Completed date cannot be a future date."
                End Get
            End Property

            ''' <summary>
            ''' The wording compares date and time together, not the date alone.
            ''' </summary>
            Public Shared ReadOnly Property CompletedDateNotAllowedBeforeStartDate() As String
                Get
                    Return "Completed Date and Time cannot be before the Survey Date and Time."
                End Get
            End Property

            Public Shared ReadOnly Property SelectedSurveyAssessmentRequired() As String
                Get
                    Return "Survey assessment is a required field."
                End Get
            End Property

            ''' <summary>
            ''' FoundItemNotMeetRequirement and FoundItemNotMeetVarietyRequirement are separate so a
            ''' variety shortfall can be reported apart from other requirement failures.
            ''' </summary>
            Public Shared ReadOnly Property FoundItemNotMeetRequirement() As String
                Get
                    Return "There are items that are NOT meeting requirement in current survey."
                End Get
            End Property

            Public Shared ReadOnly Property FoundItemNotMeetVarietyRequirement() As String
                Get
                    Return "There are items that are NOT meeting variety requirement in current survey."
                End Get
            End Property

            Public Shared ReadOnly Property FoundShelfPriceMissing() As String
                Get
                    Return "There are items that do not have shelf price in current survey."
                End Get
            End Property

            ''' <summary>
            ''' Both quantity messages refer to highlighted records, so their wording assumes the
            ''' offending rows are visibly marked.
            ''' </summary>
            Public Shared ReadOnly Property InvalidUnacceptableQuantity() As String
                Get
                    Return "Invalid Unacceptable Quantity. Check the Unacceptable Quantity field in the highlighted record(s) and try again."
                End Get
            End Property

            Public Shared ReadOnly Property InvalidAcceptableQuantity() As String
                Get
                    Return "Invalid Acceptable Quantity. Check the Acceptable Quantity field in the highlighted record(s) and try again."
                End Get
            End Property

        End Class

        Public Class InformationalMessages

            ''' <summary>
            ''' Has the same name as Lab.PageNotDirtySaveMessage but different text; the Lab version
            ''' ends with a question about entering data.
            ''' </summary>
            Public Shared ReadOnly Property PageNotDirtySaveMessage() As String
                Get
                    Return "The page has not been modified and there is nothing to save."
                End Get
            End Property

            Public Shared ReadOnly Property DeleteSuccess() As String
                Get
                    Return "Current survey was deleted successfully."
                End Get
            End Property

            Public Shared ReadOnly Property SaveSuccess() As String
                Get
                    Return "Current survey was saved successfully."
                End Get
            End Property

            ''' <summary>
            ''' States that creating a new survey is blocked while an incomplete one exists; it has
            ''' no placeholder identifying that survey.
            ''' </summary>
            Public Shared ReadOnly Property CurrentSurveyExist() As String
                Get
                    Return "System found an incomplete survey.  You cannot create a new survey."
                End Get
            End Property

            Public Shared ReadOnly Property DeleteConfirmation() As String
                Get
                    Return "Do you want to delete current survey?"
                End Get
            End Property

            ''' <summary>
            ''' States a required order: the peer group step comes before survey work.
            ''' </summary>
            Public Shared ReadOnly Property DeterminePeerGroup() As String
                Get
                    Return "Please finish the determine-peer-group step before working on inventory survey."
                End Get
            End Property

        End Class

    End Class

    ''' <summary>
    ''' Text for investigation screens, in validation, informational and prompt groups.
    ''' </summary>
    Public Class Investigation

        Public Class ValidationErrorMessages

            Public Shared ReadOnly Property OpenDate() As String
                Get
                    Return "Please select an Open Date."
                End Get
            End Property

            Public Shared ReadOnly Property CloseDate() As String
                Get
                    Return "Please select a Close Date."
                End Get
            End Property

            ''' <summary>
            ''' States that an investigation can be closed only after every one of its actions is
            ''' closed.
            ''' </summary>
            Public Shared ReadOnly Property RequireAllActionsClosed() As String
                Get
                    Return "Please ensure that all investigation actions are closed prior to closing the investigation."
                End Get
            End Property

            Public Shared ReadOnly Property InvestigationAssessment() As String
                Get
                    Return "Investigation Assessment is required."
                End Get
            End Property

            Public Shared ReadOnly Property RiskReason() As String
                Get
                    Return "Reason for investigation is required."
                End Get
            End Property

            ''' <summary>
            ''' A fixed rule message tying a particular investigation reason to a ban on inventory
            ''' audits; it has no placeholder.
            ''' </summary>
            Public Shared ReadOnly Property RiskReasonHasInventoryAudits() As String
                Get
                    Return "Inventory Audits cannot be performed as part of e-WIC Live Buys."
                End Get
            End Property

            ''' <summary>
            ''' Asks for a status before an action is chosen, expressing an order of selection on
            ''' the screen.
            ''' </summary>
            Public Shared ReadOnly Property Status() As String
                Get
                    Return "Please select the status before select action."
                End Get
            End Property

        End Class

        Public Class InformationalMessages

            Public Shared ReadOnly Property SaveSuccess() As String
                Get
                    Return "Investigation was saved successfully."
                End Get
            End Property

            ''' <summary>
            ''' Plural counterpart of SaveSuccess for creating several investigations at once; no
            ''' count is included.
            ''' </summary>
            Public Shared ReadOnly Property BatchSaveSuccess() As String
                Get
                    Return "Investigations were created successfully."
                End Get
            End Property

            Public Shared ReadOnly Property SaveFail() As String
                Get
                    Return "Investigation save failed."
                End Get
            End Property

        End Class

        ''' <summary>
        ''' The delete prompt is worded as a question for a confirmation dialog; VendorRequired
        ''' offers two ways to supply a vendor.
        ''' </summary>
        Public Class PromptMessages

            Public Shared ReadOnly Property InvestigationDeleteConfirmation() As String
                Get
                    Return "Are you sure want to delete the investigation action?"
                End Get
            End Property

            Public Shared ReadOnly Property VendorRequired() As String
                Get
                    Return "Please select the vendor from vendor search OR create new vendor."
                End Get
            End Property

        End Class

    End Class

    ''' <summary>
    ''' Validation text for issuing farmers market booklets.
    ''' </summary>
    Public Class IssueFarmersMarketBooklets

        Public Class ValidationErrorMessages

            Public Shared ReadOnly Property FMBookletsNotAvailable() As String
                Get
                    Return "Farmers Market Booklets are not available."
                End Get
            End Property

            ''' <summary>
            ''' No placeholder, so the booklet number that was entered is not echoed back.
            ''' </summary>
            Public Shared ReadOnly Property SerialNumberNotAvailable() As String
                Get
                    Return "Booklet number does not exist in inventory.  Please enter valid booklet number."
                End Get
            End Property

        End Class

    End Class

    ''' <summary>
    ''' Members sit directly on this class with no nested message groups.
    ''' </summary>
    Public Class Lab

        ''' <summary>
        ''' Ends with a question, so unlike
        ''' InventorySurvey.InformationalMessages.PageNotDirtySaveMessage it suits a yes/no dialog.
        ''' </summary>
        Public Shared ReadOnly Property PageNotDirtySaveMessage() As String
            Get
                Return "The page has not been modified and there is nothing to save. Do you want to enter any Anthro/Lab information before continuing?"
            End Get
        End Property

        Public Shared ReadOnly Property LabSaveSuccess() As String
            Get
                Return "Lab information was saved successfully."
            End Get
        End Property

        ''' <summary>
        ''' Separate success texts exist for Anthro only, Lab only and both, so the caller picks one
        ''' by what was saved.
        ''' </summary>
        Public Shared ReadOnly Property AnthroSaveSuccess() As String
            Get
                Return "Anthro information was saved successfully."
            End Get
        End Property

        Public Shared ReadOnly Property AnthroLabSaveSuccess() As String
            Get
                Return "Anthro and Lab information was saved successfully."
            End Get
        End Property

    End Class

    ''' <summary>
    ''' Message and title for one dialog about the manual food instrument process type setting.
    ''' </summary>
    Public Class ManualFoodInstrument

        Public Class ValidationErrorMessages

            Public Shared ReadOnly Property CheckManualFoodInstrumentSetting() As String
                Get
                    Return "Please verify Manual Food Instrument Process Type is set correctly in Tormevo configuration and try again."
                End Get
            End Property

            Public Shared ReadOnly Property CheckManualFoodInstrumentSettingTitle() As String
                Get
                    ' The caption that goes with CheckManualFoodInstrumentSetting; it has no
                    ' closing period.
                    Return "Unable to detect Manual Food Instrument Process Type"
                End Get
            End Property

        End Class

    End Class

    ''' <summary>
    ''' Text for monitoring visit screens, in validation and informational groups.
    ''' </summary>
    Public Class MonitoringVisit

        Public Class ValidationErrorMessages

            Public Shared ReadOnly Property DateOfVisit() As String
                Get
                    Return "Please select a monitoring visit date."
                End Get
            End Property

            Public Shared ReadOnly Property CompletedBy() As String
                Get
                    Return "Visit Performed By is required."
                End Get
            End Property

            Public Shared ReadOnly Property DocumentPrint() As String
                Get
                    Return "Please select document(s) to print."
                End Get
            End Property

            Public Shared ReadOnly Property Status() As String
                Get
                    Return "Status is required."
                End Get
            End Property

            ''' <summary>
            ''' {0} receives the new assessment name while the old one, Failed, is fixed in the
            ''' text; an argument "Passed" ends the sentence with "from Failed to Passed."
            ''' </summary>
            Public Shared ReadOnly Property RemoveAllViolations() As String
                Get
                    Return "Please remove all violations when changing the assessment of this Monitoring Visit from Failed to {0}."
                End Get
            End Property

            ''' <summary>
            ''' Also one placeholder for the new assessment name, with Failed fixed as the starting
            ''' assessment, as in RemoveAllViolations.
            ''' </summary>
            Public Shared ReadOnly Property RemovePermissionMissing() As String
                Get
                    Return "You cannot change the assesment of this Monitoring Visit from Failed to {0}, because you do not have the security permission to remove its assessed violations(s)."
                End Get
            End Property

        End Class

        Public Class InformationalMessages

            Public Shared ReadOnly Property SaveSuccess() As String
                Get
                    Return "Monitoring Visit was saved successfully."
                End Get
            End Property

            Public Shared ReadOnly Property CloseSuccess() As String
                Get
                    Return "Monitoring Visit was closed successfully."
                End Get
            End Property

            ''' <summary>
            ''' Informs the user that a follow-up visit may be scheduled; the text itself schedules
            ''' nothing.
            ''' </summary>
            Public Shared ReadOnly Property AccessmentRejectMessage() As String
                Get
                    Return "Monitoring visit is rejected. A follow-up monitor visit may be scheduled."
                End Get
            End Property

            Public Shared ReadOnly Property SaveFail() As String
                Get
                    Return "Monitoring Visit save failed."
                End Get
            End Property

            ''' <summary>
            ''' Reports that a task was created and queued; no task identifier is included.
            ''' </summary>
            Public Shared ReadOnly Property ReadyForAssessmentTaskCreated() As String
                Get
                    Return "Task created. Monitoring Visit Assessment is ready and has been queued."
                End Get
            End Property

        End Class

    End Class

    ''' <summary>
    ''' Dialog text for leaving a page with unsaved changes, for session timeout, and status icon
    ''' paths.
    ''' </summary>
    Public Class NavigationManager

        Public Class MessageBoxPrompt

            ''' <summary>
            ''' vbCrLf inserts a carriage return and line feed, so each sentence is on its own line
            ''' in the dialog. Only two options are described: YES saves and NO stays, with no
            ''' discard choice.
            ''' </summary>
            Public Shared ReadOnly Property NavigateAwayToPopupMessage() As String
                Get
                    Return "Do you want to save before continuing?" & vbCrLf & "Select YES to save your changes." & vbCrLf & "Select NO to stay on the same page."
                End Get
            End Property

            ''' <summary>
            ''' Describes three buttons, YES save, NO discard and CANCEL stay, matching a
            ''' three-button message box rather than the two-button prompts around it.
            ''' </summary>
            Public Shared ReadOnly Property NavigateAwayMessage() As String
                Get
                    Return "Do you want to SAVE your changes before navigating to the new page?" & vbCrLf & "Select YES to save your changes." & vbCrLf & "Select NO to discard your changes." & vbCrLf & "Select CANCEL to stay on the same page."
                End Get
            End Property

            ''' <summary>
            ''' Each navigation prompt has its own title property, and all three titles return the
            ''' same caption.
            ''' </summary>
            Public Shared ReadOnly Property NavigateAwayMessageTitle() As String
                Get
                    Return "Save Changes?"
                End Get
            End Property

            ''' <summary>
            ''' Two options; here NO discards and continues, whereas in NavigateAwayToPopupMessage
            ''' NO keeps the user on the page.
            ''' </summary>
            Public Shared ReadOnly Property NavigateAwayAndSaveChangesMessage() As String
                Get
                    Return "Do you want to SAVE your changes before navigating to the new page?" & vbCrLf & "Select YES to allow saving of current data." & vbCrLf & "Select NO to discard your changes and continue."
                End Get
            End Property

            Public Shared ReadOnly Property NavigateAwayAndSaveChangesMessageTitle() As String
                Get
                    Return "Save Changes?"
                End Get
            End Property

            ''' <summary>
            ''' Returns the same text as NavigateAwayAndSaveChangesMessage; the two are separate
            ''' properties, so changing one does not change the other.
            ''' </summary>
            Public Shared ReadOnly Property NavigateBackMessage() As String
                Get
                    Return "Do you want to SAVE your changes before navigating to the new page?" & vbCrLf & "Select YES to allow saving of current data." & vbCrLf & "Select NO to discard your changes and continue."
                End Get
            End Property

            Public Shared ReadOnly Property NavigateBackMessageTitle() As String
                Get
                    Return "Save Changes?"
                End Get
            End Property

            ''' <summary>
            ''' {0} takes the remaining minutes, e.g. 5 gives "will time out in 5 minutes". The
            ''' literal ends with a trailing space after the last period.
            ''' </summary>
            Public Shared ReadOnly Property ApplicationTimeoutWarningMessage() As String
                Get
                    Return "Due to inactivity, your Tormevo session will time out in {0} minutes if there is no additional activity.  Any unsaved changes will be lost. "
                End Get
            End Property

            Public Shared ReadOnly Property ApplicationTimeoutStatusMessage() As String
                Get
                    ' {0} is the inactivity length in minutes, e.g. 20 gives "sessions time out
                    ' after 20 minutes of inactivity".
                    Return "Your Tormevo session has timed out.  As a security precaution, sessions time out after {0} minutes of inactivity.  Please sign on again to continue working in Tormevo."
                End Get
            End Property

            Public Shared ReadOnly Property ApplicationTimeoutWarningTitle() As String
                Get
                    Return "Application timeout warning."
                End Get
            End Property

            ''' <summary>
            ''' A plain notice with no buttons described, unlike the YES/NO prompts above.
            ''' </summary>
            Public Shared ReadOnly Property SavePromptSaveNotificationMessage() As String
                Get
                    Return "Save your changes then continue with your navigation request again."
                End Get
            End Property

        End Class

        ''' <summary>
        ''' Maps each certification link status to an image path in the view assembly; the getters
        ''' return paths and do not check that the images exist.
        ''' </summary>
        Public Class CertificationLinkStatusIcon

            ''' <summary>
            ''' The only status in this class that uses the diamond image; every other status uses a
            ''' check, required or cross image.
            ''' </summary>
            Public Shared ReadOnly Property OptionalData() As String
                Get
                    ' Relative WPF pack URI. The leading "/" plus
                    ' "Tormevo.Clinic.View;component" points to a resource compiled into
                    ' the assembly named Tormevo.Clinic.View. The image must be built as a
                    ' Resource in that assembly. Renaming the assembly or moving the file
                    ' breaks the path without any compile error; it fails only when the image
                    ' is loaded.
                    Return "/Tormevo.Clinic.View;component/Resources/Images/FourDiamonds.png"
                End Get
            End Property

            ''' <summary>
            ''' Valid, NotRequired and NotRequiredByState all return the GreenCheck.png path, so
            ''' these three statuses look identical on screen; each is its own property, so one can
            ''' be repointed without affecting the others.
            ''' </summary>
            Public Shared ReadOnly Property Valid() As String
                Get
                    Return "/Tormevo.Clinic.View;component/Resources/Images/GreenCheck.png"
                End Get
            End Property

            Public Shared ReadOnly Property NotRequired() As String
                Get
                    Return "/Tormevo.Clinic.View;component/Resources/Images/GreenCheck.png"
                End Get
            End Property

            Public Shared ReadOnly Property NotRequiredByState() As String
                Get
                    Return "/Tormevo.Clinic.View;component/Resources/Images/GreenCheck.png"
                End Get
            End Property

            ''' <summary>
            ''' Points to a lowercase file name, required.png, unlike the other icon files here.
            ''' </summary>
            Public Shared ReadOnly Property Required() As String
                Get
                    Return "/Tormevo.Clinic.View;component/Resources/Images/required.png"
                End Get
            End Property

            ''' <summary>
            ''' The only status mapped to the red cross image.
            ''' </summary>
            Public Shared ReadOnly Property Invalid() As String
                Get
                    Return "/Tormevo.Clinic.View;component/Resources/Images/RedCross.png"
                End Get
            End Property

        End Class

    End Class

    ''' <summary>
    ''' SaveSuccess sits directly on this class, next to nested groups for validation, class status,
    ''' notices, prompts and online education.
    ''' </summary>
    Public Class NutritionalEducation

        Public Shared ReadOnly Property SaveSuccess() As String
            Get
                Return "Nutrition Education Topics were saved successfully."
            End Get
        End Property

        Public Class ValidationErrorMessages

            ''' <summary>
            ''' The three select messages differ only in the action named: update, remove or add.
            ''' </summary>
            Public Shared ReadOnly Property SelectUpdatedClass() As String
                Get
                    Return "Please select a topic you want to update."
                End Get
            End Property

            Public Shared ReadOnly Property SelectDeletedClass() As String
                Get
                    Return "Please select a topic you want to remove."
                End Get
            End Property

            Public Shared ReadOnly Property SelectAddedClass() As String
                Get
                    Return "Please select a topic you want to add."
                End Get
            End Property

            Public Shared ReadOnly Property SelectMethod() As String
                Get
                    Return "Please select an Available Method."
                End Get
            End Property

            Public Shared ReadOnly Property SelectFamilyMember() As String
                Get
                    Return "Please select family member you want to assign."
                End Get
            End Property

            ''' <summary>
            ''' NotForKid and WicCategoryNotMatch give separate reasons why a topic does not fit the
            ''' selected person.
            ''' </summary>
            Public Shared ReadOnly Property NotForKid() As String
                Get
                    Return "This topic is not designed for child."
                End Get
            End Property

            Public Shared ReadOnly Property WicCategoryNotMatch() As String
                Get
                    Return "This topic is not designed for this WIC Category."
                End Get
            End Property

            Public Shared ReadOnly Property SelectFamilyMemberToRefuse() As String
                Get
                    Return "Please select family member(s) to refuse."
                End Get
            End Property

            Public Shared ReadOnly Property AlreadyHadRefusalContact() As String
                Get
                    Return "Selected Family already has been refused to take a class today."
                End Get
            End Property

            ''' <summary>
            ''' Lists in its wording which methods cannot be scheduled together with group classes;
            ''' the rule itself is only stated here.
            ''' </summary>
            Public Shared ReadOnly Property NonGroupMethods() As String
                Get
                    Return "Can not schedule Group (classes) with (Individual, Online/Internet, Videotape) together."
                End Get
            End Property

            Public Shared ReadOnly Property FamilyMemberRequired() As String
                Get
                    Return "Please select an individual you want to schedule."
                End Get
            End Property

            Public Shared ReadOnly Property NutritionEducationClassScheduleDate() As String
                Get
                    Return "Available date and time is required."
                End Get
            End Property

            ''' <summary>
            ''' One message covers both a class that has ended and one in progress.
            ''' </summary>
            Public Shared ReadOnly Property NutritionEducationClassStarted() As String
                Get
                    Return "The selected class has ended or is already in progress."
                End Get
            End Property

        End Class

        ''' <summary>
        ''' Mixes bare status names, the first six members with no punctuation, with validation and
        ''' success messages about updating a status.
        ''' </summary>
        Public Class ClassStatus

            Public Shared ReadOnly Property Scheduled() As String
                Get
                    Return "Scheduled"
                End Get
            End Property

            Public Shared ReadOnly Property Completed() As String
                Get
                    Return "Completed"
                End Get
            End Property

            Public Shared ReadOnly Property Missed() As String
                Get
                    Return "Missed"
                End Get
            End Property

            Public Shared ReadOnly Property Refused() As String
                Get
                    Return "Refused"
                End Get
            End Property

            Public Shared ReadOnly Property Cancelled() As String
                Get
                    Return "Cancelled"
                End Get
            End Property

            ''' <summary>
            ''' The status label includes a parenthesised suffix, and that full text is returned as
            ''' is.
            ''' </summary>
            Public Shared ReadOnly Property CompletedInapprpriate() As String
                Get
                    Return "Completed (Inappropriate)"
                End Get
            End Property

            Public Shared ReadOnly Property RequiredUpdateDate() As String
                Get
                    Return "Please select the update date."
                End Get
            End Property

            ''' <summary>
            ''' {0} is the status name placed before "Date", e.g. "Completed" gives "Completed Date
            ''' should not be greater than today's date."
            ''' </summary>
            Public Shared ReadOnly Property NotgreaterUpdateDate() As String
                Get
                    Return "{0} Date should not be greater than today's date."
                End Get
            End Property

            ''' <summary>
            ''' {0} is the status name and {1} the application date. {1} has no format specifier, so
            ''' a DateTime argument prints in the culture's default format including the time; pass
            ''' a preformatted string to show the date alone.
            ''' </summary>
            Public Shared ReadOnly Property NotgreaterApplicationUpdateDate() As String
                Get
                    Return "{0} Date should be greater than Application date {1}."
                End Get
            End Property

            ''' <summary>
            ''' Opposite direction to NotgreaterUpdateDate: requires a date later than today, with
            ''' the same single placeholder for the status name.
            ''' </summary>
            Public Shared ReadOnly Property greaterUpdateDate() As String
                Get
                    Return "{0} Date should be greater than today's date."
                End Get
            End Property

            ''' <summary>
            ''' The refused-date messages have no placeholder, unlike the update-date ones, because
            ''' the status is always Refused.
            ''' </summary>
            Public Shared ReadOnly Property RequiredRefusedDate() As String
                Get
                    Return "Refused Date is required."
                End Get
            End Property

            Public Shared ReadOnly Property NotgreaterRefusedDate() As String
                Get
                    Return "Refused date should not be greater than today's date."
                End Get
            End Property

            Public Shared ReadOnly Property RequiredClassStatus() As String
                Get
                    Return "Please select the status."
                End Get
            End Property

            ''' <summary>
            ''' {0} is the topic name before the dash, e.g. "Breastfeeding" gives "Breastfeeding -
            ''' Topic status was updated successfully."
            ''' </summary>
            Public Shared ReadOnly Property TopicUpdateSuccess() As String
                Get
                    Return "{0} - Topic status was updated successfully."
                End Get
            End Property

            ''' <summary>
            ''' Family and individual refusals have separate success texts; neither names who
            ''' refused.
            ''' </summary>
            Public Shared ReadOnly Property RefusalFamilySave() As String
                Get
                    Return "Family Refusal was saved successfully."
                End Get
            End Property

            Public Shared ReadOnly Property RefusalIndividualSave() As String
                Get
                    Return "Individual Refusal(s) was saved successfully."
                End Get
            End Property

        End Class

        ''' <summary>
        ''' Delete and assign notices for topics; the delete pair uses a placeholder for the topic
        ''' name.
        ''' </summary>
        Public Class Notice

            Public Shared ReadOnly Property Deleted() As String
                Get
                    Return "{0} - Topic was deleted successfully."
                End Get
            End Property

            Public Shared ReadOnly Property DeleteFail() As String
                Get
                    ' Here {0} sits mid-sentence before "Topic", unlike Deleted where it leads the
                    ' sentence.
                    Return "Error while deleting the {0} Topic."
                End Get
            End Property

            Public Shared ReadOnly Property DeleteWarning() As String
                Get
                    Return "Do you really want to delete this record?"
                End Get
            End Property

            Public Shared ReadOnly Property Assigned() As String
                Get
                    Return "Topic was assigned successfully ."
                End Get
            End Property

        End Class

        ''' <summary>
        ''' Prompt wording for a yes/no dialog before leaving with unsaved changes.
        ''' </summary>
        Public Class PromptMessages

            Public Shared ReadOnly Property CancelMessage() As String
                Get
                    Return "Are you sure you want to navigate back and lose all changes?"
                End Get
            End Property

        End Class

        ''' <summary>
        ''' Success and failure texts for the same batch; neither carries a count or error detail.
        ''' </summary>
        Public Class OnlineEducation

            Public Shared ReadOnly Property RefreshSuccess() As String
                Get
                    Return "Clinic Nutrition Education batch has successfully completed."
                End Get
            End Property

            Public Shared ReadOnly Property RefreshFail() As String
                Get
                    Return "Clinic Nutrition Education batch has not successfully completed."
                End Get
            End Property

        End Class

    End Class

    ''' <summary>
    ''' Required-field messages and save results for topic maintenance.
    ''' </summary>
    Public Class NutritionEducationTopicMaintenance

        Public Class ValidationErrorMessages

            Public Shared ReadOnly Property Subject() As String
                Get
                    Return "Topic is a required field."
                End Get
            End Property

            Public Shared ReadOnly Property Description() As String
                Get
                    Return "Description is a required field."
                End Get
            End Property

            Public Shared ReadOnly Property TopicType() As String
                Get
                    Return "Topic Type is a required field."
                End Get
            End Property

            Public Shared ReadOnly Property TopicMethod() As String
                Get
                    Return "Topic Method is a required field."
                End Get
            End Property

            Public Shared ReadOnly Property WICCategory() As String
                Get
                    Return "WIC Category is a required field."
                End Get
            End Property

            Public Shared ReadOnly Property Provider() As String
                Get
                    Return "Provider is a required field."
                End Get
            End Property

        End Class

        Public Class PromptMessages

            ''' <summary>
            ''' {0} is the topic name after the dash, e.g. "Feeding" gives "Nutrition Education
            ''' Topic - Feeding was saved successfully."
            ''' </summary>
            Public Shared ReadOnly Property SaveSuccess() As String
                Get
                    Return "Nutrition Education Topic - {0} was saved successfully."
                End Get
            End Property

            ''' <summary>
            ''' Same placeholder position as SaveSuccess; carries no error detail beyond the topic
            ''' name.
            ''' </summary>
            Public Shared ReadOnly Property SaveFail() As String
                Get
                    Return "Error while saving Nutrition Education Topic - {0}."
                End Get
            End Property

        End Class

    End Class

    ''' <summary>
    ''' Validation and save text for online provider maintenance.
    ''' </summary>
    Public Class NutritionEducationOnlineProviderMaintenance

        Public Class ValidationErrorMessages

            Public Shared ReadOnly Property Name() As String
                Get
                    Return "Name is a required field."
                End Get
            End Property

            Public Shared ReadOnly Property WebsiteURL() As String
                Get
                    Return "Website URL is a required field."
                End Get
            End Property

            ''' <summary>
            ''' The sample URL in the text only describes the expected format; this property
            ''' performs no check.
            ''' </summary>
            Public Shared ReadOnly Property CorrectWebsiteURLformat() As String
                Get
                    Return "Please enter the Website URL in the format http://www.yoursite.com."
                End Get
            End Property

            Public Shared ReadOnly Property ProviderName() As String
                Get
                    Return "Online Provider Name is a required field."
                End Get
            End Property

            Public Shared ReadOnly Property ExternalCode() As String
                Get
                    Return "External Code is a required field."
                End Get
            End Property

            ''' <summary>
            ''' Uniqueness messages for the provider name and external code; neither repeats the
            ''' conflicting value.
            ''' </summary>
            Public Shared ReadOnly Property ProviderNameInUse() As String
                Get
                    Return "Online Provider Name is already used."
                End Get
            End Property

            Public Shared ReadOnly Property ExternalCodeInUse() As String
                Get
                    Return "Online Provider External Code is already used."
                End Get
            End Property

        End Class

        Public Class PromptMessages

            ''' <summary>
            ''' {0} is the provider name, placed as in the topic maintenance messages.
            ''' </summary>
            Public Shared ReadOnly Property SaveSuccess() As String
                Get
                    Return "Nutrition Education Online Provider - {0} was saved successfully."
                End Get
            End Property

            Public Shared ReadOnly Property SaveFail() As String
                Get
                    Return "Error while saving Nutrition Education Online Provider - {0}."
                End Get
            End Property

        End Class

    End Class

    Partial Public Class Participant

        ''' <summary>
        ''' Fallback text for a tooltip that has no text of its own.
        ''' </summary>
        Public Class PlaceHolder

            Public Shared ReadOnly Property UndefinedToolTip() As String
                Get
                    Return "The text for this tooltip is undefined."
                End Get
            End Property

        End Class

        ''' <summary>
        ''' Tooltip text for the name fields; wording parallels the required messages under
        ''' ValidationErrorMessages.FirstName.
        ''' </summary>
        Public Class Tooltips

            Public Shared ReadOnly Property FirstName() As String
                Get
                    Return "Please enter a First Name."
                End Get
            End Property

            Public Shared ReadOnly Property LastName() As String
                Get
                    Return "Please enter a Last Name."
                End Get
            End Property

        End Class

        Partial Public Class ValidationErrorMessages

            ''' <summary>
            ''' Format rule for the participant ID, with no placeholder for the value entered.
            ''' </summary>
            Public Class ParticipantID

                Public Shared ReadOnly Property ParticipantIDNumeric() As String
                    Get
                        Return "Participant ID must be numeric."
                    End Get
                End Property

            End Class

            Public Class Gender

                ''' <summary>
                ''' Gender is required; the text has no placeholder.
                ''' </summary>
                Public Shared ReadOnly Property ApplicantGender() As String
                    Get
                        Return "Gender is a required field."
                    End Get
                End Property

            End Class

            ''' <summary>
            ''' Three separate messages for the first name: missing, wrong characters, too long.
            ''' </summary>
            Public Class FirstName

                Public Shared ReadOnly Property Required() As String
                    Get
                        Return "First Name is a required field."
                    End Get
                End Property

                Public Shared ReadOnly Property InvalidFormat() As String
                    Get
                        Return "Please enter a First Name with just alphabetic characters."
                    End Get
                End Property

                Public Shared ReadOnly Property ExceedsMaxLength() As String
                    Get
                        ' The limit of 12 is written into the text and not tied to any constant
                        ' here, so changing a length check elsewhere leaves this message
                        ' unchanged.
                        Return "First Name cannot be great than 12 characters, excluding special characters."
                    End Get
                End Property

            End Class

            Partial Public Class ConsentDate

                Public Shared ReadOnly Property Required() As String
                    Get
                        Return "Consent Date is a required field."
                    End Get
                End Property

                ''' <summary>
                ''' The wording asks for a consent date later than the application date; the
                ''' comparison itself is not done here.
                ''' </summary>
                Public Shared ReadOnly Property NotValidWithAppDate() As String
                    Get
                        Return "Please enter Consent Date later than Application Date."
                    End Get
                End Property

            End Class

        End Class

    End Class

End Class
