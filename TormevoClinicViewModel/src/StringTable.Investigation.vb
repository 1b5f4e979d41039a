' Supplies validation and outcome text for compliance buys as Shared ReadOnly properties, each
' returning a fixed string with no shared state. ValidationErrorMessages covers dates, serial
' number ranges, required selections, FI and EBT receipt totals, and per-line quantity and amount
' limits. InformationalMessages covers save and close results plus benefit and card notices. Texts
' containing {0} are composite format patterns returned unfilled, so a caller fills the slot, for
' example with String.Format. Both nested classes are Partial and can merge with same-named parts
' of StringTable.ComplianceBuy.
Partial Public Class StringTable

    Partial Class ComplianceBuy
        ''' <summary>
        '''  Provides validation error messages for compliance buy.
        ''' </summary>
        Partial Class ValidationErrorMessages

            ''' <summary>
            ''' Compliance Buy close date
            ''' </summary>
            Public Shared ReadOnly Property CloseDate() As String
                Get
                    Return "Please select a close date."
                End Get
            End Property

            ''' <summary>
            ''' Compliance Buy close date is future
            ''' </summary>
            Public Shared ReadOnly Property FutureCloseDate() As String
                Get
                    ' As worded, only a date after today is rejected; a close date of today is
                    ' accepted.
                    Return "Close Date can not be future date."
                End Get
            End Property

            ''' <summary>
            ''' Starting serial number of compliance buy is invalid
            ''' </summary>
            Public Shared ReadOnly Property StartingSerialNumberInvalid() As String
                Get
                    Return "Starting Serial Number is a required field."
                End Get
            End Property

            ''' <summary>
            ''' Ending serial number of compliance buy is invalid
            ''' </summary>
            Public Shared ReadOnly Property EndingSerialNumber() As String
                Get
                    Return "Ending Serial Number is a required field."
                End Get
            End Property

            ''' <summary>
            ''' Ending serial number of compliance buy is invalid
            ''' </summary>
            Public Shared ReadOnly Property EndingSerialNumberNotGreater() As String
                Get
                    ' Equal serial numbers are allowed, so a one-item range such as 100 to 100
                    ' passes while 100 to 99 is rejected, as the text states.
                    Return "Ending Serial Number must be greater than or equal to Starting Serial Number."
                End Get
            End Property

            ''' <summary>
            ''' Compliance Buy assessment is invalid
            ''' </summary>
            Public Shared ReadOnly Property ComplianceBuyAssessment() As String
                Get
                    ' This text and the two after it share the "is a required field" form for the
                    ' assessment, investigator and status selections.
                    Return "Compliance Buy Assessment is a required field."
                End Get
            End Property

            ''' <summary>
            ''' Compliance Buy Investigator is required
            ''' </summary>
            Public Shared ReadOnly Property SelectedInvestigator() As String
                Get
                    Return "Investigator is a required field."
                End Get
            End Property

            ''' <summary>
            ''' Compliance Buy status is invalid
            ''' </summary>
            Public Shared ReadOnly Property ComplianceBuyStatus() As String
                Get
                    Return "Compliance Buy Status is a required field."
                End Get
            End Property

            ''' <summary>
            ''' Compliance Buy Purchase date is future
            ''' </summary>
            Public Shared ReadOnly Property PurchaseDate() As String
                Get
                    Return "Compliance Buy Purchase Date cannot be future date."
                End Get
            End Property

            ''' <summary>
            ''' FI {0}: Receipt Total Amt is a required field.
            ''' </summary>
            Public Shared ReadOnly Property FIReceiptAmount() As String
                Get
                    ' Example: String.Format(FIReceiptAmount, "12345") yields "FI 12345: Receipt
                    ' Total Amt is a required field." The returned property text itself still
                    ' holds {0}.
                    Return "FI {0}: Receipt Total Amt is a required field."
                End Get
            End Property

            ''' <summary>
            ''' FI {0}: Receipt Total Amt must be greater than zero.
            ''' </summary>
            Public Shared ReadOnly Property FIReceiptAmountMustBeGreaterThanZero() As String
                Get
                    ' The three FI receipt texts form a ladder: missing, then not above zero, then
                    ' not equal to the Redeemed Amount. An amount of 0 fits the second text; 10.00
                    ' against a redeemed 9.50 fits the third.
                    Return "FI {0}: Receipt Total Amt must be greater than zero."
                End Get
            End Property

            ''' <summary>
            ''' FI {0}: Receipt Total Amt is not equal to the Redeemed Amount.
            ''' </summary>
            Public Shared ReadOnly Property FIReceiptAmountShouldBePaidAmount() As String
                Get
                    Return "FI {0}: Receipt Total Amt is not equal to the Redeemed Amount."
                End Get
            End Property

            ''' <summary>
            ''' EBT counterparts of the three FI receipt texts above, with the same {0} slot and the
            ''' same three cases: required, above zero, and equal to the Redeemed Amount.
            ''' </summary>
            Public Shared ReadOnly Property EBTReceiptAmount() As String
                Get
                    Return "EBT {0}: Receipt Total Amt is a required field."
                End Get
            End Property

            Public Shared ReadOnly Property EBTReceiptAmountMustBeGreaterThanZero() As String
                Get
                    Return "EBT {0}: Receipt Total Amt must be greater than zero."
                End Get
            End Property

            Public Shared ReadOnly Property EBTReceiptAmountShouldBePaidAmount() As String
                Get
                    Return "EBT {0}: Receipt Total Amt is not equal to the Redeemed Amount."
                End Get
            End Property

            ''' <summary>
            ''' Compliance Buy begin date exceeds end date
            ''' </summary>
            Public Shared ReadOnly Property StartingDateExceed() As String
                Get
                    ' Under this wording, equal begin and end dates are allowed; only a begin date
                    ' after the end date is rejected.
                    Return "Begin date should not exceed end date."
                End Get
            End Property

            ''' <summary>
            ''' Compliance Buy begin date can not be empty
            ''' </summary>
            Public Shared ReadOnly Property StartingDateEmpty() As String
                Get
                    Return "Begin date should not be empty."
                End Get
            End Property

            ''' <summary>
            ''' Compliance Buy end date can not be empty
            ''' </summary>
            Public Shared ReadOnly Property EndingDateEmpty() As String
                Get
                    Return "End date should not be empty."
                End Get
            End Property

            ''' <summary>
            ''' This text and the next state the two directions of one rule: a compliance buy holds
            ''' either food instruments or EBT purchases, not both, as worded.
            ''' </summary>
            Public Shared ReadOnly Property FoodInstrumentsAlreadyAdded() As String
                Get
                    Return "EBT purchases cannot be added to compliance buys for food instruments."
                End Get
            End Property

            Public Shared ReadOnly Property EBTTransactionsAlreadyAdded() As String
                Get
                    Return "Food instruments cannot be added to compliance buys for EBT purchases."
                End Get
            End Property

            Public Shared ReadOnly Property NoFoodInstrumentsSelected() As String
                Get
                    Return "No food instruments were added to the compliance buy."
                End Get
            End Property

            Public Shared ReadOnly Property NoEBTTransactionsSelected() As String
                Get
                    Return "No EBT purchases were added to the compliance buy."
                End Get
            End Property

            ''' <summary>
            ''' The collision texts say "some", so the message fits a selection where only part of
            ''' the items already belong to another compliance buy.
            ''' </summary>
            Public Shared ReadOnly Property FoodInstrumentsAddCollision() As String
                Get
                    Return "Some of the food instruments selected have already been associated to another compliance buy."
                End Get
            End Property

            Public Shared ReadOnly Property EBTTransactionsAddCollision() As String
                Get
                    Return "Some of the EBT purchases selected have already been associated to another compliance buy."
                End Get
            End Property

            Public Shared ReadOnly Property ActualQuantityRequired() As String
                Get
                    Return "Actual Qty is a required field."
                End Get
            End Property

            Public Shared ReadOnly Property ActualQuantityMustBeGreaterThanZero() As String
                Get
                    Return "Actual Qty must be greater than zero."
                End Get
            End Property

            ''' <summary>
            ''' Actual Qty has two upper limits, one against Max Qty and one against Quantity. With
            ''' a Max Qty of 4, an entry of 5 fits this text, and an entry of 0 fits the
            ''' greater-than-zero text above.
            ''' </summary>
            Public Shared ReadOnly Property ActualQuantityMustBeLessThanOrEqualToMaxQuantity() As String
                Get
                    Return "Actual Qty must be less than or equal to the Max Qty."
                End Get
            End Property

            Public Shared ReadOnly Property ActualQuantityMustBeLessThanOrEqualToQuantity() As String
                Get
                    Return "Actual Qty must be less than or equal to the Quantity."
                End Get
            End Property

            Public Shared ReadOnly Property ReceiptAmountRequired() As String
                Get
                    Return "Receipt Amount is a required field."
                End Get
            End Property

            Public Shared ReadOnly Property ReceiptAmountMustBeGreaterThanZero() As String
                Get
                    Return "Receipt Amount must be greater than zero."
                End Get
            End Property

            Public Shared ReadOnly Property ReceiptAmountMustBeLessThanOrEqualToMax() As String
                Get
                    ' The $999.99 ceiling is written into the text and must be edited here if the
                    ' limit changes. As worded, 999.99 is accepted and 1000.00 is not.
                    Return "Receipt Amount must be less than or equal to $999.99."
                End Get
            End Property

            Public Shared ReadOnly Property FISubItemIssues() As String
                Get
                    ' These texts report errors on an entry's receipt amount lines as a whole,
                    ' tagged by {0}. For example, {0} = "A1" gives "FI A1: There are Receipt
                    ' Amount Entry validation errors."
                    Return "FI {0}: There are Receipt Amount Entry validation errors."
                End Get
            End Property

            Public Shared ReadOnly Property EBTSubItemIssues() As String
                Get
                    Return "EBT {0}: There are Receipt Amount Entry validation errors."
                End Get
            End Property

            Public Shared ReadOnly Property VendorWicIDInvalid() As String
                Get
                    ' The user sees the field as "Vendor ID", so searching for that wording finds
                    ' this property.
                    Return "Vendor ID is invalid."
                End Get
            End Property


        End Class

        Partial Class InformationalMessages

            ''' <summary>
            ''' Message for a successfully saved compliance buy
            ''' </summary>
            Public Shared ReadOnly Property ComplianceBuySaveConfirmation() As String
                Get
                    Return "Compliance Buy was saved successfully."
                End Get
            End Property


            ''' <summary>
            ''' Message for a newly opened and saved compliance buy
            ''' </summary>
            Public Shared ReadOnly Property ComplianceBuyCreateConfirmation() As String
                Get
                    Return "New Compliance Buy was opened and saved successfully."
                End Get
            End Property

            ''' <summary>
            ''' Message for compliance buy close with abandon assessment
            ''' </summary>
            Public Shared ReadOnly Property ComplianceBuyClosedWithAbandonAssessement() As String
                Get
                    ' Parallel texts for closing with an Abandon assessment, one for a compliance
                    ' buy and one for an inventory audit, both kept in this class.
                    Return "Compliance Buy with Abandon Assessement was closed successfully."
                End Get
            End Property

            ''' <summary>
            ''' Message for audit close with abandon assessment
            ''' </summary>
            Public Shared ReadOnly Property InventoryAuditClosedWithAbandonAssessement() As String
                Get
                    Return "Inventory Audit with Abandon Assessement was closed successfully."
                End Get
            End Property

            ''' <summary>
            ''' Error message for benefits not issued for selected participant of a family
            ''' </summary>
            Public Shared ReadOnly Property FoodBenefitsNotIssued() As String
                Get
                    Return "Food benefits are not issued for the selected participant."
                End Get
            End Property

            ''' <summary>
            ''' Message if family does not have an active EBT card for a used EBT purchase
            ''' </summary>
            Public Shared ReadOnly Property NoActiveEBTCards() As String
                Get
                    ' Has no placeholder, so the message cannot name the family or card it refers
                    ' to.
                    Return "No active EBT cards found."
                End Get
            End Property

        End Class

    End Class
End Class
