Option Strict On
Option Explicit On

Partial Public Class StringTable

    Partial Public Class Dashboard
        Partial Public Class GroupBoxIcon
            ''' <summary>
            ''' Each icon path is a WPF pack URI of the form "/Assembly;component/path", resolved
            ''' inside the Tormevo.Clinic.View assembly. The image must be built into that
            ''' assembly as a resource at exactly this path, so renaming the assembly, folder or
            ''' file breaks the lookup.
            ''' </summary>
            Public Shared ReadOnly Property Financial() As String
                Get
                    ' Financial and Reports are the two icons whose file names end in the digit 2
                    ' (financial_mgmt2.gif and reporting2.gif). The digit is part of the resource
                    ' name that the lookup has to find, so it stays in the literal even though the
                    ' property names carry no number.
                    Return "/Tormevo.Clinic.View;component/Resources/Images/financial_mgmt2.gif"
                End Get
            End Property

            ''' <summary>
            ''' The property is named Caseload, but the literal points at FileMgmt.gif. Only the
            ''' string decides which image is loaded. Renaming the property leaves the picture
            ''' unchanged, and renaming the image file requires editing this literal to match.
            ''' </summary>
            Public Shared ReadOnly Property Caseload() As String
                Get
                    Return "/Tormevo.Clinic.View;component/Resources/Images/FileMgmt.gif"
                End Get
            End Property

            ''' <summary>
            ''' Like every getter in this file, it returns the same literal on each call and keeps
            ''' no state. Reading it repeatedly, or before any other member, always gives the same
            ''' text.
            ''' </summary>
            Public Shared ReadOnly Property Operations() As String
                Get
                    Return "/Tormevo.Clinic.View;component/Resources/Images/Operations.gif"
                End Get
            End Property

            Public Shared ReadOnly Property Schedule() As String
                Get
                    ' This is the only PNG among the icons. The extension has to match the file as
                    ' built, not the others in this group.
                    Return "/Tormevo.Clinic.View;component/Resources/Images/scheduling.png"
                End Get
            End Property

            ''' <summary>
            ''' Reports is paired with reporting2.gif. As with Caseload, the property name and the
            ''' file name differ, so searching the images folder for "Reports" does not find this
            ''' icon.
            ''' </summary>
            Public Shared ReadOnly Property Reports() As String
                Get
                    Return "/Tormevo.Clinic.View;component/Resources/Images/reporting2.gif"
                End Get
            End Property

            ''' <summary>
            ''' The file name is all lower case (additional.gif), while Operations.gif and
            ''' FileMgmt.gif start with capitals. Each literal keeps the exact spelling of its own
            ''' file, whatever the spelling of the others.
            ''' </summary>
            Public Shared ReadOnly Property Additional() As String
                Get
                    Return "/Tormevo.Clinic.View;component/Resources/Images/additional.gif"
                End Get
            End Property
        End Class

        Partial Public Class ValidationErrorMessages
            ''' <summary>
            ''' StringTable and each nested class are Partial, so other declarations may add members
            ''' to the same classes. A member name repeated across them is a compile error. Members
            ''' are Shared, so they are reached by full path, for example
            ''' StringTable.Dashboard.ValidationErrorMessages.TitleRequired.
            ''' </summary>
            Public Shared ReadOnly Property TitleRequired() As String
                Get
                    ' Dashboard validation texts follow the pattern "<field label> is a required
                    ' field.", with the label spelled the way the screen shows it. If a field
                    ' label on the screen changes, this text keeps the old label until it is
                    ' edited here.
                    Return "Title is a required field."
                End Get
            End Property

            ''' <summary>
            ''' The shown label is "Display Order", two words, although the property name runs them
            ''' together. ValidDisplayOrderRequired further down uses the same label, so the two
            ''' texts stay consistent only if both are edited together.
            ''' </summary>
            Public Shared ReadOnly Property DisplayOrderRequired() As String
                Get
                    Return "Display Order is a required field."
                End Get
            End Property

            ''' <summary>
            ''' The text names the Icon field only. It does not mention the five icon paths above,
            ''' so it reads the same whichever image would have been chosen.
            ''' </summary>
            Public Shared ReadOnly Property IconRequired() As String
                Get
                    Return "Icon is a required field."
                End Get
            End Property

            ''' <summary>
            ''' The name ends in Required, but the wording asks for a valid link in a given form
            ''' rather than saying the field is empty. So the one text reads correctly for both a
            ''' blank link and a badly formed one.
            ''' </summary>
            Public Shared ReadOnly Property ExternalNavigationLinkRequired() As String
                Get
                    ' The address in the text is a sample of the expected form, shown to the user.
                    ' The program does not open it.
                    Return "Please enter a valid Link in http://www.website.com format."
                End Get
            End Property

            ''' <summary>
            ''' The bound passed as {0} is described as excluded ("greater than"). With 1 the text
            ''' reads "greater than 1", so a caller that wants to allow 1 has to pass 0 for the
            ''' wording to fit.
            ''' </summary>
            Public Shared ReadOnly Property ValidDisplayOrderRequired() As String
                Get
                    ' Texts containing {n} are format strings. Every index needs an argument at
                    ' String.Format time, and any literal brace added later must be doubled as {{
                    ' or }}. Example: String.Format(ValidDisplayOrderRequired, 0) gives "Please
                    ' enter Display Order greater than 0."
                    Return "Please enter Display Order greater than {0}."
                End Get
            End Property

        End Class

        Partial Public Class InformationMessages
            ''' <summary>
            ''' DashboardInformationSaveSuccess and DashboardInformationSaveFail form an outcome
            ''' pair. Neither contains braces, so both can be shown directly without String.Format.
            ''' </summary>
            Public Shared ReadOnly Property DashboardInformationSaveSuccess() As String
                Get
                    Return "Dashboard information was saved successfully."
                End Get
            End Property

            ''' <summary>
            ''' With no placeholder, passing this text through String.Format returns it unchanged,
            ''' and any extra arguments are ignored rather than causing an error.
            ''' </summary>
            Public Shared ReadOnly Property DashboardInformationSaveFail() As String
                Get
                    Return "Error occurred attempting to save Dashboard information."
                End Get
            End Property

            ''' <summary>
            ''' The group and link delete questions differ only in their final noun. They are yes/no
            ''' questions with no placeholder, so the text never names which group is being deleted.
            ''' </summary>
            Public Shared ReadOnly Property GroupDeleteConfirmation() As String
                Get
                    Return "Do you want to delete the Dashboard Group?"
                End Get
            End Property

            ''' <summary>
            ''' Like GroupDeleteConfirmation, this question names no particular link. The user sees
            ''' the same wording whichever link is selected.
            ''' </summary>
            Public Shared ReadOnly Property LinkDeleteConfirmation() As String
                Get
                    Return "Do you want to delete the Dashboard Link?"
                End Get
            End Property

            ''' <summary>
            ''' The wording measures changes against the last save. It holds only when the state
            ''' being compared is the one recorded at that save.
            ''' </summary>
            Public Shared ReadOnly Property NoChangesMade() As String
                Get
                    Return "No changes were made since last save operation."
                End Get
            End Property

            ''' <summary>
            ''' AddDashboardLink and EditDashboardLink are title-style texts with no final period,
            ''' unlike the sentences above them. The mode they name comes from the choice of member,
            ''' not from an argument.
            ''' </summary>
            Public Shared ReadOnly Property AddDashboardLink() As String
                Get
                    Return "Add New Dashboard Link"
                End Get
            End Property

            ''' <summary>
            ''' Differs from AddDashboardLink only in the first word and in the absence of "New".
            ''' Both are plain literals with no placeholder.
            ''' </summary>
            Public Shared ReadOnly Property EditDashboardLink() As String
                Get
                    Return "Edit Dashboard Link"
                End Get
            End Property
        End Class

    End Class

    Partial Public Class DefineRebateContract
        Partial Public Class ValidationErrorMessages
            ''' <summary>
            ''' A Visual Basic property declared in a class without an access modifier is Public.
            ''' These members are therefore as reachable as the Public ones elsewhere in this file.
            ''' </summary>
            Shared ReadOnly Property ContractEndDate As String
                Get
                    ' Covers an end date earlier than the start date. InValidContractStartDate and
                    ' InValidContractEndDate cover dates that were not entered.
                    Return "End date cannot be before the start date."
                End Get
            End Property

            ''' <summary>
            ''' The member is named Description but returns a prompt to enter one. Each nested class
            ''' is its own scope, so this name does not collide with members of the same name
            ''' elsewhere in StringTable.
            ''' </summary>
            Shared ReadOnly Property Description As String
                Get
                    Return "Please enter a description for the contract."
                End Get
            End Property

            ''' <summary>
            ''' Uses the "Please select ..." form, while the address members below use
            ''' "&lt;label&gt; is a required field." Both styles sit side by side in this class, and
            ''' each literal keeps its own form.
            ''' </summary>
            Shared ReadOnly Property Manufacturer As String
                Get
                    Return "Please select a manufacturer."
                End Get
            End Property

            ''' <summary>
            ''' The label is written "Contract Id" here. Any other text that names this field would
            ''' need the same spelling to match.
            ''' </summary>
            Shared ReadOnly Property ContractId As String
                Get
                    Return "Please enter a Contract Id."
                End Get
            End Property

            Shared ReadOnly Property EffectiveStartDate As String
                Get
                    ' Covers an effective start date earlier than the contract start date.
                    ' InValidEffectiveStartDate covers a missing effective start date.
                    Return "Effective start date cannot be before the contract start date."
                End Get
            End Property

            ''' <summary>
            ''' The text has no final period, unlike most of its neighbours. Anything appended
            ''' directly after it needs its own separator and punctuation.
            ''' </summary>
            Shared ReadOnly Property InValidEffectiveStartDate As String
                Get
                    Return "Please enter a effective start date"
                End Get
            End Property

            ''' <summary>
            ''' Asks only that an amount be entered. It says nothing about sign or range, so it is
            ''' not worded to explain a negative or zero amount.
            ''' </summary>
            Shared ReadOnly Property RebateAmount As String
                Get
                    Return "Please enter rebate amount."
                End Get
            End Property

            ''' <summary>
            ''' StreetAddress, ZipCode, City, State and County share the "&lt;label&gt; is a
            ''' required field." form. The label shown for StreetAddress is just "Address", not the
            ''' member name.
            ''' </summary>
            Shared ReadOnly Property StreetAddress As String
                Get
                    Return "Address is a required field."
                End Get
            End Property

            ''' <summary>
            ''' The label here is "Zip Code", two words. The member name joins them, but only the
            ''' literal reaches the user.
            ''' </summary>
            Shared ReadOnly Property ZipCode As String
                Get
                    Return "Zip Code is a required field."
                End Get
            End Property

            Shared ReadOnly Property City As String
                Get
                    Return "City is a required field."
                End Get
            End Property

            Shared ReadOnly Property State As String
                Get
                    Return "State is a required field."
                End Get
            End Property

            Shared ReadOnly Property County As String
                Get
                    Return "County is a required field."
                End Get
            End Property

            ''' <summary>
            ''' No trailing period, like InValidEffectiveStartDate and the two contract date texts
            ''' below it. These texts end without punctuation whenever they are shown.
            ''' </summary>
            Shared ReadOnly Property SelectARebateCalculation As String
                Get
                    Return "Please select a rebate calculation"
                End Get
            End Property

            ''' <summary>
            ''' Covers a missing contract start date. The ordering case, an end date before the
            ''' start date, is reported by ContractEndDate instead.
            ''' </summary>
            Shared ReadOnly Property InValidContractStartDate As String
                Get
                    Return "Please enter a contract start date"
                End Get
            End Property

            ''' <summary>
            ''' The counterpart of InValidContractStartDate for the end date. Both begin "Please
            ''' enter a contract" and differ only in the last two words.
            ''' </summary>
            Shared ReadOnly Property InValidContractEndDate As String
                Get
                    Return "Please enter a contract end date"
                End Get
            End Property

            ''' <summary>
            ''' The label shown is "Type", although the member name is SelectedType. The explicit
            ''' Public here gives the same access as the undecorated properties above.
            ''' </summary>
            Public Shared ReadOnly Property SelectedType() As String
                Get
                    Return "Type is a required field."
                End Get
            End Property

            ''' <summary>
            ''' The returned text, "Name is a required field.", is identical to
            ''' GrocerySupplier.ValidationErrorMessages.Name. They are separate literals, so editing
            ''' one leaves the other unchanged.
            ''' </summary>
            Public Shared ReadOnly Property ManufacturerName() As String
                Get
                    Return "Name is a required field."
                End Get
            End Property

            ''' <summary>
            ''' Worded as "cannot be used", not "already exists".
            ''' GrocerySupplier.ValidationErrorMessages.NameExists uses the exists form instead, so
            ''' the two name conflicts read differently to the user.
            ''' </summary>
            Public Shared ReadOnly Property ManufacturerNameAvailability() As String
                Get
                    Return "Name cannot be used for this Manufacturer Detail."
                End Get
            End Property

        End Class

        Partial Public Class InformationalMessages
            ''' <summary>
            ''' No trailing period, unlike DietaryContact.InformationalMessages.SaveSuccess. Several
            ''' sibling classes declare their own SaveSuccess, and only the enclosing class name
            ''' decides which text a call gets.
            ''' </summary>
            Shared ReadOnly Property SaveSuccess As String
                Get
                    Return "Rebate Contract was saved successfully"
                End Get
            End Property

            ''' <summary>
            ''' A two-word text that names no record. Shown alone, it does not tell the user which
            ''' screen's save failed.
            ''' </summary>
            Shared ReadOnly Property SaveFailed As String
                Get
                    Return "Save Failed"
                End Get
            End Property

            ''' <summary>
            ''' A confirmation with no placeholder and no final period. It does not name which
            ''' product was added.
            ''' </summary>
            Shared ReadOnly Property ProductAddSuccess As String
                Get
                    Return "Product added to the rebate contract"
                End Get
            End Property
            ''' <summary>
            ''' Duplicates are identified by product together with effective start date, according
            ''' to this wording. The same product with a different effective start date is not
            ''' described as a duplicate.
            ''' </summary>
            Shared ReadOnly Property ProductAlreadyAdded As String
                Get
                    ' The literal ends with two period characters. Both are part of the value that
                    ' is shown or compared.
                    Return "Product with same effective start date has already been added to the list.."
                End Get
            End Property
        End Class
    End Class

    Partial Public Class DietaryContact

        Partial Public Class ValidationErrorMessages

            ''' <summary>
            ''' No trailing period here, while
            ''' FamilyAssessmentContact.ValidationErrorMessages.AnswerSelectionRequired ends with
            ''' one. The two members share a name but are separate literals in different classes.
            ''' </summary>
            Public Shared ReadOnly Property AnswerSelectionRequired() As String
                Get
                    Return "Answer selection is required"
                End Get
            End Property

        End Class

        Partial Public Class InformationalMessages

            ''' <summary>
            ''' Writes "Dietary and Health Behavior" with a fixed "and". PageNotDirtySaveMessage
            ''' below instead takes the joining word as its {0} argument.
            ''' </summary>
            Public Shared ReadOnly Property SaveSuccess() As String
                Get
                    Return "Dietary and Health Behavior was saved successfully."
                End Get
            End Property

            ''' <summary>
            ''' Failure counterpart of SaveSuccess in this class. It repeats the "Dietary and Health
            ''' Behavior" wording with no placeholder.
            ''' </summary>
            Public Shared ReadOnly Property SaveFail() As String
                Get
                    Return "Error occurred attempting to save Dietary and Health Behavior."
                End Get
            End Property

            ''' <summary>
            ''' Worked example: String.Format(PageNotDirtySaveMessage, "and") gives "...enter any
            ''' Dietary and Health information before continuing?". With "&amp;" the same call gives
            ''' "...Dietary &amp; Health information...".
            ''' </summary>
            Public Shared ReadOnly Property PageNotDirtySaveMessage() As String
                Get
                    ' The {0} sits between "Dietary" and "Health", so the formatting argument
                    ' supplies whatever joins the two words. Shown without String.Format, the
                    ' braces appear literally.
                    Return "The page has not been modified and there is nothing to save. Do you want to enter any Dietary {0} Health information before continuing?"
                End Get
            End Property
        End Class
    End Class

    Partial Public Class EBTCardIssuance

        Partial Public Class ValidationErrorMessages
            ''' <summary>
            ''' Asks only for a number to be entered. Length, prefix and check-digit problems each
            ''' have their own text below (InvalidCardLength, InvalidCardPrefix, CheckDigitInvalid),
            ''' so this one reads as the empty-field case.
            ''' </summary>
            Public Shared ReadOnly Property CardNumber() As String
                Get
                    Return "Please Enter Card Number."
                End Get
            End Property

            ''' <summary>
            ''' IsDuplicateCardNumber and ItemExist both concern a card number already in use, with
            ''' different wording. They are separate literals and change independently.
            ''' </summary>
            Public Shared ReadOnly Property IsDuplicateCardNumber() As String
                Get
                    Return "Card Number already exists."
                End Get
            End Property

            ''' <summary>
            ''' The label the user sees is "Card Holder Name", not the member name SelectedMember.
            ''' </summary>
            Public Shared ReadOnly Property SelectedMember() As String
                Get
                    Return "Please Select Card Holder Name."
                End Get
            End Property


            ''' <summary>
            ''' A success text placed in ValidationErrorMessages. It is reached as
            ''' EBTCardIssuance.ValidationErrorMessages.EBTCardIssued, not through this section's
            ''' InformationalMessages class.
            ''' </summary>
            Public Shared ReadOnly Property EBTCardIssued() As String
                Get
                    Return "EBT Card was issued successfully."
                End Get
            End Property

            ''' <summary>
            ''' Failure counterpart of EBTCardIssued, in the same class.
            ''' DefineRebateContract.InformationalMessages also has a SaveFailed member, with
            ''' different text, and the class path picks which one is used.
            ''' </summary>
            Public Shared ReadOnly Property SaveFailed() As String
                Get
                    Return "EBT Card issue failed."
                End Get
            End Property

            ''' <summary>
            ''' Worked example: String.Format(EBTCardNotAvailable, "1234", "active") &amp;
            ''' CannotIssueAnotherEBTCard gives "EBT Card 1234 is not available: active. Please
            ''' deactivate the current card before issuing a new card.". The single space comes from
            ''' this literal.
            ''' </summary>
            Public Shared ReadOnly Property CannotIssueAnotherEBTCard() As String
                Get
                    ' The returned text begins with a space. Concatenated after another sentence,
                    ' it brings its own separator. Shown alone, it appears with a leading blank.
                    Return " Please deactivate the current card before issuing a new card."
                End Get
            End Property
            ''' <summary>
            ''' Worded to send the user to inventory records. IsDuplicateCardNumber says only that
            ''' the number exists.
            ''' </summary>
            Public Shared ReadOnly Property ItemExist() As String
                Get
                    Return "The Card Number has already been issued. Please examine inventory records."
                End Get
            End Property

            Public Shared ReadOnly Property EBTCardNotAvailable() As String
                Get
                    ' Format string with two placeholders, so String.Format needs two arguments.
                    ' Passing only one throws FormatException. Example:
                    ' String.Format(EBTCardNotAvailable, "1234", "reserved") gives "EBT Card 1234
                    ' is not available: reserved.".
                    Return "EBT Card {0} is not available: {1}."
                End Get
            End Property

            ''' <summary>
            ''' Names no digit or expected value, so it is shown as is, without arguments. Its
            ''' wording is identical to InValidCardNumber.
            ''' </summary>
            Public Shared ReadOnly Property CheckDigitInvalid() As String
                Get
                    Return "The check digit calculation indicates that the Card Number has been entered incorrectly."
                End Get
            End Property

            ''' <summary>
            ''' Unlike the card-number texts around it, this one sends the user to a screen called
            ''' "System Settings Configuration". That wording has to match the title users see for
            ''' the direction to be followable.
            ''' </summary>
            Public Shared ReadOnly Property CardLengthNotSet() As String
                Get
                    Return "Card number length needs to be set in System Settings Configuration."
                End Get
            End Property

            Public Shared ReadOnly Property InValidCardNumber() As String
                Get
                    ' Same wording as CheckDigitInvalid, but held in a separate literal, so
                    ' editing one leaves the other unchanged.
                    Return "The check digit calculation indicates that the Card Number has been entered incorrectly."
                End Get
            End Property

            ''' <summary>
            ''' If the argument is Nothing, String.Format puts an empty string in its place, giving
            ''' "Card number must be  digits." with two spaces.
            ''' </summary>
            Public Shared ReadOnly Property InvalidCardLength() As String
                Get
                    ' Example: String.Format(InvalidCardLength, 16) gives "Card number must be 16
                    ' digits."
                    Return "Card number must be {0} digits."
                End Get
            End Property

            ''' <summary>
            ''' An Integer argument loses leading zeros before it is placed.
            ''' String.Format(InvalidCardPrefix, 6) gives "begin with 6.", while the text "06" gives
            ''' "begin with 06.", so a prefix that starts with zero has to be passed as a string.
            ''' </summary>
            Public Shared ReadOnly Property InvalidCardPrefix() As String
                Get
                    ' {0} takes the required leading digits as text. Example: with "60" the result
                    ' is "Card number must begin with 60."
                    Return "Card number must begin with {0}."
                End Get
            End Property

            ''' <summary>
            ''' Requires an FMNP account before issuing. There is no placeholder, so the text names
            ''' no family or account.
            ''' </summary>
            Public Shared ReadOnly Property CannotIssueEBTCard() As String
                Get
                    ' Same leading-space layout as CannotIssueAnotherEBTCard.
                    Return " FMNP account must be created first."
                End Get
            End Property

        End Class

        Partial Public Class InformationalMessages
            ''' <summary>
            ''' UnlockPINSuccess and UnloclPINFailed form an outcome pair. Call sites must use each
            ''' member name exactly as it is declared.
            ''' </summary>
            Public Shared ReadOnly Property UnlockPINSuccess() As String
                Get
                    Return "Unlock PIN operation was successful."
                End Get
            End Property

            ''' <summary>
            ''' Failure counterpart of UnlockPINSuccess. The text spells the operation "Unlock PIN",
            ''' the same as in the success message.
            ''' </summary>
            Public Shared ReadOnly Property UnloclPINFailed() As String
                Get
                    Return "Unlock PIN operation failed."
                End Get
            End Property

            ''' <summary>
            ''' Short title-style text with no trailing period. Unlike the full sentences beside it,
            ''' it reads as a heading.
            ''' </summary>
            Public Shared ReadOnly Property CertificationRequired() As String
                Get
                    Return "Certification Required"
                End Get
            End Property
            ''' <summary>
            ''' EBTCardIssuance and EBTCardReplace each declare FamilyNotCertified and
            ''' FosterChildNotCertified. The texts differ only in the last clause ("An EBT card
            ''' cannot be issued." or "The EBT card cannot be replaced."), so the enclosing class
            ''' decides which action the user is told about.
            ''' </summary>
            Public Shared ReadOnly Property FamilyNotCertified() As String
                Get
                    Return "At least one participant in the family needs to be certified. An EBT card cannot be issued."
                End Get
            End Property
            ''' <summary>
            ''' The foster-child variant names no family member. It states the same rule as
            ''' FamilyNotCertified, but for the foster child alone.
            ''' </summary>
            Public Shared ReadOnly Property FosterChildNotCertified() As String
                Get
                    Return "The foster child needs to be certified. An EBT card cannot be issued."
                End Get
            End Property
        End Class
    End Class

    Partial Public Class EBTCardReplace
        Partial Public Class InformationalMessages
            ''' <summary>
            ''' Writes "EBT card" with a lower-case "card", while the issuance texts write "EBT
            ''' Card". Each literal keeps its own capitalisation.
            ''' </summary>
            Public Shared ReadOnly Property EBTCardReplaced() As String
                Get
                    Return "EBT card replaced successfully."
                End Get
            End Property
            ''' <summary>
            ''' Failure counterpart of EBTCardReplaced. It has no placeholder, so no reason is
            ''' attached to the text.
            ''' </summary>
            Public Shared ReadOnly Property ReplacementFailed() As String
                Get
                    Return "An error occurred attempting to replace the EBT Card."
                End Get
            End Property
            Public Shared ReadOnly Property FamilyNotCertified() As String
                Get
                    Return "At least one participant in the family needs to be certified. The EBT card cannot be replaced."
                End Get
            End Property
            Public Shared ReadOnly Property FosterChildNotCertified() As String
                Get
                    Return "The foster child needs to be certified. The EBT card cannot be replaced."
                End Get
            End Property
        End Class
    End Class

    Partial Public Class EBTCardDeactivation

        Partial Public Class ValidationErrorMessages
            ''' <summary>
            ''' The label shown is "Deactivation Reason". The member name is DeactivateReason.
            ''' </summary>
            Public Shared ReadOnly Property DeactivateReason() As String
                Get
                    Return "Please Select Deactivation Reason."
                End Get
            End Property
        End Class

        Partial Public Class InformationalMessages
            ''' <summary>
            ''' Worked example: EBTCardDeactivationFailedReason &amp; "card not found" gives
            ''' "Deactivation failed.  Reason: card not found". The two spaces after "failed." are
            ''' part of the literal and appear in the output.
            ''' </summary>
            Public Shared ReadOnly Property EBTCardDeactivationFailedReason() As String
                Get
                    ' Has no placeholder, so String.Format adds nothing here. Only concatenated
                    ' text follows it, and the trailing "Reason: " with its space separates that
                    ' text.
                    Return "Deactivation failed.  Reason: "
                End Get
            End Property

            ''' <summary>
            ''' CardDeactivated and DeactivationFailed form the outcome pair for this screen.
            ''' Neither takes an argument.
            ''' </summary>
            Public Shared ReadOnly Property CardDeactivated() As String
                Get
                    Return "EBT Card was deactivated successfully."
                End Get
            End Property

            ''' <summary>
            ''' A generic failure text. When a reason should be shown,
            ''' EBTCardDeactivationFailedReason is the member that ends ready for text to be
            ''' appended.
            ''' </summary>
            Public Shared ReadOnly Property DeactivationFailed() As String
                Get
                    Return "An error occurred attempting to deactivate EBT Card."
                End Get
            End Property
        End Class
    End Class

    Partial Public Class GrocerySupplier

        Partial Public Class ValidationErrorMessages
            ''' <summary>
            ''' Identical in text to DefineRebateContract.ValidationErrorMessages.ManufacturerName,
            ''' but a separate literal, so the two can be changed on their own.
            ''' </summary>
            Public Shared ReadOnly Property Name() As String
                Get
                    Return "Name is a required field."
                End Get
            End Property

            ''' <summary>
            ''' Says the supplier already exists rather than that the name is taken. It has no
            ''' placeholder, so the conflicting name is not shown.
            ''' </summary>
            Public Shared ReadOnly Property NameExists() As String
                Get
                    Return "Grocery supplier already exists."
                End Get
            End Property


        End Class

    End Class

    Partial Public Class GrowthChart
        Partial Public Class ValidationErrorMessages
            ''' <summary>
            ''' Uses the "cannot be empty" form, like the alert texts in
            ''' Family.Alerts.ErrorMessages, rather than "is a required field.".
            ''' </summary>
            Public Shared ReadOnly Property ChartTypeRequired() As String
                Get
                    Return "Chart type cannot be empty."
                End Get
            End Property
        End Class
    End Class


    Partial Public Class Family

        Partial Public Class ErrorMessages

            ''' <summary>
            ''' Family.ErrorMessages holds ten ...SaveError members, one for each named part of the
            ''' family record. Because each is its own literal, a failure in one part can be
            ''' reported by the name of that part.
            ''' </summary>
            Public Shared ReadOnly Property BasicInfoSaveError() As String
                Get
                    Return "Error saving Family Information."
                End Get
            End Property
            ''' <summary>
            ''' PhysicalAddressSaveError and MailingAddressSaveError differ only in the address kind
            ''' named, so the user can tell which of the two failed.
            ''' </summary>
            Public Shared ReadOnly Property PhysicalAddressSaveError() As String
                Get
                    Return "Error saving Physical Address."
                End Get
            End Property
            Public Shared ReadOnly Property MailingAddressSaveError() As String
                Get
                    Return "Error saving Mailing Address."
                End Get
            End Property
            ''' <summary>
            ''' Writes "Parent Guardian 1" without a slash. The cardholder texts further down write
            ''' "Parent/Guardian 2" with one, and each literal keeps its own spelling.
            ''' </summary>
            Public Shared ReadOnly Property ParentGuardian1SaveError() As String
                Get
                    Return "Error saving Parent Guardian 1."
                End Get
            End Property
            Public Shared ReadOnly Property ParentGuardian2SaveError() As String
                Get
                    Return "Error saving Parent Guardian 2."
                End Get
            End Property
            ''' <summary>
            ''' Writes "Care Taker" as two words. The cardholder texts below write "CareTaker" as
            ''' one.
            ''' </summary>
            Public Shared ReadOnly Property CareTakerSaveError() As String
                Get
                    Return "Error saving Care Taker."
                End Get
            End Property
            ''' <summary>
            ''' Proxy1SaveError and Proxy2SaveError differ only in the number. The proxy is
            ''' identified by position, not by name.
            ''' </summary>
            Public Shared ReadOnly Property Proxy1SaveError() As String
                Get
                    Return "Error saving Proxy 1."
                End Get
            End Property
            Public Shared ReadOnly Property Proxy2SaveError() As String
                Get
                    Return "Error saving Proxy 2."
                End Get
            End Property

            ''' <summary>
            ''' "number(s)" covers one or several telephone numbers. There is no count argument, so
            ''' the text reads the same for any number of failures.
            ''' </summary>
            Public Shared ReadOnly Property TelephonesSaveError() As String
                Get
                    Return "Error saving Telephone number(s)."
                End Get
            End Property

            ''' <summary>
            ''' Worked example: String.Format(ParticipantSaveError, "2") gives "Error saving
            ''' Participant 2.".
            ''' </summary>
            Public Shared ReadOnly Property ParticipantSaveError() As String
                Get
                    ' One argument is required. Without String.Format, "{0}" reaches the user
                    ' as-is.
                    Return "Error saving Participant {0}."
                End Get
            End Property

            ''' <summary>
            ''' Covers a missing proof of residence. InvalidProofOfResidence covers a value that is
            ''' present but allowed only for the temporary certification.
            ''' </summary>
            Public Shared ReadOnly Property ProofOfResidenceRequired() As String
                Get
                    Return "Proof of Residence is a required field."
                End Get
            End Property

            ''' <summary>
            ''' States the rule in the text itself: the selected proof is allowed only for the
            ''' temporary certification. The text names no proof type.
            ''' </summary>
            Public Shared ReadOnly Property InvalidProofOfResidence() As String
                Get
                    Return "The selected Proof of Residence is only allowed for the temporary certification."
                End Get
            End Property

            ''' <summary>
            ''' The three fields in parentheses, first name, last name and date of birth, are the
            ''' ones the wording says are compared. If any one of them differs, the text applies.
            ''' </summary>
            Public Shared ReadOnly Property ParticipantAndParentGuardianInformationMismatch() As String
                Get
                    Return "Parent Guardian 1 is also a participant but one of the following information (first name, last name and date of birth) is not matching with participant information."
                End Get
            End Property

            ''' <summary>
            ''' Uses "is required.", while the neighbouring required-field texts use "is a required
            ''' field.". Both forms are in use within this class.
            ''' </summary>
            Public Shared ReadOnly Property PreferredMethodOfContactRequired() As String
                Get
                    Return "Preferred Method of Contact is required."
                End Get
            End Property

            ''' <summary>
            ''' Follows the "&lt;label&gt; is a required field." pattern, with the label "Voter
            ''' Registration".
            ''' </summary>
            Public Shared ReadOnly Property VoterRegistrationRequired() As String
                Get
                    Return "Voter Registration is a required field."
                End Get
            End Property

            Public Shared ReadOnly Property EmailAddressRequired() As String
                Get
                    Return "Email Address is a required field."
                End Get
            End Property

            ''' <summary>
            ''' Uses "is required." and writes "phone" in lower case. The field is named "Primary
            ''' phone" in this wording.
            ''' </summary>
            Public Shared ReadOnly Property PrimaryPhoneRequired() As String
                Get
                    Return "Primary phone is required."
                End Get
            End Property

            Public Shared ReadOnly Property IsDonotcallNotSelected() As String
                Get
                    ' The option name quoted in the text ('No Contact') has to keep matching the
                    ' label users see for that choice. Otherwise the message points at nothing.
                    Return "Telephone Numbers: Do not call must be selected and Autodial must be unselected, If Preferred Method of Contact is 'No Contact'."
                End Get
            End Property

            ''' <summary>
            ''' Applies only to a homeless family whose preferred method of contact is Mail. By the
            ''' wording, either a physical address or a mailing address is enough.
            ''' </summary>
            Public Shared ReadOnly Property PreferredMethodOfContactIsMail() As String
                Get
                    Return "For homeless family with preferred method of contact as Mail, either physical address or mailing address is required."
                End Get
            End Property

            ''' <summary>
            ''' Quotes the phone type 'Cellular' as a label. Like the 'No Contact' text above, that
            ''' label has to keep matching the choice users see.
            ''' </summary>
            Public Shared ReadOnly Property SMSCarrierRequired() As String
                Get
                    Return "Text and Carrier is required for Phonetype 'Cellular'."
                End Get
            End Property

            ''' <summary>
            ''' Missing-value case. InvalidCndsId covers a CNDS ID that is present but not in the
            ''' expected format.
            ''' </summary>
            Public Shared ReadOnly Property CndsIdRequired() As String
                Get
                    Return "CNDS ID is a required field."
                End Get
            End Property

            Public Shared ReadOnly Property InvalidCndsId() As String
                Get
                    ' Users copy the sample in this text, so it has to keep matching the format
                    ' the CNDS ID check accepts.
                    Return "Please enter CNDS ID in the format: 123456789A"
                End Get
            End Property

            ''' <summary>
            ''' The Null... variants name no person. The matching variants further down take the
            ''' person's name through {0}, so the two sets need different call forms.
            ''' </summary>
            Public Shared ReadOnly Property NullParentGuardian2IsCardholder() As String
                Get
                    ' Writes "Parent/Guardian 2" with a slash, while ParentGuardian2SaveError
                    ' writes "Parent Guardian 2". Each literal keeps its own spelling of the role.
                    Return "Parent/Guardian 2 is the EBT Cardholder for this family and cannot be deleted."
                End Get
            End Property
            ''' <summary>
            ''' Writes "CareTaker" as one word, matching CareTakerIsCardholder below.
            ''' </summary>
            Public Shared ReadOnly Property NullCareTakerIsCardholder() As String
                Get
                    Return "CareTaker is the EBT Cardholder for this family and cannot be deleted."
                End Get
            End Property
            ''' <summary>
            ''' The Proxy 1 and Proxy 2 Null variants differ only in the number. They take no
            ''' argument.
            ''' </summary>
            Public Shared ReadOnly Property NullProxy1IsCardholder() As String
                Get
                    Return "Proxy 1 is the EBT Cardholder for this family and cannot be deleted."
                End Get
            End Property
            Public Shared ReadOnly Property NullProxy2IsCardholder() As String
                Get
                    Return "Proxy 2 is the EBT Cardholder for this family and cannot be deleted."
                End Get
            End Property

            Public Shared ReadOnly Property ParentGuardian2IsCardholder() As String
                Get
                    ' One argument is required. The role in parentheses is fixed text, so the same
                    ' name formats differently in each of these four messages.
                    Return "{0} (Parent/Guardian 2) is the EBT Cardholder for this family and cannot be deleted."
                End Get
            End Property
            ''' <summary>
            ''' Worked example: String.Format(CareTakerIsCardholder, "Sample Name") gives "Sample
            ''' Name (CareTaker) is the EBT Cardholder for this family and cannot be deleted.".
            ''' </summary>
            Public Shared ReadOnly Property CareTakerIsCardholder() As String
                Get
                    Return "{0} (CareTaker) is the EBT Cardholder for this family and cannot be deleted."
                End Get
            End Property
            ''' <summary>
            ''' Same form as CareTakerIsCardholder, with the fixed role "(Proxy 1)" after the
            ''' argument.
            ''' </summary>
            Public Shared ReadOnly Property Proxy1IsCardholder() As String
                Get
                    Return "{0} (Proxy 1) is the EBT Cardholder for this family and cannot be deleted."
                End Get
            End Property
            ''' <summary>
            ''' Same form again, with "(Proxy 2)". All four named variants take exactly one
            ''' argument, placed first in the sentence.
            ''' </summary>
            Public Shared ReadOnly Property Proxy2IsCardholder() As String
                Get
                    Return "{0} (Proxy 2) is the EBT Cardholder for this family and cannot be deleted."
                End Get
            End Property
        End Class

        Partial Public Class InformationMessages
            ''' <summary>
            ''' Worked example: String.Format(FamilySaveSuccess, "Sample") gives "Sample family
            ''' information was saved successfully.".
            ''' </summary>
            Public Shared ReadOnly Property FamilySaveSuccess() As String
                Get
                    ' One argument is required. It comes before the word "family" in the sentence.
                    Return "{0} family information was saved successfully."
                End Get
            End Property
            ''' <summary>
            ''' Worked example: String.Format(ParticipantSaveSuccess, "2") gives "Participant 2 was
            ''' saved successfully.". It has the same placeholder position as ParticipantSaveError.
            ''' </summary>
            Public Shared ReadOnly Property ParticipantSaveSuccess() As String
                Get
                    Return "Participant {0} was saved successfully."
                End Get
            End Property
            ''' <summary>
            ''' NavigateAwayConfirmQuestion and NavigateAwayConfirmMessageBoxTitle are paired by
            ''' name, the first a message body and the second a title. Neither takes an argument.
            ''' </summary>
            Public Shared ReadOnly Property NavigateAwayConfirmQuestion() As String
                Get
                    Return "Are you sure you want to navigate away and lose changes?"
                End Get
            End Property
            ''' <summary>
            ''' A one-word title with no period. It names no screen, so it reads the same wherever
            ''' it is used.
            ''' </summary>
            Public Shared ReadOnly Property NavigateAwayConfirmMessageBoxTitle() As String
                Get
                    Return "Confirmation"
                End Get
            End Property

            ''' <summary>
            ''' Worked example: String.Format(RecertifyConfirmQuestion, "Sample") gives "Recertify
            ''' Sample?". It is paired by name with RecertifyConfirmMessageBoxTitle below.
            ''' </summary>
            Public Shared ReadOnly Property RecertifyConfirmQuestion() As String
                Get
                    Return "Recertify {0}?"
                End Get
            End Property

            Public Shared ReadOnly Property RecertifyConfirmMessageBoxTitle() As String
                Get
                    Return "Recertification"
                End Get
            End Property

            ''' <summary>
            ''' Gives the reason in the text itself: missing documentation for the current
            ''' certification. No placeholder names which documents are missing.
            ''' </summary>
            Public Shared ReadOnly Property ReApplyForCertificationNotAllowed() As String
                Get
                    Return "New application can't be accepted since there are missing documentation for the current certification."
                End Get
            End Property

            ''' <summary>
            ''' Directs the user to reinstate the terminated certification rather than apply again.
            ''' The category is described only as "the same category", not passed in.
            ''' </summary>
            Public Shared ReadOnly Property ReApplyForCertificationToReinstateCurrentCertification() As String
                Get
                    Return "Recent certification issued with the same category is in terminated status, so please reinstate the certification instead of reapplying for another certification."
                End Get
            End Property

            ''' <summary>
            ''' A yes/no question that names no particular number. It is the same for every
            ''' telephone record.
            ''' </summary>
            Public Shared ReadOnly Property TelephoneDetailDeleteConfirmMessage() As String
                Get
                    Return "Do you want to delete this telephone number record?"
                End Get
            End Property

            ''' <summary>
            ''' Asks whether to save data entered in the Add Participant section but not yet added
            ''' to the family. The member name is used exactly as declared.
            ''' </summary>
            Public Shared ReadOnly Property SavePartcipantConfirmMessage() As String
                Get
                    Return "In Add Participant section, data is entered but not Added to the family. Do you want to save that information first?"
                End Get
            End Property
            ''' <summary>
            ''' The four OnlineFamily texts cover accept and deny, each with a success and a
            ''' failure. None takes an argument.
            ''' </summary>
            Public Shared ReadOnly Property OnlineFamilySaveSuccess() As String
                Get
                    Return "Online Family record was accepted successfully."
                End Get
            End Property

            ''' <summary>
            ''' Success text for the deny action, worded "was Denied" with a capital D.
            ''' </summary>
            Public Shared ReadOnly Property OnlineFamilyDenySuccess() As String
                Get
                    Return "Online Family record was Denied."
                End Get
            End Property

            Public Shared ReadOnly Property OnlineFamilySaveFail() As String
                Get
                    Return "Error while Accepting Online Family record."
                End Get
            End Property

            ''' <summary>
            ''' Failure counterpart of OnlineFamilyDenySuccess. It has no placeholder for a reason.
            ''' </summary>
            Public Shared ReadOnly Property OnlineFamilyDenyFail() As String
                Get
                    Return "Error while Deny Online Family record."
                End Get
            End Property

            ''' <summary>
            ''' A yes/no question about creating the person in CNDS. SelectCndsPerson below asks
            ''' instead about linking an existing record.
            ''' </summary>
            Public Shared ReadOnly Property CreatePersonInCnds() As String
                Get
                    Return "Do you want to create this Person in CNDS?"
                End Get
            End Property
            ''' <summary>
            ''' Refers to linking a CNDS record with the participant, not creating one. There is no
            ''' placeholder, so neither the record nor the participant is named.
            ''' </summary>
            Public Shared ReadOnly Property SelectCndsPerson() As String
                Get
                    Return "Do you want to link this CNDS record with the participant?"
                End Get
            End Property
            ''' <summary>
            ''' Worked example: String.Format(ReservedItemAvailable, "Formula") gives "The item
            ''' 'Formula' that was reserved for this family is now available.".
            ''' </summary>
            Public Shared ReadOnly Property ReservedItemAvailable As String
                Get
                    ' {0} appears inside single quotes in the output, so the argument should not
                    ' carry its own quotes. Otherwise they double up.
                    Return "The item '{0}' that was reserved for this family is now available."
                End Get
            End Property
        End Class

        Partial Public Class Alerts

            Partial Public Class ErrorMessages
                ''' <summary>
                ''' EmptyAlertTitle and EmptyAlertText use the "cannot be empty." form and differ
                ''' only in the field named.
                ''' </summary>
                Public Shared ReadOnly Property EmptyAlertTitle() As String
                    Get
                        Return "Alert Title cannot be empty."
                    End Get
                End Property
                Public Shared ReadOnly Property EmptyAlertText() As String
                    Get
                        Return "Alert Text cannot be empty."
                    End Get
                End Property
                ''' <summary>
                ''' The label shown is "Status", although the member name refers to a selected
                ''' index.
                ''' </summary>
                Public Shared ReadOnly Property EmptySelectedStatusIndex() As String
                    Get
                        Return "Status cannot be empty."
                    End Get
                End Property
                ''' <summary>
                ''' Covers a start date that is not valid. AlertStartDateRequired covers a missing
                ''' one, and AlertStartDategreaterthantoday covers a past one.
                ''' </summary>
                Public Shared ReadOnly Property ValidAlertStartDate() As String
                    Get
                        Return "Please enter a valid Alert Start Date."
                    End Get
                End Property
                ''' <summary>
                ''' The text allows equal start and end dates ("greater than or equal to").
                ''' InValidGrantDates instead asks for a strictly later end date.
                ''' </summary>
                Public Shared ReadOnly Property ValidAlertEndDateLessThanStartDate() As String
                    Get
                        Return "Please enter a valid Alert End Date greater than or equal to Start Date."
                    End Get
                End Property
                ''' <summary>
                ''' Has the same meaning as ChartofAccounts.PromptMessages.CancelMessage but
                ''' different wording ("All the changes ... proceed?" against "All changes ...
                ''' continue?"). They are separate literals.
                ''' </summary>
                Public Shared ReadOnly Property AlertCanel() As String
                    Get
                        Return "All the changes will be lost. Do you want to proceed?"
                    End Get
                End Property
                ''' <summary>
                ''' The wording forbids only past dates, so by the text a start date of today is
                ''' allowed.
                ''' </summary>
                Public Shared ReadOnly Property AlertStartDategreaterthantoday() As String
                    Get
                        Return "Alert Start Date can not be in the past."
                    End Get
                End Property
                ''' <summary>
                ''' The missing-date case for the alert start date. It uses the same "cannot be
                ''' empty." form as the title and text checks.
                ''' </summary>
                Public Shared ReadOnly Property AlertStartDateRequired() As String
                    Get
                        Return "Alert Start Date cannot be empty."
                    End Get
                End Property
                ''' <summary>
                ''' The label shown is "Individual".
                ''' </summary>
                Public Shared ReadOnly Property IndividualAlert() As String
                    Get
                        Return "Individual cannot be empty."
                    End Get
                End Property
            End Class

            Partial Public Class PromptMessages
                ''' <summary>
                ''' Worked example: String.Format(DeleteAlert, "Low iron") gives "Alert: Low iron
                ''' will be deactivated. Do you want to proceed? ", with the trailing space kept.
                ''' </summary>
                Public Shared ReadOnly Property DeleteAlert() As String
                    Get
                        ' The text tells the user the alert will be deactivated, not deleted. It
                        ' ends with a trailing space, which is kept in anything built from it.
                        Return "Alert: {0} will be deactivated. Do you want to proceed? "
                    End Get
                End Property
                ''' <summary>
                ''' Worked example: String.Format(DeleteCommDocument, "Letter.pdf") gives "Document:
                ''' Letter.pdf will be deleted.  Do you want to proceed?".
                ''' </summary>
                Public Shared ReadOnly Property DeleteCommDocument() As String
                    Get
                        ' One argument is required. Note the double space before "Do you want",
                        ' which is part of the value.
                        Return "Document: {0} will be deleted.  Do you want to proceed?"
                    End Get
                End Property
                ''' <summary>
                ''' Has no placeholder, so unlike DeleteCommDocument it names nothing. It keeps the
                ''' same "Label: ... will be deleted." layout and the double space before "Do you
                ''' want".
                ''' </summary>
                Public Shared ReadOnly Property DeleteCommMessage() As String
                    Get
                        Return "Message: This message will be deleted.  Do you want to proceed?"
                    End Get
                End Property
            End Class
            Partial Public Class InformationMessages

                ''' <summary>
                ''' Worked example: String.Format(DismissedAlert, "Low iron") gives "Alert: Low iron
                ''' was Dismissed.".
                ''' </summary>
                Public Shared ReadOnly Property DismissedAlert() As String
                    Get
                        ' One argument is required. It is shown right after "Alert: ".
                        Return "Alert: {0} was Dismissed."
                    End Get
                End Property
            End Class
        End Class


        Partial Public Class ReportingDeathInFamily
            Partial Public Class ValidationErrorMessages

                ''' <summary>
                ''' No trailing period, unlike ParticipantSelectionRequired below.
                ''' </summary>
                Public Shared ReadOnly Property DeceasedDateRequired As String
                    Get
                        Return "Deceased date is a required field"
                    End Get
                End Property

                ''' <summary>
                ''' Asks for at least one family member, so an empty selection is the case this text
                ''' describes.
                ''' </summary>
                Public Shared ReadOnly Property ParticipantSelectionRequired As String
                    Get
                        Return "Please select at least one family member."
                    End Get
                End Property
            End Class

            Partial Public Class InformationMessages
                ''' <summary>
                ''' Worked example: String.Format(SaveSuccess, "Sample") gives "Sample family
                ''' deceased information was saved successfully.". It has the same layout as
                ''' FamilySaveSuccess.
                ''' </summary>
                Public Shared ReadOnly Property SaveSuccess As String
                    Get
                        ' One argument is required, placed before "family deceased information".
                        Return "{0} family deceased information was saved successfully."
                    End Get
                End Property
            End Class
        End Class

        Partial Public Class JournalOfTransactions
            Partial Public Class ErrorMessages
                ''' <summary>
                ''' Worked example: String.Format(FamilyNeededToViewEntry, "Other Income") gives
                ''' "Please select Family to view 'Other Income' journal entries.".
                ''' </summary>
                Public Shared ReadOnly Property FamilyNeededToViewEntry As String
                    Get
                        ' As with ReservedItemAvailable, the argument is wrapped in single quotes
                        ' by this text.
                        Return "Please select Family to view '{0}' journal entries."
                    End Get
                End Property
            End Class
        End Class

    End Class

    Partial Public Class FamilyAssessmentContact

        Partial Public Class ValidationErrorMessages
            ''' <summary>
            ''' Ends with a period, unlike
            ''' DietaryContact.ValidationErrorMessages.AnswerSelectionRequired. Apart from that
            ''' final period the wording is the same.
            ''' </summary>
            Public Shared ReadOnly Property AnswerSelectionRequired() As String
                Get
                    Return "Answer selection is required."
                End Get
            End Property
        End Class

        Partial Public Class InformationalMessages

            ''' <summary>
            ''' No leading tab here, while SaveFail in this class starts with vbTab. The pair
            ''' therefore differs in leading whitespace as well as in wording.
            ''' </summary>
            Public Shared ReadOnly Property SaveSuccess() As String
                Get
                    Return "Family Assessment was saved successfully."
                End Get
            End Property

            Public Shared ReadOnly Property SaveFail() As String
                Get
                    ' The value begins with a tab character (vbTab), so it shows indented, and a
                    ' comparison against the plain sentence will not match the returned text.
                    Return vbTab & "Error occurred attempting to save Family Assessment."
                End Get
            End Property
        End Class
    End Class

    Partial Public Class FamilyAssessmentContactContent
        Partial Class QuestionText

            ''' <summary>
            ''' The QuestionText members are questions ending with a question mark. They take no
            ''' arguments and can be shown as they are.
            ''' </summary>
            Public Shared ReadOnly Property Smoking() As String
                Get
                    Return "Does anyone smoke or vape around you and/or your child in enclosed areas?"
                End Get
            End Property

            ''' <summary>
            ''' VendorConflict and EmployeeConflict differ only in the first word.
            ''' </summary>
            Public Shared ReadOnly Property VendorConflict() As String
                Get
                    Return "Vendor conflict of interest?"
                End Get
            End Property

            Public Shared ReadOnly Property EmployeeConflict() As String
                Get
                    Return "Employee conflict of interest?"
                End Get
            End Property

            ''' <summary>
            ''' Worded as a short question fragment, "Source of drinking water?", rather than a full
            ''' sentence like Smoking.
            ''' </summary>
            Public Shared ReadOnly Property DrinkingWater() As String
                Get
                    Return "Source of drinking water?"
                End Get
            End Property

            ''' <summary>
            ''' "WIC" appears exactly as written in the question text.
            ''' </summary>
            Public Shared ReadOnly Property HearAboutWIC() As String
                Get
                    Return "Where did you hear about WIC?"
                End Get
            End Property

            ''' <summary>
            ''' Asks about both food storage and preparation in one question.
            ''' </summary>
            Public Shared ReadOnly Property Household() As String
                Get
                    Return "Has adequate household food storage and preparation?"
                End Get
            End Property

            ''' <summary>
            ''' Limits the question to the past month and covers both not enough food and not enough
            ''' money to buy food.
            ''' </summary>
            Public Shared ReadOnly Property Insecurity() As String
                Get
                    Return "In the past month, have there been times when your household did not have enough food or money to buy food?"
                End Get
            End Property

        End Class

    End Class

    Partial Public Class FamilySearch

        Partial Public Class ValidationErrorMessages
            ''' <summary>
            ''' SelectedLocalAgency, SelectedStateAgency and SelectedClinic share the "Please select
            ''' a ..." form and differ only in the noun.
            ''' </summary>
            Public Shared ReadOnly Property SelectedLocalAgency() As String
                Get
                    Return "Please select a Local Agency."
                End Get
            End Property

            Public Shared ReadOnly Property SelectedStateAgency() As String
                Get
                    Return "Please select a State Agency."
                End Get
            End Property

            Public Shared ReadOnly Property SelectedClinic() As String
                Get
                    Return "Please select a Clinic."
                End Get
            End Property
        End Class

        ''' <summary>
        ''' These three members sit directly on FamilySearch rather than in a nested class. They are
        ''' reached as FamilySearch.SearchCriteriaMissing and so on.
        ''' </summary>
        Public Shared ReadOnly Property SearchCriteriaMissing() As String
            Get
                Return "Please select at least one Search Type."
            End Get
        End Property

        ''' <summary>
        ''' SearchCriteriaMissing asks for a Search Type, while this text asks for a criteria
        ''' option. The wording treats the type and the option as two separate choices.
        ''' </summary>
        Public Shared ReadOnly Property SearchOptionMissing() As String
            Get
                Return "Please enter at least one search criteria option."
            End Get
        End Property

        Public Shared ReadOnly Property NoResultsFound() As String
            Get
                ' "No results found." with a lower-case "results". FamilyWorkFlow.Results is the
                ' variant with a capital R.
                Return "No results found."
            End Get
        End Property
    End Class

    Partial Public Class FamilyWorkFlow

        ''' <summary>
        ''' The limit is written into the sentence rather than passed as an argument. Changing it
        ''' means editing this literal.
        ''' </summary>
        Public Shared ReadOnly Property DateRange() As String
            Get
                ' The two-week limit exists only in this wording. Any check that raises the
                ' message must use the same limit for the text to stay true.
                Return "Please choose maximum two week date range."
            End Get
        End Property

        Public Shared ReadOnly Property DateShuffle() As String
            Get
                ' Equal start and end dates are accepted by the wording here.
                Return "Start Date must be less than or equal to End Date."
            End Get
        End Property

        Public Shared ReadOnly Property Results() As String
            Get
                ' Almost the same text as FamilySearch.NoResultsFound, differing only in the case
                ' of "Results". The two are separate literals.
                Return "No Results found."
            End Get
        End Property

    End Class


    Partial Public Class Finance

        Partial Public Class ChartofAccounts

            Partial Public Class ValidationErrors
                ''' <summary>
                ''' EmptyLevelCode, EmptyLevelName and EmptyLevelDescription share the "Cannot be
                ''' Null." wording and differ only in the field named.
                ''' </summary>
                Public Shared ReadOnly Property EmptyLevelCode() As String
                    Get
                        Return "Level Code Cannot be Null."
                    End Get
                End Property
                ''' <summary>
                ''' Uses "is a required field.", unlike the "Cannot be Null." texts around it.
                ''' </summary>
                Public Shared ReadOnly Property YearEmpty() As String
                    Get
                        Return "Year is a required field."
                    End Get
                End Property
                Public Shared ReadOnly Property EmptyLevelName() As String
                    Get
                        Return "Level Name Cannot be Null."
                    End Get
                End Property
                ''' <summary>
                ''' The label is written as the single word "LevelDescription", while the texts
                ''' beside it write "Level Code" and "Level Name" as two words.
                ''' </summary>
                Public Shared ReadOnly Property EmptyLevelDescription() As String
                    Get
                        Return "LevelDescription Cannot be Null."
                    End Get
                End Property
                ''' <summary>
                ''' EmtpyFund and EmptyExpenseRevenueCategory both end with "to add an entry to
                ''' chartofAccounts" and have no final period.
                ''' </summary>
                Public Shared ReadOnly Property EmtpyFund() As String
                    Get
                        Return "Please select Fund to add an entry to chartofAccounts"
                    End Get
                End Property
                Public Shared ReadOnly Property EmptyExpenseRevenueCategory() As String
                    Get
                        Return "Please select ExpenseRevenueCategory to add an entry to chartofAccounts"
                    End Get
                End Property
                ''' <summary>
                ''' DuplicateExpense and DuplicateRevenue state the rule in the text: no two
                ''' accounts may have the same code within Expense or within Revenue.
                ''' </summary>
                Public Shared ReadOnly Property DuplicateExpense() As String
                    Get
                        Return "Duplicate entry in Expense. No two accounts should have the same code."
                    End Get
                End Property
                Public Shared ReadOnly Property DuplicateRevenue() As String
                    Get
                        Return "Duplicate entry in Revenue. No two accounts should have the same code."
                    End Get
                End Property
                ''' <summary>
                ''' Covers choosing the same code for both the existing code and the replacement.
                ''' The two "selection is required" texts below cover leaving either one empty.
                ''' </summary>
                Public Shared ReadOnly Property InValidLevelCodeSelection() As String
                    Get
                        Return "Existing code and replace code cannot be the same."
                    End Get
                End Property

                Public Shared ReadOnly Property ExistingCodeSelectionRequired() As String
                    Get
                        Return "Existing code selection is required."
                    End Get
                End Property

                ''' <summary>
                ''' The label shown is "New code", although the member name says ReplaceCode.
                ''' </summary>
                Public Shared ReadOnly Property ReplaceCodeSelectionRequired() As String
                    Get
                        Return "New code selection is required."
                    End Get
                End Property

                ''' <summary>
                ''' Asks for a choice between expenses and revenues. The text does not say which one
                ''' is expected.
                ''' </summary>
                Public Shared ReadOnly Property ExpensesOrRevenuesSelectionRequired() As String
                    Get
                        Return "Expenses or revenues selection is required."
                    End Get
                End Property
            End Class


            Partial Public Class PromptMessages

                ''' <summary>
                ''' A yes/no question warning that changes will be lost. It takes no argument.
                ''' </summary>
                Public Shared ReadOnly Property CancelMessage() As String
                    Get
                        Return "All changes will be lost. Do you want to continue?"
                    End Get
                End Property
                ''' <summary>
                ''' States that the screen is saved before codes are copied from previous years, so
                ''' by the wording a "yes" answer commits both actions.
                ''' </summary>
                Public Shared ReadOnly Property ConfirmCopyCodes() As String
                    Get
                        ' The value ends with a trailing space.
                        Return "All changes to the screen will be saved before copying the codes from previous years. Do you want to continue? "
                    End Get
                End Property

                ''' <summary>
                ''' Asks about the selected entry without naming it. LevelInfoDeletedSucessfully is
                ''' the matching success text.
                ''' </summary>
                Public Shared ReadOnly Property LevelInfoDeleteConfirmation() As String
                    Get
                        Return "Do you want to delete the selected Chart of Accounts entry?"
                    End Get
                End Property

                ''' <summary>
                ''' Unlike CancelMessage, the question offers to save the changes before proceeding.
                ''' </summary>
                Public Shared ReadOnly Property ConfirmSave() As String
                    Get
                        Return "All changes made will be lost. Do you want to save changes and proceed?"
                    End Get
                End Property

            End Class

            Partial Public Class InformationMessages
                ''' <summary>
                ''' A general success text that names no screen.
                ''' </summary>
                Public Shared ReadOnly Property SavedSucessfully() As String
                    Get
                        Return "All changes were saved successfully."
                    End Get
                End Property
                ''' <summary>
                ''' DuplicateLevelName and DuplicateLevelCode have the same two-sentence layout and
                ''' differ in the field named.
                ''' </summary>
                Public Shared ReadOnly Property DuplicateLevelName() As String
                    Get
                        Return "Duplicate Level Name. Level with the same name already exists."
                    End Get
                End Property
                Public Shared ReadOnly Property DuplicateLevelCode() As String
                    Get
                        Return "Duplicate Level Code. Level with the same code already exist."
                    End Get
                End Property
                ''' <summary>
                ''' Worked example: String.Format(LevelUsedinCOA, "Fund") gives "The Level with
                ''' Name: Fund is being used in the Chart of Accounts. Please make sure it's not
                ''' being used and proceed.".
                ''' </summary>
                Public Shared ReadOnly Property LevelUsedinCOA() As String
                    Get
                        ' One argument is required, the level name, placed after "Name: ".
                        Return "The Level with Name: {0} is being used in the Chart of Accounts. Please make sure it's not being used and proceed."
                    End Get
                End Property
                Public Shared ReadOnly Property CopiedCodesSucessfully() As String
                    Get
                        Return "All Codes were copied successfully."
                    End Get
                End Property
                ''' <summary>
                ''' Gives the reason for refusing the delete (the level info is used in a
                ''' transaction). It names no transaction.
                ''' </summary>
                Public Shared ReadOnly Property LevelInfoCannotbeDeleted() As String
                    Get
                        Return "Selected Level Info is used in a transaction and cannot be deleted."
                    End Get
                End Property

                Public Shared ReadOnly Property LevelInfoDeletedSucessfully() As String
                    Get
                        Return "Selected Chart of Accounts entry was deleted successfully."
                    End Get
                End Property

                ''' <summary>
                ''' Success text for adding the next fiscal year. It has no placeholder, so the year
                ''' itself is not shown.
                ''' </summary>
                Public Shared ReadOnly Property NextFiscalYearAdded() As String
                    Get
                        Return "Next Fiscal Year added successfully."
                    End Get
                End Property

                ''' <summary>
                ''' NoMatchesForTheSelectedCode and SelectedCodeMatchesFound cover zero matches and
                ''' some matches for the same search.
                ''' </summary>
                Public Shared ReadOnly Property NoMatchesForTheSelectedCode() As String
                    Get
                        Return "No matches found for the selected code."
                    End Get
                End Property

                ''' <summary>
                ''' The noun stays plural for every count, so
                ''' String.Format(SelectedCodeMatchesFound, 1) gives "Found 1 matches. Continue?".
                ''' </summary>
                Public Shared ReadOnly Property SelectedCodeMatchesFound() As String
                    Get
                        ' Example: String.Format(SelectedCodeMatchesFound, 3) gives "Found 3
                        ' matches. Continue?". Zero matches has its own text in
                        ' NoMatchesForTheSelectedCode, so "Found 0 matches" never comes from this
                        ' pair when that one is chosen.
                        Return "Found {0} matches. Continue?"
                    End Get
                End Property

                ''' <summary>
                ''' CodeReplaceSuccessful and CodeReplaceFailed form the outcome pair for a code
                ''' replace. Neither takes an argument.
                ''' </summary>
                Public Shared ReadOnly Property CodeReplaceSuccessful() As String
                    Get
                        Return "Code replace is successful."
                    End Get
                End Property

                Public Shared ReadOnly Property CodeReplaceFailed() As String
                    Get
                        Return "Code replace failed."
                    End Get
                End Property


            End Class

        End Class

        Partial Public Class Grant
            Partial Public Class GrantAllocation
                Partial Public Class ValidationErrorMessages
                    ''' <summary>
                    ''' The GrantAllocation validation texts use "is required." or "selection is
                    ''' required.", with no placeholders apart from InValidFiscalYearSelection.
                    ''' </summary>
                    Public Shared ReadOnly Property FundAllocationAmountRequired() As String
                        Get
                            Return "Fund allocation amount is required."
                        End Get
                    End Property

                    Public Shared ReadOnly Property FundSelectionRequired() As String
                        Get
                            Return "Fund selection is required."
                        End Get
                    End Property

                    Public Shared ReadOnly Property FiscalYearRequired() As String
                        Get
                            Return "Fiscal year selection is required."
                        End Get
                    End Property

                    ''' <summary>
                    ''' Worked example: String.Format(InValidFiscalYearSelection, String.Join(", ",
                    ''' years)) with the two entries "A" and "B" gives "...Allowed fiscal year(s):
                    ''' A, B". Joining first turns the array into the single string that the text
                    ''' expects.
                    ''' </summary>
                    Public Shared ReadOnly Property InValidFiscalYearSelection() As String
                        Get
                            ' {0} must already be a single string. If a String array is passed as
                            ' the only argument, it binds as the whole argument list, so {0}
                            ' receives only the first element.
                            Return "Selected fiscal year is invalid. Allowed fiscal year(s): {0}"
                        End Get
                    End Property
                End Class

                Partial Public Class PromptMessages
                    ''' <summary>
                    ''' Grant and its nested GrantAllocation, LetterOfCredit and GrantAwardDocument
                    ''' classes each have PromptMessages.DeleteConfirmation. The enclosing class
                    ''' path decides which object the question names.
                    ''' </summary>
                    Public Shared ReadOnly Property DeleteConfirmation() As String
                        Get
                            Return "Do you want to delete this grant allocation?"
                        End Get
                    End Property
                End Class
            End Class

            Partial Public Class LetterOfCredit
                Partial Public Class ValidationErrorMessages
                    ''' <summary>
                    ''' The LetterOfCredit texts begin with "Letter of Credit - ", so the screen
                    ''' part is named in the message itself.
                    ''' </summary>
                    Public Shared ReadOnly Property TrackingNumberRequired() As String
                        Get
                            Return "Letter of Credit - Tracking Number is required."
                        End Get
                    End Property

                    Public Shared ReadOnly Property AmendmentNumberRequired() As String
                        Get
                            Return "Letter of Credit - Amendment Number is required."
                        End Get
                    End Property

                    Public Shared ReadOnly Property AuthorizedAmountRequired() As String
                        Get
                            Return "Letter of Credit - Authorized amount is required."
                        End Get
                    End Property

                    ''' <summary>
                    ''' LetterOfCredit has "is invalid" texts for both dates, but its
                    ''' ValidationErrorMessages class here has no "is required" date texts.
                    ''' GrantAwardDocument below has both kinds.
                    ''' </summary>
                    Public Shared ReadOnly Property InvalidEffectiveDate() As String
                        Get
                            Return "Letter of Credit - Effective Date is invalid."
                        End Get
                    End Property
                    Public Shared ReadOnly Property InvalidReceivedDate() As String
                        Get
                            Return "Letter of Credit - Received Date is invalid."
                        End Get
                    End Property
                End Class

                Partial Public Class PromptMessages
                    Public Shared ReadOnly Property DeleteConfirmation() As String
                        Get
                            Return "Do you want to delete this letter of credit?"
                        End Get
                    End Property
                End Class
            End Class

            Partial Public Class GrantAwardDocument
                Partial Public Class ValidationErrorMessages
                    ''' <summary>
                    ''' The same field set as LetterOfCredit, with the prefix "Grant Award Document
                    ''' - ".
                    ''' </summary>
                    Public Shared ReadOnly Property TrackingNumberRequired() As String
                        Get
                            Return "Grant Award Document - Tracking Number is required."
                        End Get
                    End Property

                    Public Shared ReadOnly Property AmendmentNumberRequired() As String
                        Get
                            Return "Grant Award Document - Amendment Number is required."
                        End Get
                    End Property

                    Public Shared ReadOnly Property AuthorizedAmountRequired() As String
                        Get
                            Return "Grant Award Document - Authorized amount is required."
                        End Get
                    End Property

                    Public Shared ReadOnly Property InvalidEffectiveDate() As String
                        Get
                            Return "Grant Award Document - Effective Date is invalid."
                        End Get
                    End Property

                    Public Shared ReadOnly Property InvalidReceivedDate() As String
                        Get
                            Return "Grant Award Document - Received Date is invalid."
                        End Get
                    End Property

                    ''' <summary>
                    ''' EffectiveDateRequired and ReceivedDateRequired cover a missing date. The
                    ''' InvalidEffectiveDate and InvalidReceivedDate members above cover a date that
                    ''' is present but invalid.
                    ''' </summary>
                    Public Shared ReadOnly Property EffectiveDateRequired() As String
                        Get
                            Return "Grant Award Document - Effective Date is required."
                        End Get
                    End Property

                    Public Shared ReadOnly Property ReceivedDateRequired() As String
                        Get
                            Return "Grant Award Document - Received Date is required."
                        End Get
                    End Property
                End Class

                Partial Public Class PromptMessages
                    Public Shared ReadOnly Property DeleteConfirmation() As String
                        Get
                            Return "Do you want to delete this grant award document?"
                        End Get
                    End Property
                End Class
            End Class

            Partial Public Class ValidationErrorMessages
                ''' <summary>
                ''' Grant-level texts with no prefix, unlike the nested LetterOfCredit and
                ''' GrantAwardDocument texts.
                ''' </summary>
                Public Shared ReadOnly Property GrantReferenceNumberRequired() As String
                    Get
                        Return "Grant Reference Number is required."
                    End Get
                End Property

                Public Shared ReadOnly Property GrantTitleRequired() As String
                    Get
                        Return "Grant Title is required."
                    End Get
                End Property

                Public Shared ReadOnly Property InValidGrantDates() As String
                    Get
                        ' States a strict order, so an end date equal to the start date is
                        ' described as invalid. This differs from the alert end-date message.
                        Return "Grant End Date should be greater than Grant Start Date."
                    End Get
                End Property

                ''' <summary>
                ''' InValidGrantStartDate and InValidGrantEndDate ask for a date to be selected.
                ''' They describe a missing value despite the InValid prefix in their names.
                ''' </summary>
                Public Shared ReadOnly Property InValidGrantStartDate() As String
                    Get
                        Return "Please select grant start date."
                    End Get
                End Property

                Public Shared ReadOnly Property InValidGrantEndDate() As String
                    Get
                        Return "Please select grant end date."
                    End Get
                End Property
            End Class

            Partial Public Class InformationMessages
                ''' <summary>
                ''' The four Grant outcome texts cover delete and save, each with a success and a
                ''' failure. None takes an argument.
                ''' </summary>
                Public Shared ReadOnly Property GrantDeleteSuccess() As String
                    Get
                        Return "Grant delete was successful."
                    End Get
                End Property

                Public Shared ReadOnly Property GrantDeleteFail() As String
                    Get
                        Return "Grant delete failed."
                    End Get
                End Property

                Public Shared ReadOnly Property GrantSaveSuccess() As String
                    Get
                        Return "Grant save was successful."
                    End Get
                End Property

                Public Shared ReadOnly Property GrantSaveFail() As String
                    Get
                        Return "Grant save failed."
                    End Get
                End Property
            End Class

            Partial Public Class PromptMessages
                ''' <summary>
                ''' Asks about the grant itself. The nested classes have their own delete questions
                ''' for their own records.
                ''' </summary>
                Public Shared ReadOnly Property DeleteConfirmation() As String
                    Get
                        Return "Do you want to delete this grant?"
                    End Get
                End Property
            End Class
        End Class

        Partial Public Class OtherIncome

            Partial Public Class ValidationErrorMessages
                ''' <summary>
                ''' Wording of an equality rule: the assigned total must match the income amount
                ''' exactly, not merely stay below it.
                ''' </summary>
                Public Shared ReadOnly Property IncomeAmountNotEqualToTotalAssigned As String
                    Get
                        ' Worked example: with a total income amount of 100.00 and 99.99 assigned,
                        ' the wording applies, because only exact equality satisfies it.
                        Return "Total Assigned must be equal to Total Income Amount."
                    End Get
                End Property

                ''' <summary>
                ''' The label shown is "Name Description".
                ''' </summary>
                Public Shared ReadOnly Property NoNameDescription As String
                    Get
                        Return "Name Description is a required field."
                    End Get
                End Property

                ''' <summary>
                ''' The missing-value case for the income amount.
                ''' IncomeAmountNotEqualToTotalAssigned covers an amount that is present but does
                ''' not match the total assigned.
                ''' </summary>
                Public Shared ReadOnly Property NoTotalIncomeAmount As String
                    Get
                        Return "Total Income Amount is a required field."
                    End Get
                End Property
            End Class

            Partial Public Class InformationMessages
                Public Shared ReadOnly Property SaveSuccess As String
                    Get
                        Return "Other Income Information was saved successfully."
                    End Get
                End Property

                ''' <summary>
                ''' Written "No Result Found." with a singular "Result". It is separate from the "No
                ''' results found." texts in FamilySearch and FamilyWorkFlow.
                ''' </summary>
                Public Shared ReadOnly Property NoResultFound As String
                    Get
                        Return "No Result Found."
                    End Get
                End Property

                ''' <summary>
                ''' Failure counterpart of SaveSuccess in this class. It has no placeholder for a
                ''' reason.
                ''' </summary>
                Public Shared ReadOnly Property OtherIncomeNotSaved As String
                    Get
                        Return "Other Income Save Failed."
                    End Get
                End Property

                ''' <summary>
                ''' ManuallyReconciledConfirmation asks the question and MarkedAsManuallyReconciled
                ''' confirms the result. Neither names the transaction.
                ''' </summary>
                Public Shared ReadOnly Property ManuallyReconciledConfirmation As String
                    Get
                        Return "Do you want to mark this transaction as Manually Reconciled?"
                    End Get
                End Property

                Public Shared ReadOnly Property MarkedAsManuallyReconciled As String
                    Get
                        Return "Transaction marked as Manually Reconciled."
                    End Get
                End Property
            End Class
        End Class

        Partial Public Class FundAllocation
            Partial Public Class ValidationErrorMessages
                Public Shared ReadOnly Property CurrentYearCalculatedRequired() As String
                    Get
                        ' {0} is prefixed to the sentence. Example: with "Fund A", the result is
                        ' "Fund A - Calculated Allocation Amount is required."
                        Return "{0} - Calculated Allocation Amount is required."
                    End Get
                End Property

                ''' <summary>
                ''' Only {0} is replaced. The "0" at the end of the sentence is a plain digit, so
                ''' String.Format(AllocationRequired, "Fund A") gives "Fund A - Assigned Allocation
                ''' Amount must be greater than or equal to 0.".
                ''' </summary>
                Public Shared ReadOnly Property AllocationRequired() As String
                    Get
                        ' The wording sets the allowed range at zero or more: 0 is accepted, and
                        ' any negative amount is not.
                        Return "{0} - Assigned Allocation Amount must be greater than or equal to 0."
                    End Get
                End Property
            End Class
        End Class

    End Class

End Class
