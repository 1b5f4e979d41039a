' Supplies the fixed user-facing texts for vendor screens. These cover field validation errors,
' alert errors and prompts, save results, communication-sending results and SMTP setup errors, and
' owner and termination confirmations. Every member is a Shared ReadOnly property whose getter
' returns a string literal, so no state is shared and no call order matters. Texts that contain
' {n} placeholders are composite-format templates. A caller must pass at least one more argument
' than the highest index, or String.Format throws a FormatException. Because the nested classes
' are Partial, other declarations of the same class names merge with these at compile time.
Partial Public Class StringTable
    Partial Public Class Vendor
        Partial Public Class ValidationErrorMessages
            ''' <summary>
            ''' Success message for tip report export
            ''' </summary>
            Public Shared ReadOnly Property TIpReport As String
                Get
                    ' This is a success notice for an export even though it sits among validation
                    ' errors, and it takes no arguments.
                    Return ("Selected report was exported successfully.")
                End Get
            End Property
            ''' <summary>
            ''' Vendor Name is required.
            ''' </summary>
            Public Shared ReadOnly Property VendorName As String
                Get
                    ' This and most of the required-field texts that follow name one field and
                    ' contain no braces, so they can be shown directly without String.Format.
                    Return ("Vendor Name is required.")
                End Get
            End Property

            ''' <summary>
            ''' FederalTaxID  Required.
            ''' </summary>
            Public Shared ReadOnly Property FederalTaxID As String
                Get
                    Return ("Federal Tax ID is required.")
                End Get
            End Property

            ''' <summary>
            ''' FederalTaxID must be 9 digits without dashes (-) and alphabets.
            ''' </summary>
            Public Shared ReadOnly Property FederalTaxIDFormat As String
                Get
                    ' The stated format is exactly nine characters with no dashes. For example,
                    ' "12-3456789" has ten characters and a dash and breaks both parts, while
                    ' "123456789" meets both.
                    Return ("Federal Tax ID must be nine(9) characters long and have no dashes(-).")
                End Get
            End Property

            ''' <summary>
            ''' State tax id Required.
            ''' </summary>
            Public Shared ReadOnly Property StateTaxID As String
                Get
                    ' The state tax ID has only this required-field text, while the federal one
                    ' also has the format text above.
                    Return ("State Tax ID is required.")
                End Get
            End Property

            ''' <summary>
            ''' Sale Type is Required.
            ''' </summary>
            Public Shared ReadOnly Property SaleType As String
                Get
                    ' Asks the user to choose one of two sale types, Actual or Projected, instead
                    ' of naming a single missing field like its neighbours.
                    Return ("Please select sale type of Actual/Projected.")
                End Get
            End Property

            ''' <summary>
            ''' SNAP ID is required.
            ''' </summary>
            Public Shared ReadOnly Property SNAPID As String
                Get
                    Return ("SNAP ID is required.")
                End Get
            End Property

            ''' <summary>
            ''' StoreType is Required.
            ''' </summary>
            Public Shared ReadOnly Property StoreType As String
                Get
                    Return ("Store Type is required.")
                End Get
            End Property

            ''' <summary>
            ''' Contact title Required.
            ''' </summary>
            Public Shared ReadOnly Property Title As String
                Get
                    ' The contact and address texts from here through State each follow one
                    ' pattern, "<field> is required.", and take no argument.
                    Return ("Contact Title is required.")
                End Get
            End Property

            ''' <summary>
            ''' Contact FirstName Required.
            ''' </summary>
            Public Shared ReadOnly Property FirstName As String
                Get
                    Return ("First Name is required.")
                End Get
            End Property

            ''' <summary>
            ''' Contact LastName Required.
            ''' </summary>
            Public Shared ReadOnly Property LastName As String
                Get
                    Return ("Last Name is required.")
                End Get
            End Property

            ''' <summary>
            ''' Phone Number Required.
            ''' </summary>
            Public Shared ReadOnly Property PhoneNumber As String
                Get
                    Return ("Phone Number is required.")
                End Get
            End Property

            ''' <summary>
            ''' Address Required.
            ''' </summary>
            Public Shared ReadOnly Property Address As String
                Get
                    Return ("Address is required.")
                End Get
            End Property

            ''' <summary>
            ''' ZipCode Required.
            ''' </summary>
            Public Shared ReadOnly Property ZipCode As String
                Get
                    Return ("ZipCode is required.")
                End Get
            End Property

            ''' <summary>
            ''' County Required.
            ''' </summary>
            Public Shared ReadOnly Property County As String
                Get
                    Return ("County is required.")
                End Get
            End Property

            ''' <summary>
            ''' City Required.
            ''' </summary>
            Public Shared ReadOnly Property City As String
                Get
                    Return ("City is required.")
                End Get
            End Property

            ''' <summary>
            ''' State Required.
            ''' </summary>
            Public Shared ReadOnly Property State As String
                Get
                    Return ("State is required.")
                End Get
            End Property

            ''' <summary>
            ''' Ownership percentage Required
            ''' </summary>
            Public Shared ReadOnly Property PercentOwned As String
                Get
                    ' Ownership has two related texts: this one for an empty percentage, and
                    ' OwnershipDoesNotAddUp for owner percentages whose total is not 100.
                    Return ("Percent Owned is required.")
                End Get
            End Property

            Public Shared ReadOnly Property NormalShoppingRadius As String
                Get
                    Return ("Normal Shopping Radius is required.")
                End Get
            End Property

            ''' <summary>
            ''' Three texts cover opening hours: this one for days with no hours,
            ''' HoursOfOperationEndTime for an end before the start, and HoursRequiredForDay for one
            ''' missing time on a named day.
            ''' </summary>
            Public Shared ReadOnly Property HoursOfOperation As String
                Get
                    Return ("Hours of operation are required for each day of the week.")
                End Get
            End Property
            ''' <summary>
            ''' Hours Of Operation
            ''' </summary>
            Public Shared ReadOnly Property HoursOfOperationEndTime As String
                Get
                    Return ("End hours cannot be before the start hours.")
                End Get
            End Property
            ''' <summary>
            ''' Hours of required for each day
            ''' </summary>
            Public Shared ReadOnly Property HoursRequiredForDay As String
                Get
                    ' Takes two arguments in order, the kind of time and then the day.
                    ' String.Format(HoursRequiredForDay, "Start", "Monday") gives "Start time is
                    ' required for Monday.", and passing only one argument throws a
                    ' FormatException.
                    Return ("{0} time is required for {1}.")
                End Get
            End Property
            ''' <summary>
            ''' Total sales required
            ''' </summary>
            Public Shared ReadOnly Property TotalSales As String
                Get
                    ' Asks for at least one of the two sales totals, while SalesTotals below
                    ' states how the two totals must compare.
                    Return ("You must enter either Total SNAP sales or Total Food Sales.")
                End Get
            End Property
            ''' <summary>
            ''' Sale Amount
            ''' </summary>
            Public Shared ReadOnly Property SalesTotals As String
                Get
                    ' The stated rule is that SNAP sales must be no greater than food sales. For
                    ' example, 5,000 SNAP against 4,000 food breaks it, and 4,000 against 5,000
                    ' does not.
                    Return ("Total SNAP Sales cannot be greater than Total Food Sales.")
                End Get
            End Property
            ''' <summary>
            ''' sale year Required
            ''' </summary>
            Public Shared ReadOnly Property SalesYear As String
                Get
                    ' The wording requires a year before the current one, so the current year
                    ' itself also gets this text. RequiredSalesYear below covers an empty year.
                    Return ("Sales year must be a prior year.")
                End Get
            End Property
            ''' <summary>
            ''' Year required
            ''' </summary>
            Public Shared ReadOnly Property RequiredSalesYear As String
                Get
                    Return ("Sales year is required.")
                End Get
            End Property
            ''' <summary>
            ''' corporation required
            ''' </summary>
            Public Shared ReadOnly Property Corporation As String
                Get
                    Return ("You must select a parent corporation.")
                End Get
            End Property
            ''' <summary>
            ''' Peer group name required
            ''' </summary>
            Public Shared ReadOnly Property PeerGroupName As String
                Get
                    ' PeerGroupName covers an empty name and DuplicatePeerGroupName below covers a
                    ' name already in use. SelectPeerGroup further down is for choosing an
                    ' existing group.
                    Return ("You must enter a Peer Group Name.")
                End Get
            End Property

            ''' <summary>
            ''' Peer group name already exists
            ''' </summary>
            Public Shared ReadOnly Property DuplicatePeerGroupName As String
                Get
                    ' {0} receives the peer group name, so String.Format(DuplicatePeerGroupName,
                    ' "Urban") gives "Peer Group Urban already exists.".
                    Return ("Peer Group {0} already exists.")
                End Get
            End Property

            ''' <summary>
            ''' Effective date required
            ''' </summary>
            Public Shared ReadOnly Property RequiredEffectiveDate As String
                Get
                    Return ("You must enter an Effective Date.")
                End Get
            End Property
            ''' <summary>
            ''' Effective date earlier than today
            ''' </summary>
            Public Shared ReadOnly Property InvalidEffectiveDate As String
                Get
                    ' The wording allows today itself, so only a date before today gets this text.
                    ' InvalidExpirationDate below states the same rule for the expiration date.
                    Return ("Effective Date cannot be earlier than today.")
                End Get
            End Property
            ''' <summary>
            ''' Expiration date error message
            ''' </summary>
            Public Shared ReadOnly Property InvalidExpirationDate As String
                Get
                    Return ("Expiration Date cannot be earlier than today.")
                End Get
            End Property

            Public Shared ReadOnly Property ExpirationRequired As String
                Get
                    ' Covers an empty expiration date, while InvalidExpirationDate above covers
                    ' one that is earlier than today.
                    Return "Expiration date is a required field."
                End Get
            End Property
            ''' <summary>
            ''' Duplicate priority values
            ''' </summary>
            Public Shared ReadOnly Property DuplicatePriorityValues As String
                Get
                    ' Priority entries follow two rules: no two settings may share a value (this
                    ' text), and every setting needs a value (PriorityValues below). For example,
                    ' priorities 1, 2, 2 break the first rule.
                    Return ("You have entered duplicate priority values.")
                End Get
            End Property
            ''' <summary>
            ''' All priority values required
            ''' </summary>
            Public Shared ReadOnly Property PriorityValues As String
                Get
                    Return ("You must entered a priority value for all settings.")
                End Get
            End Property
            ''' <summary>
            ''' Pee group reuired
            ''' </summary>
            Public Shared ReadOnly Property SelectPeerGroup As String
                Get
                    Return ("You must select a Peer Group.")
                End Get
            End Property
            ''' <summary>
            '''  reason required
            ''' </summary>
            Public Shared ReadOnly Property OtherOverrideReason As String
                Get
                    ' Takes no argument, so the text names no particular reason field.
                    Return ("You must provide an override reason.")
                End Get
            End Property

            ''' <summary>
            ''' Vendor Range Criteria
            ''' </summary>
            Public Shared ReadOnly Property RangeCriteria As String
                Get
                    ' {0} names the value and {1} the value it may not exceed.
                    ' String.Format(RangeCriteria, "Minimum", "Maximum") gives "Minimum cannot be
                    ' higher then Maximum.", and supplying only one argument throws a
                    ' FormatException.
                    Return "{0} cannot be higher then {1}."
                End Get
            End Property


            ''' <summary>
            ''' Formula supplier name required
            ''' </summary>
            Public Shared ReadOnly Property FormulaSupplier As String
                Get
                    ' FormulaSupplier and GrocerySupplier below share one wording and differ only
                    ' in the supply they name.
                    Return ("Primary source of formula is required field.")
                End Get
            End Property
            ''' <summary>
            ''' Grocery supplier name required
            ''' </summary>
            Public Shared ReadOnly Property GrocerySupplier As String
                Get
                    Return ("Primary source of Grocery is required field.")
                End Get
            End Property

            ''' <summary>
            ''' High-risk reasons follow two rules: at least one must be chosen (this text), and
            ''' every mandatory reason must be among those chosen (MandatoryHighRiskReasonRequired
            ''' below).
            ''' </summary>
            Public Shared ReadOnly Property HighRiskReasonRequired As String
                Get
                    Return "You must select at least one high risk reason."
                End Get
            End Property

            Public Shared ReadOnly Property CommentsRequired As String
                Get
                    Return "You must enter a comment."
                End Get
            End Property

            Public Shared ReadOnly Property MandatoryHighRiskReasonRequired As String
                Get
                    ' The {0} inside the single quotes receives the reason's name and the quotes
                    ' stay in the output, so "Price" gives "High Risk Reason 'Price' is
                    ' mandatory.".
                    Return "High Risk Reason '{0}' is mandatory."
                End Get
            End Property

            ''' <summary>
            ''' Required field
            ''' </summary>
            Public Shared ReadOnly Property RiskSettingThresholdRequired As String
                Get
                    ' The three risk-setting texts take one {0} argument, the setting's name,
                    ' placed before "Threshold" or "Weight". For example, "Redemption" gives
                    ' "Redemption Threshold is a required field.".
                    Return "{0} Threshold is a required field."
                End Get
            End Property

            ''' <summary>
            ''' Threshold range
            ''' </summary>
            Public Shared ReadOnly Property RiskSettingThresholdBetween As String
                Get
                    ' The range is stated as 0 to 100, so a threshold of 120 or -5 gets this text.
                    Return "{0} Threshold must be between 0 and 100."
                End Get
            End Property

            ''' <summary>
            ''' Required field
            ''' </summary>
            Public Shared ReadOnly Property RiskSettingWeightRequired As String
                Get
                    ' Uses the same single-argument pattern as RiskSettingThresholdRequired, so
                    ' one setting name fills both texts.
                    Return "{0} Weight is a required field."
                End Get
            End Property

            ''' <summary>
            ''' Required field
            ''' </summary>
            Public Shared ReadOnly Property MinimumPercentOfAudits As String
                Get
                    Return "Minimum Percent Of Audits is required."
                End Get
            End Property

            ''' <summary>
            ''' Slot Override is required.
            ''' </summary>
            Public Shared ReadOnly Property SlotOverride As String
                Get
                    Return "Slot Override is required."
                End Get
            End Property

            ''' <summary>
            ''' Atleast one primary contact required
            ''' </summary>
            Public Shared ReadOnly Property NoPrimaryContact As String
                Get
                    ' NoPrimaryContact and MoreThanOnePrimaryContact below together require
                    ' exactly one primary contact. No contact marked primary gets this text, and
                    ' two marked primary get the next.
                    Return ("Must have one Primary Contact.")
                End Get
            End Property
            ''' <summary>
            ''' More than one Primary contact can not be added
            ''' </summary>
            Public Shared ReadOnly Property MoreThanOnePrimaryContact As String
                Get
                    Return ("More than one Primary Contact.")
                End Get
            End Property
            ''' <summary>
            ''' Total owner percentage can not be less than 100
            ''' </summary>
            Public Shared ReadOnly Property OwnershipDoesNotAddUp As String
                Get
                    ' Owner percentages must total exactly 100. Owners at 60 and 30 give 90, and
                    ' owners at 70 and 40 give 110, so both totals get this text.
                    Return ("Ownership does not add up to 100%")
                End Get
            End Property

            Public Shared ReadOnly Property OwnersMissing As String
                Get
                    ' The wording limits this text to non-corporate ownership.
                    ' OwnershipTypeMissing below covers a missing type.
                    Return ("Owners are missing for Non-Corporate ownership.")
                End Get
            End Property

            Public Shared ReadOnly Property OwnershipTypeMissing As String
                Get
                    Return ("Ownership Type is missing.")
                End Get
            End Property

            Public Shared ReadOnly Property BankNameRequired As String
                Get
                    ' The bank texts cover the name, the account number and the routing number in
                    ' turn, and the routing number also has a length rule below.
                    Return ("Bank Name is required.")
                End Get
            End Property

            Public Shared ReadOnly Property BankAccountNumberRequired As String
                Get
                    Return ("Bank Account Number is required.")
                End Get
            End Property

            Public Shared ReadOnly Property BankRoutingNumberRequired As String
                Get
                    Return ("Bank Routing Number is required.")
                End Get
            End Property

            Public Shared ReadOnly Property BankRoutingNumberInvalidLength As String
                Get
                    ' The length must be exactly 9, so "12345678" (8) and "1234567890" (10) both
                    ' get this text.
                    Return ("Routing number length must be equal to 9.")
                End Get
            End Property

            Public Shared ReadOnly Property TerminationReasonRequired As String
                Get
                    Return ("Termination Reason is required.")
                End Get
            End Property
            ''' <summary>
            ''' File already exists
            ''' </summary>
            Public Shared ReadOnly Property ExistingTemplate As String
                Get
                    ' Asks for a new file name instead of offering to replace the existing file.
                    Return "File already exists, please choose a different file name."
                End Get
            End Property
            ''' <summary>
            ''' File downloaded 
            ''' </summary>
            Public Shared ReadOnly Property DownloadedTemplateOK As String
                Get
                    ' A success notice kept among validation errors. {0} receives the template
                    ' name, so "Welcome" gives "Template Welcome downloaded successfully.".
                    Return "Template {0} downloaded successfully."
                End Get
            End Property
            ''' <summary>
            ''' Required field
            ''' </summary>
            Public Shared ReadOnly Property Percent50OwnAuthStoreRequired As String
                Get
                    ' The Percent50 texts that follow cover one questionnaire: required answers
                    ' first, then the range limits, then the sum rule in Percent50Sum.
                    Return "Do you currently own a WIC authorized store question is required."
                End Get
            End Property
            ''' <summary>
            ''' Required field
            ''' </summary>
            Public Shared ReadOnly Property WICSalesMoreThan50PercentRequired As String
                Get
                    Return "Are WIC Sales more than 50 percent question is required."
                End Get
            End Property
            ''' <summary>
            ''' Required field
            ''' </summary>
            Public Shared ReadOnly Property Percent50WICAuthRequired As String
                Get
                    Return "Is WIC authorization required question is required."
                End Get
            End Property
            ''' <summary>
            ''' Required field
            ''' </summary>
            Public Shared ReadOnly Property Percent50InveInvoAvailRequired As String
                Get
                    Return "Do you have inventory invoices question is required."
                End Get
            End Property
            ''' <summary>
            ''' Required field
            ''' </summary>
            Public Shared ReadOnly Property Percent50InveInvo6MonthRequired As String
                Get
                    ' Returns the same literal as Percent50InveInvoAvailRequired above, so the two
                    ' members show identical text.
                    Return "Do you have inventory invoices question is required."
                End Get
            End Property
            ''' <summary>
            ''' Required field
            ''' </summary>
            Public Shared ReadOnly Property Percent50MinInveInStockRequired As String
                Get
                    Return "Required minimum inventory in stock is required."
                End Get
            End Property
            ''' <summary>
            ''' Required field
            ''' </summary>
            Public Shared ReadOnly Property Percent50WICPercentRequired As String
                Get
                    Return "WIC % is Required."
                End Get
            End Property
            ''' <summary>
            ''' Required field
            ''' </summary>
            Public Shared ReadOnly Property Percent50SNAPPercentRequired As String
                Get
                    Return "SNAP % is required."
                End Get
            End Property
            ''' <summary>
            ''' Required field
            ''' </summary>
            Public Shared ReadOnly Property Percent50CASHPercentRequired As String
                Get
                    Return "CASH % is Required."
                End Get
            End Property
            ''' <summary>
            ''' Required field
            ''' </summary>
            Public Shared ReadOnly Property Percent50CredDebPercentRequired As String
                Get
                    Return "Credit/Debit % is Required."
                End Get
            End Property
            ''' <summary>
            ''' Required field
            ''' </summary>
            Public Shared ReadOnly Property Percent50InveInvoMonRequired As String
                Get
                    ' Required-month text for the invoice month. Percent50InveInvoMonOver below
                    ' covers a month that is too large.
                    Return "Inventory Invoice Month is Required."
                End Get
            End Property
            ''' <summary>
            ''' Over Allowed
            ''' </summary>
            Public Shared ReadOnly Property Percent50InveInvoMonOver As String
                Get
                    ' The stated upper limit is 72, so a value of 73 gets this text and 72 does
                    ' not.
                    Return "Inventory Invoice Month can not be over 72."
                End Get
            End Property
            ''' <summary>
            ''' Over Allowed
            ''' </summary>
            Public Shared ReadOnly Property Percent50WICPercentOver As String
                Get
                    ' This and the next three range texts apply to each percentage entry on its
                    ' own, while Percent50Sum covers their total.
                    Return "WIC % needs to between 0 to 100."
                End Get
            End Property
            ''' <summary>
            ''' Over Allowed
            ''' </summary>
            Public Shared ReadOnly Property Percent50SNAPPercentOver As String
                Get
                    Return "SNAP % needs to between 0 to 100."
                End Get
            End Property
            ''' <summary>
            ''' Over Allowed
            ''' </summary>
            Public Shared ReadOnly Property Percent50CASHPercentOver As String
                Get
                    Return "CASH % needs to between 0 to 100."
                End Get
            End Property
            ''' <summary>
            ''' Over Allowed
            ''' </summary>
            Public Shared ReadOnly Property Percent50CredDebPercentOver As String
                Get
                    Return "Credit/Debit % needs to between 0 to 100."
                End Get
            End Property
            ''' <summary>
            ''' Not enough or too much percentage
            ''' </summary>
            Public Shared ReadOnly Property Percent50Sum As String
                Get
                    ' The four entries must total exactly 100. For example, 40, 30, 20 and 5 give
                    ' 95 and get this text, even though each entry lies within 0 to 100.
                    Return "The sum of WIC, SNAP, Cash, and Credit/Debit entries must equal 100%."
                End Get
            End Property
            ''' <summary>
            ''' Local Agency is required
            ''' </summary>
            Public Shared ReadOnly Property LocalAgencyRequired As String
                Get
                    Return "Local Agency is a required field."
                End Get
            End Property
            ''' <summary>
            ''' Peer group changed on the fly and price survey will no longer be valid
            ''' </summary>
            Public Shared ReadOnly Property PeerGroupChangeInvalidatesPriceSurvey As String
                Get
                    ' Takes one argument placed at the end of the sentence, so
                    ' String.Format(PeerGroupChangeInvalidatesPriceSurvey, "Group B") ends
                    ' "...should be submitted for Group B.".
                    Return "An unsubmitted price survey exists for this vendor. A new price survey should be submitted for {0}."
                End Get
            End Property

            ''' <summary>
            ''' Vendor Hours Of Operation Start Time Required
            ''' </summary>
            Public Shared ReadOnly Property HOOStartTimeRequired As String
                Get
                    ' The four HOO texts take the day's name as {0}. For example, "Monday" gives
                    ' "Monday Start Time is a required field.".
                    Return "{0} Start Time is a required field."
                End Get
            End Property

            Public Shared ReadOnly Property HOOStartTimeNotLessThanEndTime As String
                Get
                    ' {0} appears twice, and both copies take the first argument, so one value
                    ' fills both: "Monday" gives "Monday Start Time must be less than Monday End
                    ' Time.".
                    Return "{0} Start Time must be less than {0} End Time."
                End Get
            End Property

            ''' <summary>
            ''' Vendor Hours Of Operation End Time Required
            ''' </summary>
            Public Shared ReadOnly Property HOOEndTimeRequired As String
                Get
                    ' Same pattern as HOOStartTimeRequired, with the day name before "End Time".
                    Return "{0} End Time is a required field."
                End Get
            End Property

            Public Shared ReadOnly Property HOOEndTimeNotGreaterThanStartTime As String
                Get
                    ' Mirrors HOOStartTimeNotLessThanEndTime from the end time's side and also
                    ' reuses {0} twice, so a single argument is enough.
                    Return "{0} End Time must be greater than {0} Start Time."
                End Get
            End Property
        End Class
