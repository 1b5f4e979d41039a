' Supplies the fixed text shown to users across price surveys, inventory, referrals,
' organizations, products, reports, risk factors, scanning, approved-food search and login
' security. The text is grouped into nested classes by screen area, and each class exposes Shared
' ReadOnly properties whose getters return a string literal. Nothing is stored or computed, so
' members can be read in any order without setup. Some strings carry composite-format placeholders
' such as {0} and {1} for String.Format to fill. Others contain bare words such as FailedAttempts
' that String.Format leaves untouched. The outer class and several nested ones are Partial, so the
' compiler merges their members with other Partial parts of the same name, and member names must
' not clash across those parts.
Partial Public Class StringTable

    Partial Public Class PriceSurvey

        Partial Public Class ValidationErrorMessages
            ''' <summary>
            ''' Fixed text with no placeholder, so the message does not say which vendors or which
            ''' Effective Date caused the clash.
            ''' </summary>
            Public Shared ReadOnly Property SomeCascadingVendorsDuplicateEffectiveDates As String
                Get
                    Return "One or more cascading vendors already have price survey with the same Effective Date."
                End Get
            End Property
        End Class

        ''' <summary>
        ''' Outcome notices for save, delete and cascade come in success and failure pairs.
        ''' SubmitSuccess is the only submit notice in this class.
        ''' </summary>
        Public Class InformationalMessages
            ''' <summary>
            ''' Each getter returns the same literal on every call, so callers may compare these
            ''' values by content and may hold them without worrying that they will change.
            ''' </summary>
            Public Shared ReadOnly Property SaveSuccess As String
                Get
                    Return "Vendor Price Survey was saved successfully."
                End Get
            End Property
            Public Shared ReadOnly Property SubmitSuccess As String
                Get
                    Return "Vendor Price Survey Submitted."
                End Get
            End Property
            ''' <summary>
            ''' Takes no placeholder, so no exception detail can be merged into this text through
            ''' String.Format.
            ''' </summary>
            Public Shared ReadOnly Property SaveFail As String
                Get
                    Return "Error occurred attempting to save Vendor Price Survey."
                End Get
            End Property
            Public Shared ReadOnly Property DeleteSuccess As String
                Get
                    Return "Vendor Price Survey was deleted successfully."
                End Get
            End Property
            Public Shared ReadOnly Property DeleteFail As String
                Get
                    Return "Error occurred attempting to delete Vendor Price Survey."
                End Get
            End Property

            ''' <summary>
            ''' Forms a pair with CascadeFail below; both describe the cascading step as a whole,
            ''' not a single vendor.
            ''' </summary>
            Public Shared ReadOnly Property CascadeSuccess As String
                Get
                    Return "Price Survey Cascading Success."
                End Get
            End Property
            Public Shared ReadOnly Property CascadeFail As String
                Get
                    Return "Error occurred attempting to save Price Survey Cascading."
                End Get
            End Property

            ''' <summary>
            ''' Reports that no current survey exists, as opposed to NotNewestSurvey in
            ''' PromptMessages, which is shown when a survey exists but is older.
            ''' </summary>
            Public Shared ReadOnly Property NoCurrentPriceSurvey As String
                Get
                    Return "There is no current price survey to display."
                End Get
            End Property

            ''' <summary>
            ''' Covers the case where the list of cascade targets comes out empty, which is distinct
            ''' from the duplicate-date error in ValidationErrorMessages.
            ''' </summary>
            Public Shared ReadOnly Property NoVendorsToCascade As String
                Get
                    Return "There are no valid vendors to which to cascade."
                End Get
            End Property

            ''' <summary>
            ''' Reached as StringTable.PriceSurvey.InformationalMessages.NoPeerGroupsSetup, not
            ''' through MinimumInventoryDefinition, even though the wording is about minimum
            ''' inventories.
            ''' </summary>
            Public Shared ReadOnly Property NoPeerGroupsSetup As String
                Get
                    Return "Please setup peer groups before assigning minimum inventories."
                End Get
            End Property

            ''' <summary>
            ''' The "and/or" wording lets one notice cover saving the minimum inventory, the survey
            ''' definition, or both.
            ''' </summary>
            Public Shared ReadOnly Property VendorMinimumInventorySaveSuccess As String
                Get
                    Return "Vendor minimum inventory and/or price survey definition saved successfully."
                End Get
            End Property

            ''' <summary>
            ''' Needs one argument. For example, String.Format(MissingUPC, "12") gives "The Food
            ''' Subcategory (12) needs to have a corresponding UPC." The parentheses are already in
            ''' the text, so the argument should not carry its own. Calling String.Format with no
            ''' argument raises FormatException, and showing the text unformatted displays {0} as
            ''' typed.
            ''' </summary>
            Public Shared ReadOnly Property MissingUPC As String
                Get
                    Return "The Food Subcategory ({0}) needs to have a corresponding UPC."
                End Get
            End Property
        End Class

        ''' <summary>
        ''' Mostly yes/no questions meant for confirmation dialogs. NotNewestSurvey and
        ''' SaveBeforePrint are statements rather than questions, so they suit a plain notice
        ''' instead.
        ''' </summary>
        Public Class PromptMessages
            Public Shared ReadOnly Property FoodBasketAnalysisRequired As String
                Get
                    Return "A Food Basket Analysis is required for authorization, would you like to start it now?"
                End Get
            End Property
            ''' <summary>
            ''' Begins with "Note:", so it reads as an advisory and not as a blocking error.
            ''' </summary>
            Public Shared ReadOnly Property NotNewestSurvey As String
                Get
                    Return "Note: This is not the newest price survey date."
                End Get
            End Property
            Public Shared ReadOnly Property SaveBeforePrint As String
                Get
                    Return "Please save this new price survey first."
                End Get
            End Property
            ''' <summary>
            ''' Differs from NotSubmittedPriceSurveyDeleteConfirmation below only in the words
            ''' "existing" and "Not Submitted", which lets the dialog name the survey's state.
            ''' </summary>
            Public Shared ReadOnly Property PriceSurveyDeleteConfirmation As String
                Get
                    Return "Are you sure you want to delete this existing price survey?"
                End Get
            End Property
            Public Shared ReadOnly Property NotSubmittedPriceSurveyDeleteConfirmation As String
                Get
                    Return "Are you sure you want to delete this Not Submitted price survey?"
                End Get
            End Property
            ''' <summary>
            ''' Confirms a copy into a new survey for the same vendor; the text gives no target
            ''' vendor because none is chosen.
            ''' </summary>
            Public Shared ReadOnly Property ConfirmCopy As String
                Get
                    Return "Are you sure you want to copy this Price Survey into a new Price Survey for this Vendor?"
                End Get
            End Property
        End Class
    End Class

    ''' <summary>
    ''' Search-screen text for price surveys, kept apart from the PriceSurvey class, so its members
    ''' are reached as StringTable.PriceSurveySearch.
    ''' </summary>
    Public Class PriceSurveySearch
        Public Class ValidationErrorMessages
            ''' <summary>
            ''' States the rule that the day count must be a whole number; the text itself sets no
            ''' lower or upper bound.
            ''' </summary>
            Public Shared ReadOnly Property NumberOfDaysIntegerRequired As String
                Get
                    Return "Number of days must be an integer."
                End Get
            End Property
        End Class

        Public Class InformationalMessages
        End Class
    End Class

    ''' <summary>
    ''' Text for minimum inventory definitions: package-type uniqueness, nonzero quantities,
    ''' peer-group selection for copying, and system-generated UPC lookup.
    ''' </summary>
    Public Class MinimumInventoryDefinition
        Public Class ValidationErrorMessages

            ''' <summary>
            ''' Takes two arguments. String.Format(AssignedPackageTypes, "description", "Small")
            ''' gives "...This package description value of 'Small' has already been entered." The
            ''' single quotes around {1} are part of the text, so the second argument should be
            ''' passed bare. The stated rule is that descriptions must be unique within one
            ''' subcategory.
            ''' </summary>
            Public Shared ReadOnly Property AssignedPackageTypes As String
                Get
                    Return "Package types within a subcategory should have different descriptions. This package {0} value of '{1}' has already been entered."
                End Get
            End Property

            ''' <summary>
            ''' One message covers both a missing quantity and a zero quantity, so the caller does
            ''' not need separate text for each case.
            ''' </summary>
            Public Shared ReadOnly Property QuantityZero As String
                Get
                    Return "Quantity is required and cannot be zero."
                End Get
            End Property

            ''' <summary>
            ''' Stated rule: copying needs one or more peer groups selected, so an empty selection
            ''' gets this text.
            ''' </summary>
            Public Shared ReadOnly Property SelectCopyToPeerGroups As String
                Get
                    Return "Select at least one Peer Group to copy the definitions to."
                End Get
            End Property

            ''' <summary>
            ''' Argument order matters: {0} is the code and {1} is the subcategory.
            ''' String.Format(text, "A1", "7") gives "No System Generated UPC exists with code 'A1'
            ''' for subcategory '7'...", and swapping the arguments swaps their places. Both
            ''' placeholders are already inside single quotes.
            ''' </summary>
            Public Shared ReadOnly Property MissingSystemGeneratedCode As String
                Get
                    Return "No System Generated UPC exists with code '{0}' for subcategory '{1}'. Survey definitions cannot be used for this subcategory until this UPC is created."
                End Get
            End Property
        End Class

        Public Class InformationalMessages
            ''' <summary>
            ''' {0} goes directly after "New UPC" without quotes, and {1} sits inside single quotes
            ''' after "package type". String.Format(text, "9", "Box") gives "New UPC 9 for package
            ''' type 'Box' was added."
            ''' </summary>
            Public Shared ReadOnly Property NewPackageTypeAdded As String
                Get
                    Return "New UPC {0} for package type '{1}' was added."
                End Get
            End Property
        End Class
    End Class

    ''' <summary>
    ''' Holds a single notice directly on the class, with no nested message groups.
    ''' </summary>
    Public Class ProcessPictures
        ''' <summary>
        ''' Returns only the wording. This class keeps no running flag, so deciding that the process
        ''' is already running is left to whoever shows the text.
        ''' </summary>
        Public Shared ReadOnly Property RestartProcess As String
            Get
                Return "This process is already running."
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Validation text for proxies. Several messages take the person's label as {0}, so the same
    ''' text can serve any role name passed in.
    ''' </summary>
    Public Class Proxy
        Public Class ValidationErrorMessages

            ''' <summary>
            ''' {0} comes before "First Name". String.Format(text, "Proxy 2") gives "Proxy 2 First
            ''' Name is a required field."
            ''' </summary>
            Public Shared ReadOnly Property ProxyFirstNameRequired As String
                Get
                    Return "{0} First Name is a required field."
                End Get
            End Property

            ''' <summary>
            ''' Same shape as ProxyFirstNameRequired, with the argument placed before "Last Name".
            ''' The blank line inside the getter does not change the returned value.
            ''' </summary>
            Public Shared ReadOnly Property ProxyLastNameRequired As String
                Get
                    Return "{0} Last Name is a required field."

                End Get
            End Property

            ''' <summary>
            ''' Fixed text with no placeholder, unlike the name messages above, so it always names
            ''' the Assigned Date field itself.
            ''' </summary>
            Public Shared ReadOnly Property AssignedDateRequired As String
                Get
                    Return "Assigned Date is a required field."
                End Get
            End Property

            Public Shared ReadOnly Property ActiveDateRequired As String
                Get
                    Return "Active Date is a required field."
                End Get
            End Property

            ''' <summary>
            ''' {0} is the field name placed after "Please enter". String.Format(text, "Active
            ''' Date") gives "Please enter Active Date greater than or equal to todays date." By its
            ''' wording, the rule accepts today itself.
            ''' </summary>
            Public Shared ReadOnly Property NotValidWithTodayDate As String
                Get
                    Return "Please enter {0} greater than or equal to todays date."
                End Get
            End Property

            ''' <summary>
            ''' States the ordering rule Assigned Date ≤ Active Date, so equal dates pass. {0} sits
            ''' after "for", so String.Format(text, "Proxy 1") gives "The Assigned Date for Proxy 1
            ''' must be less than or equal to the Active Date."
            ''' </summary>
            Public Shared ReadOnly Property ProxyAssignedDateMustBeLessThanOrEqualToActiveDate As String
                Get
                    Return "The Assigned Date for {0} must be less than or equal to the Active Date."
                End Get
            End Property
        End Class
    End Class

    ''' <summary>
    ''' Referral-contact text. Three messages sit directly on the class, with prompts and a deletion
    ''' notice in the nested PromptMessages and Notice classes.
    ''' </summary>
    Public Class ReferralContact

        Public Shared ReadOnly Property ReferralResult As String
            Get
                Return "Please Select Referral Result"
            End Get
        End Property
        ''' <summary>
        ''' Used when a chosen person is already on the referred list, which implies the list is
        ''' expected to hold each individual once.
        ''' </summary>
        Public Shared ReadOnly Property IndividualIsExists As String
            Get
                Return "Selected Individual(s) was already in Referred Individual(s) list."
            End Get
        End Property
        Public Shared ReadOnly Property IndividualItems As String
            Get
                Return "Individual is a required field."
            End Get
        End Property
        ''' <summary>
        ''' Holds a delete confirmation, and also the save success and failure texts, even though
        ''' those two report outcomes rather than ask a question.
        ''' </summary>
        Public Class PromptMessages

            Public Shared ReadOnly Property ReferralDetailDeleteConfirmation As String
                Get
                    Return "Do you want to delete the Referral Detail?"
                End Get
            End Property

            ''' <summary>
            ''' The property name is spelled "Conatct", so callers must use that exact spelling to
            ''' reach it.
            ''' </summary>
            Public Shared ReadOnly Property ReferralConatctDetailSave As String
                Get
                    Return "Referral Contact was saved successfully."
                End Get
            End Property

            Public Shared ReadOnly Property ReferralConatctDetailSaveFail As String
                Get
                    Return "Error while saving Referral Contact."
                End Get
            End Property
        End Class
        ''' <summary>
        ''' Holds a single deletion notice that takes an argument at the front.
        ''' </summary>
        Public Class Notice
            ''' <summary>
            ''' {0} is placed before " - ". String.Format(Deleted, "Ref 4") gives "Ref 4 - Referral
            ''' Contact was deleted successfully."
            ''' </summary>
            Public Shared ReadOnly Property Deleted As String
                Get
                    Return "{0} - Referral Contact was deleted successfully."
                End Get
            End Property
        End Class

    End Class

    ''' <summary>
    ''' Organization text: required-field errors, seven per-day hour checks, and website format in
    ''' ValidationErrorMessages, plus save outcomes in PromptMessages.
    ''' </summary>
    Public Class Organization
        Public Class ValidationErrorMessages
            ''' <summary>
            ''' Named after the field it guards rather than the failure, and the same pattern holds
            ''' for ReferralType and the weekday properties below.
            ''' </summary>
            Public Shared ReadOnly Property OrganizationName As String
                Get
                    Return "Organization Name is a required field."
                End Get
            End Property
            Public Shared ReadOnly Property ReferralType As String
                Get
                    Return "Referral Type is a required field."
                End Get
            End Property
            ''' <summary>
            ''' The seven weekday properties, Monday through Sunday, differ only in the day name. A
            ''' wording change must be made in all seven to keep them consistent. The rule they
            ''' state is that End must be strictly after Start, so equal times are rejected too.
            ''' </summary>
            Public Shared ReadOnly Property Monday As String
                Get
                    Return "Monday Hours of Operation: End time cannot be less than or equal to Start time."
                End Get
            End Property
            Public Shared ReadOnly Property Tuesday As String
                Get
                    Return "Tuesday Hours of Operation: End time cannot be less than or equal to Start time."
                End Get
            End Property
            Public Shared ReadOnly Property Wednesday As String
                Get
                    Return "Wednesday Hours of Operation: End time cannot be less than or equal to Start time."
                End Get
            End Property
            Public Shared ReadOnly Property Thursday As String
                Get
                    Return "Thursday Hours of Operation: End time cannot be less than or equal to Start time."
                End Get
            End Property
            Public Shared ReadOnly Property Friday As String
                Get
                    Return "Friday Hours of Operation: End time cannot be less than or equal to Start time."
                End Get
            End Property
            Public Shared ReadOnly Property Saturday As String
                Get
                    Return "Saturday Hours of Operation: End time cannot be less than or equal to Start time."
                End Get
            End Property
            Public Shared ReadOnly Property Sunday As String
                Get
                    Return "Sunday Hours of Operation: End time cannot be less than or equal to Start time."
                End Get
            End Property
            ''' <summary>
            ''' The text describes two accepted forms, with and without the scheme prefix. It only
            ''' describes the format; the text itself checks nothing.
            ''' </summary>
            Public Shared ReadOnly Property WebsiteURL As String
                Get
                    Return "Please enter a valid website URL in the format http://www.website.com or www.website.com"
                End Get
            End Property

        End Class
        Public Class PromptMessages
            ''' <summary>
            ''' {0} follows "Organization - ". String.Format(SaveSuccess, "North") gives
            ''' "Organization - North was saved successfully."
            ''' </summary>
            Public Shared ReadOnly Property SaveSuccess As String
                Get
                    Return "Organization - {0} was saved successfully."
                End Get
            End Property

            ''' <summary>
            ''' Takes the same single argument as SaveSuccess, so one name value can feed either
            ''' outcome.
            ''' </summary>
            Public Shared ReadOnly Property SaveFail As String
                Get
                    Return "Organization - {0} save failed."
                End Get
            End Property

        End Class

    End Class
    ''' <summary>
    ''' Product text. ValidationErrorMessages also holds the activation and deactivation
    ''' confirmation questions, and InformationalMessages holds save and status outcomes.
    ''' </summary>
    Public Class Product
        Public Class ValidationErrorMessages

            Public Shared ReadOnly Property ProductNameRequired As String
                Get
                    Return "Product Name is a required field."
                End Get
            End Property
            ''' <summary>
            ''' The property name says ProductType but the text names the field "Inventory Type".
            ''' The text is what users see.
            ''' </summary>
            Public Shared ReadOnly Property ProductTypeRequired As String
                Get
                    Return "Inventory Type is a required field."
                End Get
            End Property
            Public Shared ReadOnly Property DuplicatedProductName As String
                Get
                    Return "Product already exists in system."
                End Get
            End Property
            ''' <summary>
            ''' A yes/no confirmation question despite sitting under ValidationErrorMessages. It
            ''' pairs with DeactivationSuccess in InformationalMessages.
            ''' </summary>
            Public Shared ReadOnly Property Deactivation As String
                Get
                    Return "Are you sure you want to Deactivate this Product?"
                End Get
            End Property
            Public Shared ReadOnly Property Activation As String
                Get
                    Return "Are you sure you want to Activate this Product?"
                End Get
            End Property
            ''' <summary>
            ''' Returns the same words as
            ''' ProductInventory.ValidationErrorMessages.OrderNoItemsToAdd, but the two are separate
            ''' literals, so editing one leaves the other unchanged.
            ''' </summary>
            Public Shared ReadOnly Property AddedOrderItems As String
                Get
                    Return "No items to add."
                End Get
            End Property
            Public Shared ReadOnly Property Count As String
                Get
                    Return "Please enter quantity to add."
                End Get
            End Property
            Public Shared ReadOnly Property DateAddedToInventory As String
                Get
                    Return "Please check Date Added to Inventory."
                End Get
            End Property
            ''' <summary>
            ''' Matches ProductInventory's OrderItemName except for the capital N in "Name". The two
            ''' are independent literals.
            ''' </summary>
            Public Shared ReadOnly Property ItemName As String
                Get
                    Return "Item name cannot be blank."
                End Get
            End Property

            ''' <summary>
            ''' The name "Products" does not describe this text, which is about closing out an
            ''' unsaved order. Callers must still use the name as it stands.
            ''' </summary>
            Public Shared ReadOnly Property Products As String
                Get
                    Return "You cannot close out an order you have not yet saved."
                End Get
            End Property

            ''' <summary>
            ''' Stated rule: an MCH ID may belong to one product only. DupeCAPID below states the
            ''' same rule for CAP IDs.
            ''' </summary>
            Public Shared ReadOnly Property DupeMCHID As String
                Get
                    Return "MCH ID already taken by another product."
                End Get
            End Property

            Public Shared ReadOnly Property DupeCAPID As String
                Get
                    Return "CAP ID already taken by another product."
                End Get
            End Property

        End Class
        Public Class InformationalMessages

            ''' <summary>
            ''' The spelling "Faliure" in the sibling property name below must be matched exactly by
            ''' callers.
            ''' </summary>
            Public Shared ReadOnly Property ProductSaveSuccess As String
                Get
                    Return "Product was saved successfully."
                End Get
            End Property

            Public Shared ReadOnly Property ProductSaveFaliure As String
                Get
                    Return "Error occurred attempting to save product."
                End Get
            End Property
            ''' <summary>
            ''' Outcome text that follows the confirmation in ValidationErrorMessages.Deactivation;
            ''' ActivationSuccess pairs with Activation in the same way.
            ''' </summary>
            Public Shared ReadOnly Property DeactivationSuccess As String
                Get
                    Return "Product has been Deactivated successfully."
                End Get
            End Property
            Public Shared ReadOnly Property ActivationSuccess As String
                Get
                    Return "Product has been Activated successfully."
                End Get
            End Property

        End Class
    End Class

    ''' <summary>
    ''' Inventory text grouped by action: dispose, issue, reserve, return, transfer request and
    ''' order. ReturnProductItem adds its own notices for returns.
    ''' </summary>
    Public Class ProductInventory

        Public Class ValidationErrorMessages
            ''' <summary>
            ''' States that the count must be above zero. A row the user does not want disposed
            ''' should be removed from the grid rather than set to zero.
            ''' </summary>
            Public Shared ReadOnly Property DisposeCountGreaterThanZero As String
                Get
                    Return "Quantity of items to be dispose must be greater than zero.  Please remove items from grid if they should not be disposed."
                End Get
            End Property
            ''' <summary>
            ''' The upper bound is the row's quantity, so disposing exactly the full quantity is
            ''' allowed.
            ''' </summary>
            Public Shared ReadOnly Property DisposeCountGreaterThanAvailable As String
                Get
                    Return "Quantity of items to dispose cannot exceed the quantity."
                End Get
            End Property
            ''' <summary>
            ''' The issue texts start with the required family, items and expected return date, then
            ''' come two count checks.
            ''' </summary>
            Public Shared ReadOnly Property IssueFamilyRequired As String
                Get
                    Return "Please select a family to issue items to."
                End Get
            End Property

            Public Shared ReadOnly Property IssueProductItemsRequired As String
                Get
                    Return "Please select which Inventory Items to issue."
                End Get
            End Property

            Public Shared ReadOnly Property IssueExpectedReturnDateRequired As String
                Get
                    Return "Expected Return Date is required."
                End Get
            End Property
            ''' <summary>
            ''' Together with IssueCountLessAvailable this brackets the count as 0 &lt; count ≤
            ''' available. With 5 available, 5 passes, 0 hits this text and 6 hits the next one.
            ''' </summary>
            Public Shared ReadOnly Property IssueCountGreaterThanZero As String
                Get
                    Return "Quantity of items to be issued must be greater than zero.  Please remove items from grid if they should not be issued."
                End Get
            End Property
            Public Shared ReadOnly Property IssueCountLessAvailable As String
                Get
                    Return "Quantity of items to be issued cannot exceed the quantity available."
                End Get
            End Property
            ''' <summary>
            ''' The reserve texts mirror the issue ones, but have no return-date requirement.
            ''' </summary>
            Public Shared ReadOnly Property ReserveFamilyRequired As String
                Get
                    Return "Please select a family to reserve items for."
                End Get
            End Property
            Public Shared ReadOnly Property ReserveProductItemsRequired As String
                Get
                    Return "Please select which Inventory Items to reserve."
                End Get
            End Property
            Public Shared ReadOnly Property ReserveCountGreaterThanZero As String
                Get
                    Return "Quantity of items to be reserved must be greater than zero.  Please remove items from grid if they should not be reserved."
                End Get
            End Property
            ''' <summary>
            ''' Same upper bound as issuing: reserving may use up to, and including, the quantity
            ''' available.
            ''' </summary>
            Public Shared ReadOnly Property ReserveCountLessAvailable As String
                Get
                    Return "Quantity of items to be reserved cannot exceed the quantity available."
                End Get
            End Property
            ''' <summary>
            ''' The return texts add a required return status and a required actual return date
            ''' beyond what issue and reserve need.
            ''' </summary>
            Public Shared ReadOnly Property ReturnFamilyRequired As String
                Get
                    Return "Please select a Family to return Items from."
                End Get
            End Property
            Public Shared ReadOnly Property ReturnProductItemsRequired As String
                Get
                    Return "Please select which Inventory Items to return."
                End Get
            End Property
            Public Shared ReadOnly Property ReturnInventoryStatusRequired As String
                Get
                    Return "Inventory Return Status is required."
                End Get
            End Property
            Public Shared ReadOnly Property ReturnActualReturnDateRequired As String
                Get
                    Return "Actual Return Date is required."
                End Get
            End Property
            Public Shared ReadOnly Property ReturnCountGreaterThanZero As String
                Get
                    Return "Quantity of items to be returned must be greater than zero.  Please remove items from grid if they should not be returned."
                End Get
            End Property
            ''' <summary>
            ''' For returns the upper bound is the quantity issued, not the quantity available. With
            ''' 3 issued, returning 3 passes and 4 hits this text.
            ''' </summary>
            Public Shared ReadOnly Property ReturnCountLessThanIssued As String
                Get
                    Return "Quantity of items to return cannot exceed the quantity issued."
                End Get
            End Property
            ''' <summary>
            ''' The transfer request texts trace a chain of limits: requested ≤ on hand, approved ≤
            ''' requested and ≤ on hand, and received ≤ approved.
            ''' </summary>
            Public Shared ReadOnly Property TransferRequestProductValidation As String
                Get
                    Return "An Inventory Transfer Request cannot be processed with no product/s selected."
                End Get
            End Property
            Public Shared ReadOnly Property TransferRequestQuantityValidation As String
                Get
                    Return "You must enter a requested quantity for all Products."
                End Get
            End Property
            ''' <summary>
            ''' First link of the chain. With 10 on hand, a request of 10 passes and 11 hits this
            ''' text.
            ''' </summary>
            Public Shared ReadOnly Property TransferRequestExceedsQuantityValidation As String
                Get
                    Return "Requested quantity cannot be greater than the quantity on hand."
                End Get
            End Property

            Public Shared ReadOnly Property TransferRequestApprovedQuantityValidation As String
                Get
                    Return "You must enter an approved quantity for all Products."
                End Get
            End Property

            ''' <summary>
            ''' With 8 requested and 10 on hand, approving 8 passes. Approving 9 hits this text even
            ''' though 9 is within what is on hand.
            ''' </summary>
            Public Shared ReadOnly Property TransferRequestExceedsApprovedQuantityValidation As String
                Get
                    Return "Approved quantity cannot be greater than the quantity requested."
                End Get
            End Property
            ''' <summary>
            ''' This second cap on approval matters when stock has dropped since the request. With 8
            ''' requested and 6 on hand, approving 7 passes the requested check but hits this text.
            ''' </summary>
            Public Shared ReadOnly Property TransferRequestExceedsOnHandQuantityValidation As String
                Get
                    Return "Approved quantity cannot be greater than the quantity on hand."
                End Get
            End Property
            ''' <summary>
            ''' Last link of the chain. With 6 approved, receiving 6 passes and 7 hits this text.
            ''' </summary>
            Public Shared ReadOnly Property TransferRequestReceivedQuantityValidation As String
                Get
                    Return "Received quantity cannot be greater than Approved quantity."
                End Get
            End Property
            ''' <summary>
            ''' Used when every line's approved quantity is empty, so the text is about the whole
            ''' set of lines rather than any single line.
            ''' </summary>
            Public Shared ReadOnly Property TransferRequestAtLeastOneApprovedValidation As String
                Get
                    Return "All item approved quantities are empty."
                End Get
            End Property
            ''' <summary>
            ''' The order texts cover the product list, quantities, item names, serialized product
            ''' numbers, product active status, MCH items and per-family issuance limits.
            ''' </summary>
            Public Shared ReadOnly Property OrderAtLeastOneProduct As String
                Get
                    Return "Please add at least one Product to the order"
                End Get
            End Property
            Public Shared ReadOnly Property OrderProductQuantity As String
                Get
                    Return "You must enter Quantity Ordered for all Products."
                End Get
            End Property
            Public Shared ReadOnly Property OrderNoItemsToAdd As String
                Get
                    Return "No items to add."
                End Get
            End Property
            Public Shared ReadOnly Property OrderItemName As String
                Get
                    Return "Item Name cannot be blank."
                End Get
            End Property
            ''' <summary>
            ''' The property name mentions WIC, but the text names the field "State Inventory
            ''' Number". Like OrderProductManufacturerNumber, it applies to serialized products.
            ''' </summary>
            Public Shared ReadOnly Property OrderProductWICNumber As String
                Get
                    Return "Serialized Products must have a State Inventory Number."
                End Get
            End Property
            Public Shared ReadOnly Property OrderProductManufacturerNumber As String
                Get
                    Return "Serialized Products must have a Manufacturer Number."
                End Get
            End Property
            Public Shared ReadOnly Property OrderItemQuantity As String
                Get
                    Return "Please specify quantity for each item."
                End Get
            End Property
            ''' <summary>
            ''' {0} sits between "Product" and "is". String.Format(text, "Cot") gives "Product Cot
            ''' is not active and may not be ordered at this time."
            ''' </summary>
            Public Shared ReadOnly Property OrderActiveProducts As String
                Get
                    Return "Product {0} is not active and may not be ordered at this time."
                End Get
            End Property

            ''' <summary>
            ''' Redirects users to a menu path written out in the text. If those menu captions
            ''' change, this text has to be updated by hand.
            ''' </summary>
            Public Shared ReadOnly Property BreastPumpError As String
                Get
                    Return "Breast Pump and related accessories should be reserved through the Breast Pump Issuance page (select a family, then Family Services -> Breastfeeding Support -> Breast Pump Issuance)."
                End Get
            End Property
            Public Shared ReadOnly Property PastReturnDate As String
                Get
                    Return "Return date cannot be in the past."
                End Get
            End Property
            ''' <summary>
            ''' Stated rule: an MCH order may hold only products that have MCH item numbers; it
            ''' pairs with DupeMCHID under Product.
            ''' </summary>
            Public Shared ReadOnly Property NonMCHProductsInMCHOrder As String
                Get
                    Return "One or more products in the order do not have MCH Item numbers. Please ensure only Items with MCH numbers are in an MCH order."
                End Get
            End Property
            Public Shared ReadOnly Property MaxIssuanceError As String
                Get
                    Return "You have reached maximum family issuance for this product."
                End Get
            End Property
        End Class
        ''' <summary>
        ''' Issue and reserve each have a success and an error text. Transfer notices follow the
        ''' stages requested, fulfilled, received and closed, and there are also mailing-label,
        ''' family-selection and order-submission notices.
        ''' </summary>
        Public Class InformationalMessages
            Public Shared ReadOnly Property IssueSuccess As String
                Get
                    Return "Inventory Items were successfully issued."
                End Get
            End Property
            Public Shared ReadOnly Property IssueError As String
                Get
                    Return "There was an error issuing Inventory Items."
                End Get
            End Property
            Public Shared ReadOnly Property ReserveSuccess As String
                Get
                    Return "Inventory Items were successfully reserved."
                End Get
            End Property
            Public Shared ReadOnly Property ReserveError As String
                Get
                    Return "There was an error reserving Inventory Items."
                End Get
            End Property
            Public Shared ReadOnly Property TransferRequestSuccess As String
                Get
                    Return "Inventory Transfer has been requested successfully."
                End Get
            End Property

            Public Shared ReadOnly Property TransferFulfilledSuccess As String
                Get
                    Return "Inventory Transfer has been Fulfilled successfully."
                End Get
            End Property

            Public Shared ReadOnly Property TransferReceiveSuccess As String
                Get
                    Return "Inventory Transfer has been Received successfully."
                End Get
            End Property

            Public Shared ReadOnly Property TransferClosedSuccess As String
                Get
                    Return "Inventory Transfer has been Closed out successfully."
                End Get
            End Property

            Public Shared ReadOnly Property MailingLabel As String
                Get
                    Return "Mailing Label Print/Export Complete."
                End Get
            End Property
            Public Shared ReadOnly Property FamilySelectedSuccess As String
                Get
                    Return "Family selected successfully."
                End Get
            End Property
            Public Shared ReadOnly Property OrderSuccess As String
                Get
                    Return "Order has been Submitted successfully."
                End Get
            End Property
        End Class

        ''' <summary>
        ''' Nested inside ProductInventory, so its notices are reached as
        ''' StringTable.ProductInventory.ReturnProductItem.InformationalMessages.
        ''' </summary>
        Public Class ReturnProductItem
            Public Class InformationalMessages
                ''' <summary>
                ''' Despite the name, the text reports that nothing was found issued to the family,
                ''' which is the empty case for a return lookup.
                ''' </summary>
                Public Shared ReadOnly Property NoProductToIssueFound As String
                    Get
                        Return "No Inventory Items were found issued to this Family."
                    End Get
                End Property
                Public Shared ReadOnly Property ErrorProductReturn As String
                    Get
                        Return "There was an error in returning Inventory Items."
                    End Get
                End Property
                Public Shared ReadOnly Property ProductReturnSuccess As String
                    Get
                        Return "Inventory Items were successfully returned."
                    End Get
                End Property
                ''' <summary>
                ''' Refers to a single item, while ProductReturnSuccess above covers a completed
                ''' return of many.
                ''' </summary>
                Public Shared ReadOnly Property ProductItemRemoved As String
                    Get
                        Return "Inventory Item was removed successfully."
                    End Get
                End Property
            End Class
        End Class
    End Class
    ''' <summary>
    ''' Report-definition text, all of it validation: display name, name, report type and category
    ''' selection.
    ''' </summary>
    Public Class Reports
        Public Class ValidationErrorMessages
            ''' <summary>
            ''' The "blank or empty" wording covers both the empty string and whitespace-only input,
            ''' and NameBlank below does the same.
            ''' </summary>
            Public Shared ReadOnly Property DisplayNameBlank As String
                Get
                    Return "Display Name cannot be blank or empty."
                End Get
            End Property
            Public Shared ReadOnly Property NameBlank As String
                Get
                    Return "Name cannot be blank or empty."
                End Get
            End Property

            Public Shared ReadOnly Property NoReportTypeSelected As String
                Get
                    Return "A Report Type must be selected."
                End Get
            End Property

            ''' <summary>
            ''' Stated rule: one or more categories must be selected, so an empty selection gets
            ''' this text.
            ''' </summary>
            Public Shared ReadOnly Property NoReportCategories As String
                Get
                    Return "You must select at least one Report Category"
                End Get
            End Property
        End Class
    End Class

    ''' <summary>
    ''' Risk-factor assignment text. Validation covers system factors and empty selections, and the
    ''' informational texts cover defaults, saves, unassigning and presumptive certification.
    ''' </summary>
    Public Class RiskContact

        Public Class ValidationErrorMessages
            ''' <summary>
            ''' Together with CannotAssignSysRiskFactor, this states that system factors can be
            ''' neither removed nor assigned by hand.
            ''' </summary>
            Public Shared ReadOnly Property CannotRemoveSysRiskFactor As String
                Get
                    Return "Cannot Remove A System  Risk Factor."
                End Get
            End Property
            ''' <summary>
            ''' The two selection texts name different lists: removal works from the Assigned list
            ''' and assignment from the Available list.
            ''' </summary>
            Public Shared ReadOnly Property RemoveSelectionEmpty As String
                Get
                    Return "Please Select a Row from Assigned Risk Factor List First."
                End Get
            End Property
            Public Shared ReadOnly Property CannotAssignSysRiskFactor As String
                Get
                    Return "Cannot Assign A System Risk Factor."
                End Get
            End Property
            Public Shared ReadOnly Property AssignSelectionEmpty As String
                Get
                    Return "Please Select a Row from Available Risk Factor List First."
                End Get
            End Property
            ''' <summary>
            ''' Stated rule: the Assigned list must hold one or more factors before saving.
            ''' </summary>
            Public Shared ReadOnly Property AssignRiskFactorListEmpty As String
                Get
                    Return "Please Assign at least one Risk Factor to Assigned Risk Factors before saving."
                End Get
            End Property
        End Class

        Public Class InformationalMessages
            ''' <summary>
            ''' Tells the user that the system, not the user, added a factor to the Assigned list.
            ''' </summary>
            Public Shared ReadOnly Property DefaultRiskFactor As String
                Get
                    Return "Default Risk Factor added by System to Assigned Risk Factors."
                End Get
            End Property
            Public Shared ReadOnly Property RiskContactSaveSuccess As String
                Get
                    Return "Risk Factor(s) was saved successfully."
                End Get
            End Property
            Public Shared ReadOnly Property RiskContactSaveFaliure As String
                Get
                    Return "Error occurred attempting to save Risk Factors."
                End Get
            End Property
            ''' <summary>
            ''' Ends with a question, so it suits a yes/no dialog even though it sits in
            ''' InformationalMessages.
            ''' </summary>
            Public Shared ReadOnly Property RFDeleteConfirm As String
                Get
                    Return "Do you want to unassign the selected Risk Factor?"
                End Get
            End Property
            ''' <summary>
            ''' {0} starts the sentence, and the text ends in a yes/no question. String.Format(text,
            ''' "Pat") gives "Pat was already certified based on presumptive eligibility in the
            ''' past. Do you want to assign Risk 503?"
            ''' </summary>
            Public Shared ReadOnly Property AlreadyPresumptiveCertified As String
                Get
                    Return "{0} was already certified based on presumptive eligibility in the past. Do you want to assign Risk 503?"
                End Get
            End Property
        End Class
    End Class
    ''' <summary>
    ''' Scanning-dialog text: one error directly on the class, plus Fields, InformationMessages,
    ''' MessageBoxPrompt and ValidationErrorMessages. Note the nested group is named
    ''' InformationMessages here, not InformationalMessages as in other classes, and callers must
    ''' use that name.
    ''' </summary>
    Public Class Scanner
        ''' <summary>
        ''' A short, general failure text. The finer device outcomes are in InformationMessages,
        ''' under the Twain-prefixed names.
        ''' </summary>
        Public Shared ReadOnly Property EZTwainError As String
            Get
                Return "Unable to scan."
            End Get
        End Property
        ''' <summary>
        ''' Control captions, mostly in Label and Tooltip pairs sharing a prefix. PageSourceHeading,
        ''' DuplexSourceHeading, PdfFileLabel and PdfButtonLabel have no matching tooltip.
        ''' </summary>
        Public Class Fields
            Public Shared ReadOnly Property TitleLabel As String
                Get
                    Return "Title"
                End Get
            End Property
            Public Shared ReadOnly Property TitleTooltip As String
                Get
                    Return "Enter a title for the PDF document."
                End Get
            End Property
            Public Shared ReadOnly Property CommentLabel As String
                Get
                    Return "Comment"
                End Get
            End Property
            Public Shared ReadOnly Property CommentTooltip As String
                Get
                    Return "Enter any comments to associate with the PDF document."
                End Get
            End Property
            Public Shared ReadOnly Property ScannerLabel As String
                Get
                    Return "Scanner"
                End Get
            End Property
            Public Shared ReadOnly Property ScannerTooltip As String
                Get
                    Return "Select a scanner to use."
                End Get
            End Property
            ''' <summary>
            ''' Heading over the Feeder and Tray choices below, which are the two page sources
            ''' offered.
            ''' </summary>
            Public Shared ReadOnly Property PageSourceHeading As String
                Get
                    Return "Page Source"
                End Get
            End Property
            Public Shared ReadOnly Property FeederLabel As String
                Get
                    Return "Feeder"
                End Get
            End Property
            Public Shared ReadOnly Property FeederTooltip As String
                Get
                    Return "Select this option to scan pages using the scanner's automatic feeder."
                End Get
            End Property
            Public Shared ReadOnly Property TrayLabel As String
                Get
                    Return "Tray"
                End Get
            End Property
            Public Shared ReadOnly Property TrayTooltip As String
                Get
                    Return "Select this option to scan pages using the scanner's tray."
                End Get
            End Property
            ''' <summary>
            ''' Heading over the OneSided and TwoSided choices. Their labels read "Off" and "On", so
            ''' Off means front side only and On means both sides.
            ''' </summary>
            Public Shared ReadOnly Property DuplexSourceHeading As String
                Get
                    Return "Duplex Scanning"
                End Get
            End Property
            Public Shared ReadOnly Property OneSidedLabel As String
                Get
                    Return "Off"
                End Get
            End Property
            Public Shared ReadOnly Property OneSidedTooltip As String
                Get
                    Return "Select this option to scan the front side of each page."
                End Get
            End Property
            Public Shared ReadOnly Property TwoSidedLabel As String
                Get
                    Return "On"
                End Get
            End Property
            Public Shared ReadOnly Property TwoSidedTooltip As String
                Get
                    Return "Select this option to scan the front and back side of each page."
                End Get
            End Property
            ''' <summary>
            ''' The carousel tooltip lists preview, delete and reposition, which the Preview, Delete
            ''' Page and Move Page buttons below carry out.
            ''' </summary>
            Public Shared ReadOnly Property CarouselLabel As String
                Get
                    Return "Scanned Pages"
                End Get
            End Property
            Public Shared ReadOnly Property CarouselTooltip As String
                Get
                    Return "Select a scanned page to preview, delete, or reposition within the document."
                End Get
            End Property
            Public Shared ReadOnly Property ScanButtonLabel As String
                Get
                    Return "Scan Page(s)"
                End Get
            End Property
            Public Shared ReadOnly Property ScanButtonTooltip As String
                Get
                    Return "Click to scan pages."
                End Get
            End Property
            ''' <summary>
            ''' Rescan and Clear both remove every page. Rescan then scans again while Clear stops
            ''' there, matching the RescanPages and ClearPages prompts in MessageBoxPrompt.
            ''' </summary>
            Public Shared ReadOnly Property RescanButtonLabel As String
                Get
                    Return "Rescan Page(s)"
                End Get
            End Property
            Public Shared ReadOnly Property RescanButtonTooltip As String
                Get
                    Return "Click to delete all pages and scan again."
                End Get
            End Property
            Public Shared ReadOnly Property DeletePageButtonLabel As String
                Get
                    Return "Delete Page"
                End Get
            End Property
            Public Shared ReadOnly Property DeletePageButtonTooltip As String
                Get
                    Return "Click to delete the page selected."
                End Get
            End Property
            ''' <summary>
            ''' Left means toward the front of the document and Right means toward the back, as the
            ''' two tooltips state.
            ''' </summary>
            Public Shared ReadOnly Property MovePageLeftButtonLabel As String
                Get
                    Return "Move Page Left"
                End Get
            End Property
            Public Shared ReadOnly Property MovePageLeftButtonTooltip As String
                Get
                    Return "Click to move the page selected toward the front of the document."
                End Get
            End Property
            Public Shared ReadOnly Property MovePageRightButtonLabel As String
                Get
                    Return "Move Page Right"
                End Get
            End Property
            Public Shared ReadOnly Property MovePageRightButtonTooltip As String
                Get
                    Return "Click to move the page selected toward the back of the document."
                End Get
            End Property
            ''' <summary>
            ''' Preview works on the selected page, while PreviewPagesButtonLabel further down
            ''' ("Preview Document") covers all pages.
            ''' </summary>
            Public Shared ReadOnly Property PreviewPageButtonLabel As String
                Get
                    Return "Preview"
                End Get
            End Property
            Public Shared ReadOnly Property PreviewPageButtonTooltip As String
                Get
                    Return "Click to preview the selected scanned page as a PDF document."
                End Get
            End Property
            Public Shared ReadOnly Property ScanPageLabel As String
                Get
                    Return "Selected Scanned Page"
                End Get
            End Property
            Public Shared ReadOnly Property ScanPageTooltip As String
                Get
                    Return "Displays a full size view of the page selected."
                End Get
            End Property
            Public Shared ReadOnly Property ClearPagesButtonLabel As String
                Get
                    Return "Clear Pages"
                End Get
            End Property
            Public Shared ReadOnly Property ClearPagesButtonTooltip As String
                Get
                    Return "Click to delete all pages (not just the one selected)."
                End Get
            End Property
            Public Shared ReadOnly Property PreviewPagesButtonLabel As String
                Get
                    Return "Preview Document"
                End Get
            End Property
            Public Shared ReadOnly Property PreviewPagesButtonTooltip As String
                Get
                    Return "Click to preview all pages as a PDF document."
                End Get
            End Property
            ''' <summary>
            ''' Per its tooltip, Save writes every page as one PDF and also closes the popup, while
            ''' Cancel closes it without saving.
            ''' </summary>
            Public Shared ReadOnly Property SaveButtonLabel As String
                Get
                    Return "Save"
                End Get
            End Property
            Public Shared ReadOnly Property SaveButtonTooltip As String
                Get
                    Return "Click to save all pages as a PDF document and dismiss the popup."
                End Get
            End Property
            Public Shared ReadOnly Property CancelButtonLabel As String
                Get
                    Return "Cancel"
                End Get
            End Property
            Public Shared ReadOnly Property CancelButtonTooltip As String
                Get
                    Return "Click to cancel the scan and dismiss the popup without saving."
                End Get
            End Property
            ''' <summary>
            ''' The PDF file pair offers a second source besides scanning, which
            ''' ScannedDocumentRequired in ValidationErrorMessages accepts as an alternative.
            ''' </summary>
            Public Shared ReadOnly Property PdfFileLabel As String
                Get
                    Return "PDF File Name"
                End Get
            End Property
            Public Shared ReadOnly Property PdfButtonLabel As String
                Get
                    Return "Select PDF File"
                End Get
            End Property
        End Class
        ''' <summary>
        ''' Cancel confirmation text and a title, followed by device outcome texts whose names start
        ''' with Twain.
        ''' </summary>
        Public Class InformationMessages
            ''' <summary>
            ''' CancelMessageText is the body and CancelMessageTitle below is the caption for the
            ''' same dialog.
            ''' </summary>
            Public Shared ReadOnly Property CancelMessageText As String
                Get
                    Return "Are you sure you want to cancel scanning?"
                End Get
            End Property
            Public Shared ReadOnly Property CancelMessageTitle As String
                Get
                    Return "Cancel Scanning?"
                End Get
            End Property

            Public Shared ReadOnly Property TwainFailure As String
                Get
                    Return "The requested action failed."
                End Get
            End Property
            ''' <summary>
            ''' Separates an empty feeder from TwainNoPagesScanned, which reports that a scan
            ''' finished without any pages.
            ''' </summary>
            Public Shared ReadOnly Property TwainNoPagesFound As String
                Get
                    Return "No pages were detected in the feeder."
                End Get
            End Property
            Public Shared ReadOnly Property TwainNoPagesScanned As String
                Get
                    Return "No pages were scanned."
                End Get
            End Property
            ''' <summary>
            ''' The device-state texts cover a scanner that was not found, a scanner out of memory,
            ''' and an error raised during an action.
            ''' </summary>
            Public Shared ReadOnly Property TwainDeviceOffline As String
                Get
                    Return "The Scanner was not detected."
                End Get
            End Property
            Public Shared ReadOnly Property TwainDeviceOutOfMemory As String
                Get
                    Return "The Scanner did not have enough memory to perform the requested action."
                End Get
            End Property
            Public Shared ReadOnly Property TwainDeviceExceptionOccured As String
                Get
                    Return "The Scanner encountered an error while performing the requested action."
                End Get
            End Property

        End Class
        ''' <summary>
        ''' Body and caption pairs for dialogs. The caption names are not uniform: DeleteMessage
        ''' pairs with DeleteMessageTitle, while DeletePageMessage pairs with DeletePageTitle.
        ''' </summary>
        Public Class MessageBoxPrompt
            Public Shared ReadOnly Property DeleteMessage As String
                Get
                    Return "Are you sure you want to delete?"
                End Get
            End Property
            Public Shared ReadOnly Property DeleteMessageTitle As String
                Get
                    Return "Delete?"
                End Get
            End Property
            ''' <summary>
            ''' The only prompt here that continues work rather than deleting it; it pairs with
            ''' ContinueMessageTitle.
            ''' </summary>
            Public Shared ReadOnly Property ContinueMessage As String
                Get
                    Return "Do you want to scan another page into the current document?"
                End Get
            End Property
            Public Shared ReadOnly Property ContinueMessageTitle As String
                Get
                    Return "Continue Scanning?"
                End Get
            End Property
            Public Shared ReadOnly Property DeletePageMessage As String
                Get
                    Return "Do you want to delete the page from the current document?"
                End Get
            End Property
            Public Shared ReadOnly Property DeletePageTitle As String
                Get
                    Return "Delete Page?"
                End Get
            End Property
            Public Shared ReadOnly Property ClearPagesMessage As String
                Get
                    Return "Do you want to delete all pages from the current document?"
                End Get
            End Property
            Public Shared ReadOnly Property ClearPagesTitle As String
                Get
                    Return "Delete Pages?"
                End Get
            End Property
            Public Shared ReadOnly Property RescanPagesMessage As String
                Get
                    Return "Do you want to delete all pages from the current document and scan again?"
                End Get
            End Property
            Public Shared ReadOnly Property RescanPagesTitle As String
                Get
                    Return "Rescan Pages?"
                End Get
            End Property
        End Class
        ''' <summary>
        ''' Required title and scanner, a PDF size limit, and a requirement for either a PDF file or
        ''' a scanned document.
        ''' </summary>
        Public Class ValidationErrorMessages
            Public Shared ReadOnly Property TitleRequired As String
                Get
                    Return "Title is a required field."
                End Get
            End Property
            Public Shared ReadOnly Property ScannerRequired As String
                Get
                    Return "Scanner is a required field."
                End Get
            End Property

            ''' <summary>
            ''' Takes two numbers in megabytes, with "MB" already in the text. String.Format(text,
            ''' 12, 10) gives "The PDF file size 12MB exceeds maximum files size 10MB." The first
            ''' argument is the actual size and the second is the limit.
            ''' </summary>
            Public Shared ReadOnly Property PDFFileSizeTooLarge As String
                Get
                    Return "The PDF file size {0}MB exceeds maximum files size {1}MB."
                End Get
            End Property

            ''' <summary>
            ''' Either source satisfies the rule: a chosen PDF file or a scanned document.
            ''' </summary>
            Public Shared ReadOnly Property ScannedDocumentRequired As String
                Get
                    Return "A PDF file or scanned document is required."
                End Get
            End Property
        End Class
    End Class
    ''' <summary>
    ''' Search-screen messages placed directly on the class with no nested groups, reached as
    ''' StringTable.SearchApprovedFood.
    ''' </summary>
    Public Class SearchApprovedFood
        ''' <summary>
        ''' The name Description does not match the text. The rule it states is that one of the two
        ''' search fields must be filled, and either one is enough.
        ''' </summary>
        Public Shared ReadOnly Property Description As String
            Get
                Return "Please Enter Either Food Category or Food Subcategory."
            End Get
        End Property
        Public Shared ReadOnly Property SelectItem As String
            Get
                Return "Please Select Item From Grid."
            End Get
        End Property
        ''' <summary>
        ''' Covers the empty result case, as opposed to SelectItem, which applies when results exist
        ''' but no row is chosen.
        ''' </summary>
        Public Shared ReadOnly Property EmptyResult As String
            Get
                Return "No Records Found with the Search Criteria."
            End Get
        End Property
    End Class
    Partial Public Class Security
        ''' <summary>
        ''' "FieldName" is a plain word, not a {0} placeholder, so String.Format returns the text
        ''' unchanged. Putting a real field name in needs a text replacement such as String.Replace.
        ''' </summary>
        Public Shared ReadOnly Property EmptyField As String
            Get
                Return "Please enter the value in FieldName."
            End Get
        End Property
        ''' <summary>
        ''' Login outcome texts. Several contain bare words (FailedAttempts,
        ''' ReattemptWaitPeriodInMinutes, PasswordExpiryDate) that only a text replacement can
        ''' change, since none of them is a {n} placeholder.
        ''' </summary>
        Public Class LoginValidationStatusMessage
            Public Shared ReadOnly Property InvalidSecurityQuestion As String
                Get
                    ' "/n" stays as two literal characters because Visual Basic string literals
                    ' have no escape sequences. Any line break must come from whatever handles the
                    ' text. "FailedAttempts" is a bare word, as in InvalidPassword below.
                    Return "Security Question Response is invalid, please check your response. /nAfter FailedAttempts more failed attempts, your account will be locked out."
                End Get
            End Property
            ''' <summary>
            ''' The account-state texts distinguish an unknown user, a deactivated account, a
            ''' lockout, and an account whose start date is in the future.
            ''' </summary>
            Public Shared ReadOnly Property UserDoesNotExists As String
                Get
                    Return "User account doesn't exist, please check your User Id."
                End Get
            End Property
            Public Shared ReadOnly Property AccountDeActivated As String
                Get
                    Return "Account is deactivated. Please contact System Administrator."
                End Get
            End Property
            ''' <summary>
            ''' Shares the ReattemptWaitPeriodInMinutes word with AccountLockedOut below. This one
            ''' describes an account that is already locked, and that one reports that the lockout
            ''' has just happened.
            ''' </summary>
            Public Shared ReadOnly Property AccountLockOutWaitTimeNotice As String
                Get
                    Return "Account is in locked out status, please wait for at least ReattemptWaitPeriodInMinutes minutes and try again."
                End Get
            End Property
            Public Shared ReadOnly Property InvalidPassword As String
                Get
                    Return "Username and Password don't match, please check your password. /nAfter FailedAttempts more failed attempts, your account will be locked out."
                End Get
            End Property
            Public Shared ReadOnly Property AccountLockedOut As String
                Get
                    Return "Your account was locked out, please wait for at least ReattemptWaitPeriodInMinutes minutes and try again."
                End Get
            End Property
            ''' <summary>
            ''' Uses the same "has to be changed" pattern as the expiry texts below, but applies to
            ''' a first login rather than to an expired password.
            ''' </summary>
            Public Shared ReadOnly Property FirstTimeLogin As String
                Get
                    Return "Password has to be changed at first time login."
                End Get
            End Property
            ''' <summary>
            ''' The expiry texts cover three cases: some days left, expiring today, and already
            ''' expired. Replacing the bare word with "3" gives "...expiring within 3 Days." The
            ''' zero-day case uses PasswordExpiringToday instead.
            ''' </summary>
            Public Shared ReadOnly Property PasswordExpiryNotification As String
                Get
                    Return "Your account password is expiring within PasswordExpiryDate Days. Please change your password."
                End Get
            End Property
            Public Shared ReadOnly Property PasswordAlreadyExpired As String
                Get
                    Return "Your account password has been expired, please change your password."
                End Get
            End Property
            Public Shared ReadOnly Property PasswordExpiringToday As String
                Get
                    Return "Your account password is expiring today, please change your password."
                End Get
            End Property
            ''' <summary>
            ''' The name says more than one clinic, but the text is only a selection prompt.
            ''' NoClinicsAssociated below covers the case of no clinics.
            ''' </summary>
            Public Shared ReadOnly Property MoreThanOneClinicAssociated As String
                Get
                    Return "Please select a clinic."
                End Get
            End Property
            Public Shared ReadOnly Property NoClinicsAssociated As String
                Get
                    Return "There are no roles/clinics assigned, please contact system administrator."
                End Get
            End Property
            ''' <summary>
            ''' The access texts deny external vendors and external participants by type.
            ''' AccessDeniedForExternalUsers states which user types may log in.
            ''' </summary>
            Public Shared ReadOnly Property AccessDeniedForExternalVendor As String
                Get
                    Return "Access is denied for External Vendor User Type, please contact system administrator."
                End Get
            End Property
            Public Shared ReadOnly Property AccessDeniedForExternalParticipant As String
                Get
                    Return "Access is denied for External Participant User Type, please contact system administrator."
                End Get
            End Property
            Public Shared ReadOnly Property AccessDeniedForExternalUsers As String
                Get
                    Return "Users of Type 'WIC Staff' and 'System User' can only login to the system, please contact system administrator."
                End Get
            End Property
            Public Shared ReadOnly Property AccountSetToStartInFuture As String
                Get
                    Return "Account Start Date is set to future date, Please Contact System Administrator."
                End Get
            End Property
        End Class
        ''' <summary>
        ''' Change-password outcomes: empty fields, mismatch, wrong current password, reuse, rule
        ''' failure and success.
        ''' </summary>
        Public Class ChangePassword
            Public Shared ReadOnly Property PasswordFieldsEmpty As String
                Get
                    Return "Password fields cannot be empty, please fill all the mandatory fields and try again."
                End Get
            End Property
            Public Shared ReadOnly Property NewAndConfirmDoesNotMatch As String
                Get
                    Return "New Password and Confirm Password doesn't match."
                End Get
            End Property
            Public Shared ReadOnly Property InValidCurrentPassword As String
                Get
                    Return "Invalid Current Password, please try again."
                End Get
            End Property
            ''' <summary>
            ''' Tied to the unique-password period set in UserTypeSecurityConfiguration; a password
            ''' reused inside that period gets this text.
            ''' </summary>
            Public Shared ReadOnly Property PasswordIsAlreadyUsedInUniquePeriod As String
                Get
                    Return "The New Password is already used once, so please try with a different one."
                End Get
            End Property
            Public Shared ReadOnly Property DoesNotSatisfyPasswordRule As String
                Get
                    Return "Password didn't comply with password rules. Please try again."
                End Get
            End Property
            Public Shared ReadOnly Property PasswordChanged As String
                Get
                    Return "Password was changed successfully."
                End Get
            End Property
        End Class
        Partial Public Class UserTypeSecurityConfiguration
            ''' <summary>
            ''' The settings texts fall into two kinds. Some require a value greater than zero
            ''' (expiration, unique period, timeout, auto deactivation, reset expiration, login
            ''' attempts, minimum characters), and others only require that a value be entered.
            ''' </summary>
            Public Shared ReadOnly Property PasswordExpirationPeriod As String
                Get
                    Return "Password Expiration Period is a required field and value should be greater than zero."
                End Get
            End Property
            Public Shared ReadOnly Property PasswordExpirationNotification As String
                Get
                    Return "Password Expiration Notification is a required field."
                End Get
            End Property
            ''' <summary>
            ''' Required only, with no stated lower bound, unlike the periods that must be greater
            ''' than zero.
            ''' </summary>
            Public Shared ReadOnly Property LoginReattemptWaitPeriod As String
                Get
                    Return "Login Reattempt Wait Period is a required field."
                End Get
            End Property
            Public Shared ReadOnly Property UniquePasswordPeriod As String
                Get
                    Return "Unique Password Period is a required field and value should be greater than zero."
                End Get
            End Property
            Public Shared ReadOnly Property ApplicationTimeoutPeriod As String
                Get
                    Return "Application Timeout Period is a required field and value should be greater than zero."
                End Get
            End Property
            Public Shared ReadOnly Property AccountAutoDeactivationPeriod As String
                Get
                    Return "Account Auto Deactivation Period is a required field and value should be greater than zero."
                End Get
            End Property
            Public Shared ReadOnly Property ResetPasswordExpiration As String
                Get
                    Return "Reset Password Expiration is a required field and value should be greater than zero."
                End Get
            End Property
            Public Shared ReadOnly Property MaximumLoginAttempts As String
                Get
                    Return "Maximum Login Attempts is a required field and value should be greater than zero."
                End Get
            End Property
            Public Shared ReadOnly Property MinimumCharacters As String
                Get
                    Return "Minimum Number of Characters is a required field and value should be greater than zero."
                End Get
            End Property
            ''' <summary>
            ''' States the strict rule Maximum &gt; Minimum. With a minimum of 8, a maximum of 8 is
            ''' rejected and 9 passes.
            ''' </summary>
            Public Shared ReadOnly Property MaximumCharacters As String
                Get
                    Return "Maximum Number of Characters is a required field and value should be greater than Minimum Number of Characters."
                End Get
            End Property
            ''' <summary>
            ''' The three minimum-count texts for uppercase, numeric and special characters require
            ''' a value but set no lower bound, so zero is not ruled out by their wording.
            ''' </summary>
            Public Shared ReadOnly Property MinimumUppercase As String
                Get
                    Return "Minimum Number of Uppercase Characters is a required field."
                End Get
            End Property
            Public Shared ReadOnly Property MinimumNumeric As String
                Get
                    Return "Minimum Number of Numeric Characters is a required field."
                End Get
            End Property
            Public Shared ReadOnly Property MinimumSpecial As String
                Get
                    Return "Minimum Number of Special Characters is a required field."
                End Get
            End Property
            ''' <summary>
            ''' States that the total length minimum must cover the required character classes. With
            ''' 2 uppercase, 2 numeric and 1 special the sum is 5, so a minimum of 8 passes and 4
            ''' gets this text.
            ''' </summary>
            Public Shared ReadOnly Property MinimumCharactersInValid As String
                Get
                    Return "Minimum Number of Characters should be greater than or equal to Total number of Uppercase, Numeric and Special characters."
                End Get
            End Property
        End Class
    End Class
End Class