#Region "ACTIVE ALERTS"

        Partial Public Class Alerts
            ''' <summary>
            ''' Error Messages specific to alerts
            ''' </summary>
            Partial Public Class ErrorMessages
                ''' <summary>
                ''' Alert Title cannot be empty.
                ''' </summary>
                Public Shared ReadOnly Property EmptyAlertTitle As String
                    Get
                        ' The alert texts sit in a nested Alerts class with their own
                        ' ErrorMessages, PromptMessages and InformationMessages, separate from the
                        ' vendor validation texts above.
                        Return "Alert Title cannot be empty."
                    End Get
                End Property
                Public Shared ReadOnly Property TitleMaxlength As String
                    Get
                        ' States a 50-character limit, so a 51-character title gets this text.
                        Return "The maximum length of alert title is 50 charaters."
                    End Get
                End Property
                ''' <summary>
                ''' Start Date cannot be empty.
                ''' </summary>
                Public Shared ReadOnly Property EmptyStartDate As String
                    Get
                        Return "Start Date cannot be empty."
                    End Get
                End Property
                ''' <summary>
                ''' Please enter valid start date.
                ''' </summary>
                Public Shared ReadOnly Property ValidAlertStartDate As String
                    Get
                        ' Covers a start date that is entered but invalid, while EmptyStartDate
                        ' above covers a blank one.
                        Return "Please enter a valid alert start date."
                    End Get
                End Property
                ''' <summary>
                ''' Please enter valid end date.
                ''' </summary>
                Public Shared ReadOnly Property ValidAlertEndDateLessThanStartDate As String
                    Get
                        ' The wording requires the end date to come strictly after the start date,
                        ' so an end date equal to the start date also gets this text.
                        Return "Please enter a valid alert end date greater than start date."
                    End Get
                End Property
                Public Shared ReadOnly Property AlertCanel As String
                    Get
                        ' Worded as a yes/no question about discarding unsaved changes, so it fits
                        ' a confirmation prompt even though it sits in ErrorMessages.
                        Return "All the changes will be lost. Do you want to proceed?"
                    End Get
                End Property
                ''' <summary>
                ''' AlertStartDategreaterthantoday
                ''' </summary>
                Public Shared ReadOnly Property AlertStartDategreaterthantoday As String
                    Get
                        ' AlertStartDategreaterthantoday and AlertDategreaterthantoday below share
                        ' one rule, no date before today, applied to two different dates.
                        Return "Alert Start Date can not be in the past."
                    End Get
                End Property
                ''' <summary>
                ''' AlertDategreaterthantoday
                ''' </summary>
                Public Shared ReadOnly Property AlertDategreaterthantoday As String
                    Get
                        Return "Alert Date can not be in the past."
                    End Get
                End Property
                ''' <summary>
                ''' RemindMessage
                ''' </summary>
                Public Shared ReadOnly Property RemindMessage As String
                    Get
                        ' Takes no argument and names no alert, unlike the texts in PromptMessages
                        ' and InformationMessages below.
                        Return "Please provide a reminder Message."
                    End Get
                End Property
            End Class
            Partial Public Class PromptMessages
                ''' <summary>
                ''' Deleting Alert ? Yes / No
                ''' </summary>
                Public Shared ReadOnly Property DeleteAlert As String
                    Get
                        ' {0} receives the alert being deactivated, so "Recall" gives "Alert
                        ' Recall will be deactivated. Do you want to proceed?".
                        Return "Alert {0} will be deactivated. Do you want to proceed?"
                    End Get
                End Property
                ''' <summary>
                ''' Denying Application ? Yes / No
                ''' </summary>
                Public Shared ReadOnly Property RejectedMessage As String
                    Get
                        ' Takes no argument, so the text does not name the application being
                        ' denied.
                        Return "Application will be denied. Do you want to proceed?"
                    End Get
                End Property
            End Class

            Partial Public Class InformationMessages
                ''' <summary>
                ''' Alert Dismissed
                ''' </summary>
                Public Shared ReadOnly Property DismissedAlert As String
                    Get
                        ' Takes one argument naming the alert, placed after "Alert", in the same
                        ' way as DeleteAlert.
                        Return "Alert {0} was Dismissed."
                    End Get
                End Property
                Public Shared ReadOnly Property SaveReminderAlert As String
                    Get
                        Return ("Reminder Alert was saved successfully.")
                    End Get
                End Property
            End Class
        End Class
#End Region
        Partial Public Class InformationalMessages

            ''' <summary>
            ''' Save success
            ''' </summary>
            Public Shared ReadOnly Property SaveSuccess As String
                Get
                    ' A general vendor save notice in which {0} names what was saved, so "Contact"
                    ' gives "Contact information was saved successfully.". The risk-analysis saves
                    ' below have their own fixed texts.
                    Return "{0} information was saved successfully."
                End Get
            End Property

            ''' <summary>
            ''' Save Risk Analysis Vendor Success
            ''' </summary>
            Public Shared ReadOnly Property SaveRiskAnalysisSuccess As String
                Get
                    Return "Vendor Risk Analysis data was saved successfully."
                End Get
            End Property

            ''' <summary>
            ''' Save Risk Analysis Setting Success
            ''' </summary>
            Public Shared ReadOnly Property SaveRiskAnalysisSettingsSuccess As String
                Get
                    Return "Vendor Risk Analysis Settings information was saved successfully."
                End Get
            End Property

            ''' <summary>
            ''' Save Fail
            ''' </summary>
            Public Shared ReadOnly Property SaveFail As String
                Get
                    ' The failure counterpart to SaveSuccess, but it takes no argument and so
                    ' always refers to vendor information in general.
                    Return "Error occurred attempting to save Vendor information."
                End Get
            End Property


            ''' <summary>
            ''' Bank information saved successfully.
            ''' </summary>
            Public Shared ReadOnly Property BankInfoSaveSuccess As String
                Get
                    ' {0} names the vendor, so "Vendor 12" gives "Bank information for Vendor 12
                    ' was saved successfully.".
                    Return "Bank information for {0} was saved successfully."
                End Get
            End Property

            Public Shared ReadOnly Property VendorLAAssigned As String
                Get
                    ' Takes three arguments in the order {0}, {1}, {2}, with {1} shown in
                    ' parentheses. Passing fewer than three throws a FormatException.
                    Return "Local Agency has been assigned to Vendor, {0} ({1}) on {2}."
                End Get
            End Property
        End Class
        Partial Public Class Communication
            ''' <summary>
            ''' Selected Template Required
            ''' </summary>
            Public Shared ReadOnly Property SelectedTemplate As String
                Get
                    ' Communication holds the texts for sending messages to vendors: selection
                    ' checks, sending results, SMTP setup errors and the price survey overpayment
                    ' screen.
                    Return "You must select a message template."
                End Get
            End Property
            ''' <summary>
            ''' Message subject is required.
            ''' </summary>
            Public Shared ReadOnly Property MessageSubject As String
                Get
                    Return "Message subject is required."
                End Get
            End Property
            ''' <summary>
            ''' All vendors are dropped from the selected vendors list.
            ''' </summary>
            Public Shared ReadOnly Property NoVendorsSelected As String
                Get
                    Return "No vendors selected."
                End Get
            End Property

            ''' <summary>
            ''' NoVendorsSelected above covers an empty selection in general, while this text covers
            ''' the case where a print-only template is chosen.
            ''' </summary>
            Public Shared ReadOnly Property NoVendorsSelectedForPrint As String
                Get
                    Return "Print only template selected. No Vendors selected for print."
                End Get
            End Property
            ''' <summary>
            ''' Contact Method selection is required before sending email.
            ''' </summary>
            Public Shared ReadOnly Property NoContactMethodSelected As String
                Get
                    ' Contact method and Sent-By level are two separate selections, and each has
                    ' its own text.
                    Return "You must select at least one contact method."
                End Get
            End Property
            ''' <summary>
            ''' Sent By selection is required before email can be sent
            ''' </summary>
            Public Shared ReadOnly Property NoSelectedSentByLevel As String
                Get
                    Return "You must select a Sent-By level."
                End Get
            End Property
            ''' <summary>
            ''' Confirmation on Email sent
            ''' </summary>
            Public Shared ReadOnly Property EmailSent As String
                Get
                    ' EmailSent, NotificationEmailSent and NotificationComplete are three separate
                    ' success texts with no arguments. CommunicationEmailSent further down is the
                    ' counted form.
                    Return "Email Sent."
                End Get
            End Property
            ''' <summary>
            ''' Notification Email has been sent.
            ''' </summary>
            Public Shared ReadOnly Property NotificationEmailSent As String
                Get
                    Return "Notification email was sent successfully."
                End Get
            End Property

            ''' <summary>
            ''' Confirmation on sending notification completed
            ''' </summary>
            Public Shared ReadOnly Property NotificationComplete As String
                Get
                    Return "Notification completed successfully."
                End Get
            End Property
            ''' <summary>
            ''' No Application User E-mail Address set. -
            ''' </summary>
            Public Shared ReadOnly Property EmailNotSent As String
                Get
                    Return "Sender email is not defined.Email cannot be sent."
                End Get
            End Property
            ''' <summary>
            ''' Prompt to change selected template to Print Only
            ''' </summary>
            Public Shared ReadOnly Property PrintOnlyTemplate As String
                Get
                    ' Asks instead of reporting, so it fits a confirmation prompt.
                    ' NoVendorsSelectedForPrint covers a print-only template with no vendors
                    ' selected.
                    Return "Selected Template is Print Only. Would you like to switch selected emails to print?"
                End Get
            End Property
            ''' <summary>
            ''' Error message for appointment email print
            ''' </summary>
            Public Shared ReadOnly Property NoContentInAppointmentPrintEmail As String
                Get
                    ' Lists four things to check (appointment, family, mailing address and
                    ' template) and takes no argument, so it names no record.
                    Return "Unable to Build Content to Mail or Print. Please check the appointment, family, mailing address, or communication template of the selected record(s)."
                End Get
            End Property

            ''' <summary>
            ''' Title for the Price Survey Overpayment Communication screen
            ''' </summary>
            Public Shared ReadOnly Property PriceSurveyOverpaymentTitle As String
                Get
                    Return "Price Survey Overpayment Communication"
                End Get
            End Property

            ''' <summary>
            ''' Template name for the Price Survey Overpayment Communication
            ''' </summary>
            Public Shared ReadOnly Property PriceSurveyOverpaymentTemplate As String
                Get
                    ' The price survey overpayment texts are a screen title and two template
                    ' names. The email one ends in " - Email", which sets it apart from the plain
                    ' name here.
                    Return "Price Survey Overpayment"
                End Get
            End Property

            ''' <summary>
            ''' Email template name for the Price Survey Overpayment Communication
            ''' </summary>
            Public Shared ReadOnly Property PriceSurveyOverpaymentEmailTemplate As String
                Get
                    Return "Price Survey Overpayment - Email"
                End Get
            End Property

            ''' <summary>
            ''' Message for when a communication template can not be loaded
            ''' </summary>
            Public Shared ReadOnly Property TemplateNotFound As String
                Get
                    ' {0} receives a template name. Passing PriceSurveyOverpaymentTemplate's value
                    ' gives "The Price Survey Overpayment template does not exist.".
                    Return "The {0} template does not exist."
                End Get
            End Property
            ''' <summary>
            ''' SMTP Setting can not be found
            ''' </summary>
            Public Shared ReadOnly Property SMTPServerNotConfigured As String
                Get
                    ' SMTPServerNotConfigured, FromEmailNotConfigured and SMTPServerOffline tell
                    ' apart three cases: a missing server setting, a missing sender address and a
                    ' failed connection.
                    Return "A SMTP server has not been specified in Manage System Settings."
                End Get
            End Property
            ''' <summary>
            '''Current User does not have appropriate Email-Address defined : Prompt User to specify an Email-Address in Manage User
            ''' </summary>
            Public Shared ReadOnly Property FromEmailNotConfigured As String
                Get
                    Return "An email address has not been specified for the current user or in Manage System Settings."
                End Get
            End Property
            ''' <summary>
            '''Error When the mailing is failed
            ''' </summary>
            Public Shared ReadOnly Property SMTPServerOffline As String
                Get
                    ' {0} is the server and {1} the port, so a server name S and port 25 give
                    ' "...with SMTP Server S on port 25.".
                    Return "A connection could not be established with SMTP Server {0} on port {1}."
                End Get
            End Property
            ''' <summary>
            ''' Price Survey Overpayment screen accessed by users it is not designed for.
            ''' </summary>
            Public Shared ReadOnly Property PriceSurveyOverPaymentAccessDenied As String
                Get
                    Return "If you have accessed this screen by mistake, please contact your Help Desk. This screen is designed for Zendadex users only."
                End Get
            End Property
            ''' <summary>
            ''' Communication could not be generated
            ''' </summary>
            Public Shared ReadOnly Property CommunicationGenerationError As String
                Get
                    ' The generation, print and email error texts share one pattern: {0} and {1}
                    ' come first, and the vendor comes last. The vendor is {2} here and in the
                    ' print text, and {3} in the email text, which adds the recipient as {2}.
                    Return "An error occured while generating {0} {1} for vendor {2}."
                End Get
            End Property
            ''' <summary>
            ''' COmmunication could not be printed
            ''' </summary>
            Public Shared ReadOnly Property CommunicationPrintError As String
                Get
                    Return "An error occured while printing {0} {1} for vendor {2}."
                End Get
            End Property
            ''' <summary>
            '''Communcation could not be mailed
            ''' </summary>
            Public Shared ReadOnly Property CommunicationEmailError As String
                Get
                    ' Needs four arguments, so passing only the three used by
                    ' CommunicationPrintError throws a FormatException because {3} has no value.
                    Return "An error occured while emailing {0} {1} to {2} for vendor {3}."
                End Get
            End Property
            ''' <summary>
            ''' Selected vendors for Price Survey Overpayments must have some overpayments.
            ''' </summary>
            Public Shared ReadOnly Property VendorsWithZeroOverpayment As String
                Get
                    ' The stated threshold is strictly above zero, so a vendor whose overpayment
                    ' is exactly $0.00 gets this text.
                    Return "Please select vendors with an overpayment amount greater than $0.00."
                End Get
            End Property
            ''' <summary>
            ''' FI Start date must be less than or equal to end date
            ''' </summary>
            Public Shared ReadOnly Property FIStartMustBeBeforeEnd As String
                Get
                    ' The wording allows equal dates, so only a start date after the end date gets
                    ' this text.
                    Return "The FI Redemption Start Date must be less than or equal to the FI Redemption End Date"
                End Get
            End Property
            ''' <summary>
            ''' Price survey overpayments require certain chart of accounts records
            ''' </summary>
            Public Shared ReadOnly Property PriceSurveyOverpaymentChartOfAccountsRequired As String
                Get
                    ' Takes three arguments: {0} and {1} are alternative record kinds, and {2} is
                    ' what needs one of them. The stated rule is met by either record.
                    Return "A {0} or {1} chart of accounts record is required for {2}."
                End Get
            End Property
            ''' <summary>
            ''' Communication Email Sent success
            ''' </summary>
            Public Shared ReadOnly Property CommunicationEmailSent As String
                Get
                    ' The counted results take one {0} argument, the number sent, so 3 gives "3
                    ' Communication(s) were E-Mailed/Texted". CommunicationNotSent below is the
                    ' form without a count.
                    Return "{0} Communication(s) were E-Mailed/Texted"
                End Get
            End Property
            ''' <summary>
            ''' Communication Print Sent success
            ''' </summary>
            Public Shared ReadOnly Property CommunicationMailSent As String
                Get
                    Return "{0} Communication(s) were Printed"
                End Get
            End Property
            ''' <summary>
            ''' Communication  IVR Call success
            ''' </summary>
            Public Shared ReadOnly Property CommunicationPhoneSent As String
                Get
                    Return "{0} Communication(s) were sent to Autodialer"
                End Get
            End Property
            ''' <summary>
            ''' Not Sent
            ''' </summary>
            Public Shared ReadOnly Property CommunicationNotSent As String
                Get
                    Return "No Communications were sent."
                End Get
            End Property
            ''' <summary>
            ''' Template missing for selected type
            ''' </summary>
            Public Shared ReadOnly Property CommunicationTemplateMissing As String
                Get
                    ' {0} receives the communication type's name, placed before "is Missing or
                    ' Incomplete".
                    Return "The Template for selected Communication Type {0} is Missing or Incomplete. Use the Maintain Communication Types screen to update the template."
                End Get
            End Property
            ''' <summary>
            '''  PrintMailingLabelsCompleted
            ''' </summary>
            Public Shared ReadOnly Property PrintMailingLabelsCompleted As String
                Get
                    Return "Mailing Label Print/Export Completed."
                End Get
            End Property
            ''' <summary>
            '''  SaveTemplateApplyConfirmation
            ''' </summary>
            Public Shared ReadOnly Property SaveTemplateApplyConfirmation1 As String
                Get
                    ' SaveTemplateApplyConfirmation1 and SaveTemplateApplyConfirmation2 are the
                    ' two halves of one prompt, a statement and then a question. A caller joining
                    ' them must add its own separator, because neither literal carries one.
                    Return "Template information has been modified, but it was not saved."
                End Get
            End Property
            Public Shared ReadOnly Property SaveTemplateApplyConfirmation2 As String
                Get
                    Return "Do you want to save before continuing?"
                End Get
            End Property
            
        End Class
        Partial Public Class Owner
            ''' <summary>
            ''' The owner texts are a removal confirmation and a duplicate-owner notice, and neither
            ''' takes arguments.
            ''' </summary>
            Public Shared ReadOnly Property OwnerDeleteConfirmation As String
                Get
                    Return "Are you sure want to remove the vendor owner?"
                End Get
            End Property
            Public Shared ReadOnly Property OwnerExists As String
                Get
                    Return "You have already added that owner to your list."
                End Get
            End Property
        End Class

        Partial Public Class Confirmation
            Public Shared ReadOnly Property ConfirmTermination As String
                Get
                    ' The confirmation texts below are each worded as a question, which fits a
                    ' yes/no prompt.
                    Return ("Are you sure you wish to terminate this Vendor?")
                End Get
            End Property

            ''' <summary>
            ''' Removing the terminated vendor in the vendor list screen
            ''' </summary>
            Public Shared ReadOnly Property ConfirmRemoveTerminated As String
                Get
                    Return ("You have one or more Terminated vendors in the list.  Would you like to have them removed?")
                End Get
            End Property

            ''' <summary>
            ''' Confirm if we really want to contact a vendor who is marked as do not contact
            ''' </summary>
            Public Shared ReadOnly Property ConfirmContactDNCVendor As String
                Get
                    ' Takes no argument, so the vendor is not named in the text itself.
                    Return "Notify vendor anyway?"
                End Get
            End Property

        End Class

    End Class
End Class
