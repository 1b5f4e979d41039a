' Supplies the program's fixed English texts for users: validation errors, confirmations, warnings
' and success notices for breast pump issuance, care plans, certification, child health, clinics,
' local agencies, customer service issues, inventory types and manufacturers, plus image paths for
' dashboard group boxes. Each member is a Shared ReadOnly property whose getter only returns a
' literal, so callers read it without an instance through its full nested path, such as
' StringTable.Clinic.ValidationErrorMessages.ClinicNameRequired. Nested classes group the texts
' first by feature and then by kind, and the same kind names (ValidationErrorMessages,
' InformationalMessages, WarningMessages) recur under several features, so only the full path
' tells two members apart. Texts holding {0} or {1} are composite format strings that need their
' values supplied through String.Format or a similar call before display; the others are shown as
' they stand. No member keeps state or depends on the order of calls.
Partial Public Class StringTable
    Partial Public Class BreastPumpIssuance

        ''' <summary>
        ''' Each getter returns a string literal, and .NET interns literals, so every read yields
        ''' the same string instance and no backing field or cache is needed.
        ''' </summary>
        Public Shared ReadOnly Property IssuanceReasonRequired As String
            Get
                ' The slash lets one message serve both an issuance and a reservation, so the user
                ' is not told which of the two flows lacked the reason.
                Return "Issuance/Reservation reason is required."
            End Get
        End Property

        ''' <summary>
        ''' Pairs with ExpectedReturnDateShouldBeFutureDate further down: this text covers a date
        ''' that is absent, and that one covers a date that lies before today.
        ''' </summary>
        Public Shared ReadOnly Property ExpectedReturnDateRequired As String
            Get
                Return "Expected return date is required."
            End Get
        End Property

        ''' <summary>
        ''' Whatever its name suggests, the text is a warning that the chosen pump is not the
        ''' recommended one; it is not a required-field message like its neighbours.
        ''' </summary>
        Public Shared ReadOnly Property RecommandedPumpType As String
            Get
                Return "You have selected a non-recommended breast pump."
            End Get
        End Property

        Public Shared ReadOnly Property SignatureRequired As String
            Get
                Return "Signature is required."
            End Get
        End Property

        ''' <summary>
        ''' SecondaryContactFirstName and SecondaryContactLastName lack the Required suffix carried
        ''' by the phone-number member after them, yet all three return required-field messages, so
        ''' search by text as well as by name.
        ''' </summary>
        Public Shared ReadOnly Property SecondaryContactFirstName As String
            Get
                Return "Secondary Contact First Name is required."
            End Get
        End Property

        Public Shared ReadOnly Property SecondaryContactLastName As String
            Get
                Return "Secondary Contact Last Name is required."
            End Get
        End Property

        Public Shared ReadOnly Property SecondaryContactPhoneNumberRequired As String
            Get
                Return "Secondary Contact Phone Number is required."
            End Get
        End Property

        ''' <summary>
        ''' A single message covers a driver license or any other form of ID, so the user is not
        ''' told which of the two was expected.
        ''' </summary>
        Public Shared ReadOnly Property ParticipantsDriveLicenseIDRequired As String
            Get
                Return "Participant's Driver License ID, or other form of ID is required."
            End Get
        End Property

        ''' <summary>
        ''' Worded as "is empty" rather than "is required", so it reads as a report on a value
        ''' already present but blank rather than on an unfilled field.
        ''' </summary>
        Public Shared ReadOnly Property SerialNumberEmpty As String
            Get
                Return "Serial Number is empty."
            End Get
        End Property

        ''' <summary>
        ''' ActualReturnDateRequired and ActualReturnDateShouldNotBeFutureDate form the actual-date
        ''' pair: the actual return date must be present and must not lie after today, the reverse
        ''' of the rule for the expected date.
        ''' </summary>
        Public Shared ReadOnly Property ActualReturnDateRequired As String
            Get
                Return "Actual Return Date is required."
            End Get
        End Property

        Public Shared ReadOnly Property IssuedItemPropertyOfSomeoneElse As String
            Get
                ' {0} takes the current holder's display text;
                ' String.Format(IssuedItemPropertyOfSomeoneElse, "Clinic 12") yields "This item is
                ' currently property of Clinic 12. It must be either returned to them or
                ' transferred here." Calling String.Format with no argument raises
                ' FormatException, and showing the raw text prints the literal braces.
                Return "This item is currently property of {0}. It must be either returned to them or transferred here."
            End Get
        End Property

        Public Shared ReadOnly Property ActualReturnDateShouldNotBeFutureDate As String
            Get
                Return "Actual Return Date can not be a date in future."
            End Get
        End Property

        ''' <summary>
        ''' The text states that the expected return date may not lie before today, so today itself
        ''' is acceptable by this wording.
        ''' </summary>
        Public Shared ReadOnly Property ExpectedReturnDateShouldBeFutureDate As String
            Get
                Return "Expected Return Date can not be a date in past."
            End Get
        End Property

        ''' <summary>
        ''' Save-failure texts carry different names across features (ErrorOnSave here,
        ''' ErrorOnSaving under Certification.Termination, ErrorSaving under Clinic and
        ''' LocalAgency), so check the exact name when referring to one.
        ''' </summary>
        Public Shared ReadOnly Property ErrorOnSave As String
            Get
                Return "Error occurred attempting to save Breast Pump information."
            End Get
        End Property

        ''' <summary>
        ''' Three success texts cover a saved follow-up, a completed return and an update of pump
        ''' details; BreastPumpReturnUpdateSucess must be referenced with its name exactly as
        ''' written.
        ''' </summary>
        Public Shared ReadOnly Property BreastPumpFollowUpSaveSuccess As String
            Get
                Return "Breast Pump follow up information was saved successfully."
            End Get
        End Property

        Public Shared ReadOnly Property BreastPumpReturnSaveSuccess As String
            Get
                Return "Breast Pump was returned successfully."
            End Get
        End Property

        Public Shared ReadOnly Property BreastPumpReturnUpdateSucess As String
            Get
                Return "Breast Pump information was updated successfully."
            End Get
        End Property

        ''' <summary>
        ''' Covers asking for more units than the stock holds, while WarehouseIsOutOfStock further
        ''' down covers a stock with no units at all; with 3 in stock, asking for 5 fits this text
        ''' and a stock of 0 fits the other.
        ''' </summary>
        Public Shared ReadOnly Property ItemIsOutOfStock As String
            Get
                Return "Cannot issue more of an item than is currently in stock."
            End Get
        End Property

        ''' <summary>
        ''' QuestionsSaved and the required-field texts after it (QuestionTypeRequired,
        ''' IssuanceTypeRequired, QuestionTextRequired) together with InvalidSortOrder concern the
        ''' maintenance of issuance questions rather than the issuance of a pump itself.
        ''' </summary>
        Public Shared ReadOnly Property QuestionsSaved As String
            Get
                Return "Breast Pump Issuance Questions and Answers were saved successfully."
            End Get
        End Property

        Public Shared ReadOnly Property QuestionTypeRequired As String
            Get
                Return "Question Type is required."
            End Get
        End Property

        Public Shared ReadOnly Property IssuanceTypeRequired As String
            Get
                Return "Breast Pump Issuance Type is required."
            End Get
        End Property

        Public Shared ReadOnly Property QuestionTextRequired As String
            Get
                Return "Question Text is required."
            End Get
        End Property

        ''' <summary>
        ''' The lower bound of 1 is written into the literal, so sort orders 1, 2 and 3 satisfy it
        ''' and 0 does not; a different minimum needs new wording here.
        ''' </summary>
        Public Shared ReadOnly Property InvalidSortOrder As String
            Get
                Return "Sort Order must be greater than or equal to 1."
            End Get
        End Property

        ''' <summary>
        ''' Unlike the sentences around it, this nested class returns a string identical to the
        ''' property's own name, so name and value stay matched only while both are edited together.
        ''' </summary>
        Public Class Constants
            Public Shared ReadOnly Property SelectedTransactionType As String
                Get
                    Return "SelectedTransactionType"
                End Get
            End Property
        End Class

        Public Shared ReadOnly Property WarehouseIsOutOfStock As String
            Get
                Return "No items are currently in stock."
            End Get
        End Property

        Public Shared ReadOnly Property ProductTypeRequired As String
            Get
                Return "A Product Type must be selected"
            End Get
        End Property

        ''' <summary>
        ''' Same wording rule as ExpectedReturnDateShouldBeFutureDate: the follow-up date may not
        ''' lie before today.
        ''' </summary>
        Public Shared ReadOnly Property FollowUpDateShouldBeFutureDate As String
            Get
                Return "Follow-Up Date can not be a date in past."
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Prompts and captions come in pairs for confirmation dialogs: SavePrompt with SaveCaption,
    ''' CancelPrompt with CancelCaption, and GenericPrompt with GenericCaption, the caption being
    ''' the short heading and the prompt the full question.
    ''' </summary>
    Public Class ButtonPanel

        Public Shared ReadOnly Property SavePrompt As String
            Get
                Return "Are you sure you want to save?"
            End Get
        End Property

        Public Shared ReadOnly Property CancelPrompt As String
            Get
                Return "Are you sure you want to cancel?"
            End Get
        End Property

        Public Shared ReadOnly Property SaveCaption As String
            Get
                Return "Save?"
            End Get
        End Property

        Public Shared ReadOnly Property CancelCaption As String
            Get
                Return "Cancel?"
            End Get
        End Property

        Public Shared ReadOnly Property GenericCaption As String
            Get
                Return ""
            End Get
        End Property

        Public Shared ReadOnly Property GenericPrompt As String
            Get
                Return "Are you sure?"
            End Get
        End Property

        ''' <summary>
        ''' The ToolTipCaption members are one-word labels without a question mark, so
        ''' SaveToolTipCaption reads "Save" while SaveCaption reads "Save?"; pick the family by
        ''' where the text is shown.
        ''' </summary>
        Public Shared ReadOnly Property SaveToolTipCaption As String
            Get
                Return "Save"
            End Get
        End Property

        Public Shared ReadOnly Property OKToolTipCaption As String
            Get
                Return "OK"
            End Get
        End Property

        Public Shared ReadOnly Property NextToolTipCaption As String
            Get
                Return "Next"
            End Get
        End Property

        Public Shared ReadOnly Property BackToolTipCaption As String
            Get
                Return "Back"
            End Get
        End Property

        Public Shared ReadOnly Property CancelToolTipCaption As String
            Get
                Return "Cancel"
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Goal texts for the care plan are split into confirmations and refusals in MaintainGoals and
    ''' success notices in InformationalMessages.
    ''' </summary>
    Public Class CarePlan
        Public Class MaintainGoals
            Public Shared ReadOnly Property RemoveGoalConfirmation As String
                Get
                    Return "Do you want to remove the selected goal?"
                End Get
            End Property

            ''' <summary>
            ''' RemoveGoalConfirmation speaks of removing a selected goal, while this one speaks of
            ''' deleting a goal already assigned, so the two dialogs describe different actions.
            ''' </summary>
            Public Shared ReadOnly Property RemoveAssignedGoalConfirmation As String
                Get
                    Return "Do you want to delete the assigned goal?"
                End Get
            End Property

            ''' <summary>
            ''' Whatever its name suggests, the text is a refusal stating that a previously assigned
            ''' goal cannot be deleted, not a permission.
            ''' </summary>
            Public Shared ReadOnly Property AllowDelete As String
                Get
                    Return "Cannot delete the previously assigned goal."
                End Get
            End Property
        End Class

        ''' <summary>
        ''' Success notices for goals and for the nutrition assessment; they take no arguments, so
        ''' they can be shown without formatting.
        ''' </summary>
        Public Class InformationalMessages
            Public Shared ReadOnly Property GoalSaved As String
                Get
                    Return "The goal was saved successfully."
                End Get
            End Property

            Public Shared ReadOnly Property NutritionAssessmentSaved As String
                Get
                    Return "The nutrition assessment was saved successfully."
                End Get
            End Property
        End Class
    End Class

    Public Class Certification

        ''' <summary>
        ''' {0} takes the person's name and {1} the assessment deadline; vbCrLf joins three lines,
        ''' so the dialog shows the statement, the consequence and the question on separate lines.
        ''' String.Format(text, "P", "D") yields "P will be certified based on presumptive
        ''' eligibility.", then a line naming D as the deadline, then "Do you wish to continue?".
        ''' Fewer than two arguments raise FormatException.
        ''' </summary>
        Public Shared ReadOnly Property PresumptiveCertificationMessage As String
            Get
                Return "{0} will be certified based on presumptive eligibility." & vbCrLf &
                        "If her assessment is not completed on or before {1}, the certifcation will be terminated." & vbCrLf &
                        "Do you wish to continue?"
            End Get
        End Property

        ''' <summary>
        ''' Both this text and CertificationSaveSuccess take one argument;
        ''' String.Format(CertificationSaveSuccess, "P") yields "P was certified successfully."
        ''' </summary>
        Public Shared ReadOnly Property PresumptiveCertificationCompleteMessage As String
            Get
                Return "Certification process is complete for {0}."
            End Get
        End Property

        Public Shared ReadOnly Property CertificationSaveSuccess As String
            Get
                Return "{0} was certified successfully."
            End Get
        End Property

        ''' <summary>
        ''' Holds the texts for both terminating and reinstating a certification, plus failures
        ''' reported for EBT operations.
        ''' </summary>
        Public Class Termination

            ''' <summary>
            ''' TerminationReasonRequired and ReinstatementReasonRequired are separate texts, so the
            ''' two dialogs can report a missing reason with their own wording.
            ''' </summary>
            Public Shared ReadOnly Property TerminationReasonRequired As String
                Get
                    Return "Termination reason is a required field."
                End Get
            End Property

            Public Shared ReadOnly Property DeceasedDateRequired As String
                Get
                    Return "Deceased date is a required field."
                End Get
            End Property

            ''' <summary>
            ''' The rule stated is that a deceased date may be today or earlier but never later than
            ''' today.
            ''' </summary>
            Public Shared ReadOnly Property DeceasedDateInvalid As String
                Get
                    Return "Deceased date cannot be greater than today's date."
                End Get
            End Property

            Public Shared ReadOnly Property ReinstatementReasonRequired As String
                Get
                    Return "Reinstatement reason is a required field."
                End Get
            End Property

            ''' <summary>
            ''' Each success notice here comes in a plain form and a WithArgument form whose {0}
            ''' takes a name and adds the possessive;
            ''' String.Format(CertificationTerminatedWithArgument, "P") yields "P's current
            ''' certification was terminated successfully. Benefits issuance will be prevented."
            ''' </summary>
            Public Shared ReadOnly Property CertificationTerminated As String
                Get
                    Return "Current certification was terminated successfully. Benefits issuance will be prevented."
                End Get
            End Property

            Public Shared ReadOnly Property CertificationTerminatedWithArgument As String
                Get
                    Return "{0}'s current certification was terminated successfully. Benefits issuance will be prevented."
                End Get
            End Property

            ''' <summary>
            ''' States the precondition for terminating: the individual must currently be certified.
            ''' </summary>
            Public Shared ReadOnly Property NotCertifiedTerminationFailed As String
                Get
                    Return "Unable to terminate certification. Individual is not certified."
                End Get
            End Property

            Public Shared ReadOnly Property ErrorOnSaving As String
                Get
                    Return "Error occurred attempting to save certification information."
                End Get
            End Property

            Public Shared ReadOnly Property CertificationReinstated As String
                Get
                    Return "Current certification was reinstated successfully. Benefits issuance will be allowed."
                End Get
            End Property

            ''' <summary>
            ''' Mirrors CertificationTerminatedWithArgument for reinstatement, and tells the user
            ''' that benefits issuance is allowed again rather than prevented.
            ''' </summary>
            Public Shared ReadOnly Property CertificationReinstatedWithArgument As String
                Get
                    Return "{0}'s current certification was reinstated successfully. Benefits issuance will be allowed."
                End Get
            End Property

            ''' <summary>
            ''' Failure texts for EBT steps: voiding future benefits, deactivating an EBA in
            ''' singular and plural wording, and activating an EBA.
            ''' </summary>
            Public Shared ReadOnly Property FutureEBTVoidsFailed As String
                Get
                    Return "Future benefit(s) are not voided in EBT."
                End Get
            End Property

            Public Shared ReadOnly Property EBADeactivationFailed As String
                Get
                    Return "EBA not deactivated in EBT."
                End Get
            End Property

            Public Shared ReadOnly Property EBAActivationFailed As String
                Get
                    Return "EBA not activated in EBT."
                End Get
            End Property

            ''' <summary>
            ''' Differs from EBADeactivationFailed only by the "(s)" wording, so choose between the
            ''' two by how many accounts the message covers.
            ''' </summary>
            Public Shared ReadOnly Property EBADeactivationsFailed As String
                Get
                    Return "EBA(s) not deactivated in EBT."
                End Get
            End Property

        End Class

        ''' <summary>
        ''' Texts for extending a certification, from success through the refusals to the dialog
        ''' title.
        ''' </summary>
        Public Class Extension

            ''' <summary>
            ''' {0} takes the name and {1} the new end date; String.Format(ExtensionSuccess, "P",
            ''' "D") yields "P's certification extended upto D."
            ''' </summary>
            Public Shared ReadOnly Property ExtensionSuccess As String
                Get
                    Return "{0}'s certification extended upto {1}."
                End Get
            End Property

            ''' <summary>
            ''' Framed as a Yes/No question: Yes schedules the appointment now and No extends to the
            ''' date put in {1}, while {0} takes the name. The 30-day window is written into the
            ''' literal, so a different window needs new wording.
            ''' </summary>
            Public Shared ReadOnly Property SubsequentCertificationRequired As String
                Get
                    Return "{0} is not scheduled for a subsequent certification appointment within 30 days. Select Yes to schedule the appointment now. Select No to extend certification to ({1})."
                End Get
            End Property

            ''' <summary>
            ''' Refusal rule: when the next certification appointment falls on or before the current
            ''' end date, no extension is possible; {0} shows that end date inside the parentheses.
            ''' </summary>
            Public Shared ReadOnly Property SubsequentCertificationScheduledBeforeEnddate As String
                Get
                    Return "Cannot extend certification because subsequent certification appointment is scheduled on or before current certification's end date({0})."
                End Get
            End Property

            ''' <summary>
            ''' The limit stated is the child's fifth birthday; an extension may not reach past it.
            ''' </summary>
            Public Shared ReadOnly Property ChildCategoricallyIneligible As String
                Get
                    Return "Certification cannot be extended beyond the child's fifth birthday."
                End Get
            End Property

            ''' <summary>
            ''' {0} takes the name; String.Format(AlreadyExtended, "P") yields "P's certification is
            ''' already extended."
            ''' </summary>
            Public Shared ReadOnly Property AlreadyExtended As String
                Get
                    Return "{0}'s certification is already extended."
                End Get
            End Property

            ''' <summary>
            ''' A title rather than a message, for the dialog that asks about the extension.
            ''' </summary>
            Public Shared ReadOnly Property ExtendMsgBoxTitle As String
                Get
                    Return "Extend Certification"
                End Get
            End Property

        End Class

    End Class

    Public Class ChildHealth

        ''' <summary>
        ''' Declares no members in this declaration; the child-health texts below sit in
        ''' InformationalMessages even though several of them are questions or refusals.
        ''' </summary>
        Public Class ValidationErrorMessages
        End Class

        Public Class InformationalMessages

            Public Shared ReadOnly Property ChildHealthSaveSuccess As String
                Get
                    Return "Health Information was saved successfully."
                End Get
            End Property

            Public Shared ReadOnly Property ChildHealthSaveFaliure As String
                Get
                    Return "Error occurred attempting to save Health Information."
                End Get
            End Property

            ''' <summary>
            ''' Tells the user that the mother's certification has already ended and that a new one
            ''' is needed, rather than offering to change the old one.
            ''' </summary>
            Public Shared ReadOnly Property ReCertificationAlert As String
                Get
                    Return "The Mother's current certification has already ended.  Please re-apply for another certification."
                End Get
            End Property

            ''' <summary>
            ''' A Yes/No question: it asks whether to terminate the current breastfeeding
            ''' certification once the mother no longer qualifies for a non-breastfeeding one.
            ''' </summary>
            Public Shared ReadOnly Property TerminateCertificationConfirmation As String
                Get
                    Return "The Mother is no longer eligible for non breastfeeding certification.  Do you want to terminate current breastfeeding certification?"
                End Get
            End Property

            ''' <summary>
            ''' WICCategoryChangetoNBFConfirmation and WICCategoryChangetoBFConfirmation are mirror
            ''' questions; pick by the category the save would move the mother into,
            ''' Non-Breastfeeding or Breastfeeding.
            ''' </summary>
            Public Shared ReadOnly Property WICCategoryChangetoNBFConfirmation As String
                Get
                    Return "Saving current health information will change Mother's WIC category to 'Non-Breastfeeding Woman'. Do you want to continue?"
                End Get
            End Property

            Public Shared ReadOnly Property WICCategoryChangetoBFConfirmation As String
                Get
                    Return "Saving current health information will change Mother's WIC category to 'Breastfeeding Woman'. Do you want to continue?"
                End Get
            End Property

            ''' <summary>
            ''' States the rule that a change of the certification's WIC category may not happen on
            ''' the same day as the certified date.
            ''' </summary>
            Public Shared ReadOnly Property CategoryChangeNotAllowedOnTheSameDayAsCertifiedDate As String
                Get
                    Return "Saving current health information will change Mother's certification WIC category which is not allowed on the same day as certified date."
                End Get
            End Property
        End Class

    End Class

    ''' <summary>
    ''' Nicotine and tobacco texts: one heading for the days-per-week entry and two questions that
    ''' differ only by period, pregnancy or postpartum.
    ''' </summary>
    Public Class HealthInformation
        Public Class InformationalMessages

            Public Shared ReadOnly Property SmokingTitle As String
                Get
                    Return "Nicotine and Tobacco Use: Days Per Week"
                End Get
            End Property

            Public Shared ReadOnly Property SmokingQuestionPregnant As String
                Get
                    Return "Nicotine or tobacco use during current pregnancy?"
                End Get
            End Property

            Public Shared ReadOnly Property SmokingQuestionPostpartum As String
                Get
                    Return "Nicotine or tobacco use during postpartum period?"
                End Get
            End Property

        End Class
    End Class

    Public Class Clinic

        ''' <summary>
        ''' ClinicUpdate reports an edit of an existing clinic and ClinicCreate the first save of a
        ''' new one, so choose by whether the clinic existed before the save.
        ''' </summary>
        Public Shared ReadOnly Property ClinicUpdate As String
            Get
                Return "Clinic information was updated successfully."
            End Get
        End Property

        Public Shared ReadOnly Property ClinicCreate As String
            Get
                Return "New Clinic information was saved successfully"
            End Get
        End Property

        Public Shared ReadOnly Property ErrorSaving As String
            Get
                Return "Error occurred attempting to save Clinic information."
            End Get
        End Property

        ''' <summary>
        ''' Has the same wording as LocalAgency.NoDataChange but is a separate property, so editing
        ''' one text leaves the other unchanged.
        ''' </summary>
        Public Shared ReadOnly Property NoDataChange As String
            Get
                Return "No changes were made since last save operation."
            End Get
        End Property

        Public Class ValidationErrorMessages
            ''' <summary>
            ''' The work location texts that follow escalate from State Agency to Local Agency to
            ''' Clinic, and the mode texts distinguish selecting any mode, a Local Agency or Clinic
            ''' mode, or specifically a Clinic mode.
            ''' </summary>
            Public Shared ReadOnly Property StateAgencyRequired As String
                Get
                    Return "State Agency is a required field. Please select a State Agency."
                End Get
            End Property

            Public Shared ReadOnly Property LocationTypeRequired As String
                Get
                    Return "Work location mode needs to be selected. Please select a work location mode."
                End Get
            End Property

            Public Shared ReadOnly Property LocalAgencyOrClinicModeRequired As String
                Get
                    Return "Local Agency location mode or Clinic work location mode needs to be selected."
                End Get
            End Property

            Public Shared ReadOnly Property ClinicModeRequired As String
                Get
                    Return "Clinic work location mode needs to be selected."
                End Get
            End Property

            Public Shared ReadOnly Property LocalAgencyRequired As String
                Get
                    Return "Local Agency is a required field. Please select a Local Agency."
                End Get
            End Property

            Public Shared ReadOnly Property ClinicRequired As String
                Get
                    Return "Clinic is a required field. Please select a Clinic."
                End Get
            End Property

            ''' <summary>
            ''' Offers two ways out in one sentence: choose a different work location mode or value,
            ''' or log in to reach the Dashboard.
            ''' </summary>
            Public Shared ReadOnly Property NotAccessibleByUser As String
                Get
                    Return "The page you are trying to navigate is not authorized. Please select different Work location Mode/Value Or login to continue to Dashboard"
                End Get
            End Property

            Public Shared ReadOnly Property ClinicNameRequired As String
                Get
                    Return "Clinic Name is a required field."
                End Get
            End Property

            Public Shared ReadOnly Property EBTStartDateRequired As String
                Get
                    Return "EBT Start Date is a required field."
                End Get
            End Property

            ''' <summary>
            ''' The rule stated is that the EBT End Date may equal the Start Date but not precede
            ''' it.
            ''' </summary>
            Public Shared ReadOnly Property InvalidEBTEndDate As String
                Get
                    Return "EBT End Date can not be less than Start Date."
                End Get
            End Property

            Public Shared ReadOnly Property FiscalYearTypeRequired As String
                Get
                    Return "Fiscal Year Type is a required field."
                End Get
            End Property

            ''' <summary>
            ''' DuplicateClinicName, DuplicateClinicAlternateId and DuplicateClinicPhysicalAddress
            ''' state three separate uniqueness rules among clinics: name, alternate ID and physical
            ''' address.
            ''' </summary>
            Public Shared ReadOnly Property DuplicateClinicName As String
                Get
                    Return "Duplicate Clinic Name. Clinic with the same name already exists."
                End Get
            End Property

            ''' <summary>
            ''' {0} shows the end date entered; String.Format(InvalidClinicEndDate, "D") yields
            ''' "Clinic End Date (D) can not be less than today." The sibling
            ''' ClinicOperationDateRangeInValid fills its {0} the same way but compares with the
            ''' start date instead.
            ''' </summary>
            Public Shared ReadOnly Property InvalidClinicEndDate As String
                Get
                    Return "Clinic End Date ({0}) can not be less than today."
                End Get
            End Property

            Public Shared ReadOnly Property ClinicOperationDateRangeInValid As String
                Get
                    Return "Clinic End Date ({0}) can not be less than Clinic Start Date."
                End Get
            End Property

            Public Shared ReadOnly Property DuplicateClinicAlternateId As String
                Get
                    Return "Duplicate Alternate Id. Clinic with the same Alternate Id already exists."
                End Get
            End Property

            Public Shared ReadOnly Property DuplicateClinicPhysicalAddress As String
                Get
                    Return "Duplicate Physical Address. Clinic with the same Physical Address already exists."
                End Get
            End Property

            ''' <summary>
            ''' An either-or rule: a clinic needs a telephone number or an email, and either one
            ''' alone satisfies it.
            ''' </summary>
            Public Shared ReadOnly Property ClinicEmailOrTelephoneRequired As String
                Get
                    Return "Either Clinic Telephone or Clinic Email is required."
                End Get
            End Property

            Public Shared ReadOnly Property AltitudeRangeRequired As String
                Get
                    Return "Altitude Range is a required field."
                End Get
            End Property

            ''' <summary>
            ''' The limits 10000 miles here and 100000 square feet in InvalidClinicSpace are written
            ''' into the literals and both say "less than", so 9999 miles passes by the wording and
            ''' 10000 does not.
            ''' </summary>
            Public Shared ReadOnly Property InvalidReferralRadius As String
                Get
                    Return "Referral Radius should be less than 10000 Miles."
                End Get
            End Property

            Public Shared ReadOnly Property InvalidClinicSpace As String
                Get
                    Return "Clinic Space should be less than 100000 Sq Ft."
                End Get
            End Property

            ''' <summary>
            ''' Despite the bare name StartDate, the text is a required-field message;
            ''' ClinicStartDateInValid after it covers a start date before today.
            ''' </summary>
            Public Shared ReadOnly Property StartDate As String
                Get
                    Return "Clinic Start Date is a required field."
                End Get
            End Property

            Public Shared ReadOnly Property ClinicStartDateInValid As String
                Get
                    Return "Clinic Start Date should be greater than or equal to today's date."
                End Get
            End Property

            ''' <summary>
            ''' Refusal text: a force check-in is not possible in offline mode or from the offline
            ''' hub.
            ''' </summary>
            Public Shared ReadOnly Property CannotForceCheckInFromOffline As String
                Get
                    Return "Clinics cannot be 'force check-in' in offline mode or from offline hub."
                End Get
            End Property

        End Class

        Public Class ClinicConfiguration
            Public Class ValidationErrorMessages
                ''' <summary>
                ''' Configuration-screen texts, reached through
                ''' StringTable.Clinic.ClinicConfiguration.ValidationErrorMessages, which is
                ''' distinct from StringTable.Clinic.ValidationErrorMessages above.
                ''' </summary>
                Public Shared ReadOnly Property OpenAccessWindowNumberOfDaysRequired As String
                    Get
                        Return "Open Access Window (Number of Days) is a required field."
                    End Get
                End Property

                ''' <summary>
                ''' The bound appears in the literal as "less than 365", so 364 days fits the
                ''' wording and 365 does not.
                ''' </summary>
                Public Shared ReadOnly Property OpenAccessWindowNumberOfDaysLimitExceeded As String
                    Get
                        Return "Please enter valid Open Access Window Days (less than 365)."
                    End Get
                End Property

                Public Shared ReadOnly Property OperationTypeRequired As String
                    Get
                        Return "Operation Type is a required field."
                    End Get
                End Property

                Public Shared ReadOnly Property CheckPrinterNameRequired As String
                    Get
                        Return "Check Printer Name is a required field."
                    End Get
                End Property

                Public Shared ReadOnly Property PrinterPasswordRequired As String
                    Get
                        Return "Printer Password is a required field."
                    End Get
                End Property

                ''' <summary>
                ''' Three tray numbers are required separately (check printer, FM printer, CVB
                ''' printer), each with its own text so the user sees which one is missing.
                ''' </summary>
                Public Shared ReadOnly Property CheckPrinterTrayNumberRequired As String
                    Get
                        Return "Check Printer Tray Number is a required field."
                    End Get
                End Property

                Public Shared ReadOnly Property FMPrinterTrayNumberRequired As String
                    Get
                        Return "FM Printer Tray Number is a required field."
                    End Get
                End Property

                Public Shared ReadOnly Property CVBPrinterTrayNumberRequired As String
                    Get
                        Return "CVB Printer Tray Number is a required field."
                    End Get
                End Property

                Public Shared ReadOnly Property OfflineClinicCheckInAlertNumberOfDaysRequired As String
                    Get
                        Return "Offline Clinic Check-In Alert Days (Number of Days) is a required field."
                    End Get
                End Property

                ''' <summary>
                ''' The bound appears in the literal as "less than 30", so 29 days fits the wording
                ''' and 30 does not.
                ''' </summary>
                Public Shared ReadOnly Property OfflineClinicCheckInAlertNumberOfDaysLimitExceeded As String
                    Get
                        Return "Enter valid Offline Clinic Check-In Alert Days (less than 30)."
                    End Get
                End Property

                Public Shared ReadOnly Property ResourceBasedTemplateNotAllowed As String
                    Get
                        ' {1} appears twice, and String.Format replaces every occurrence;
                        ' String.Format(ResourceBasedTemplateNotAllowed, "S", "E") yields "Number
                        ' Based templates have been applied from S to E for the clinic.  Resources
                        ' Based templates can be applied after E." NumberBasedTemplateNotAllowed
                        ' mirrors it with the template kinds swapped.
                        Return "Number Based templates have been applied from {0} to {1} for the clinic.  Resources Based templates can be applied after {1}."
                    End Get
                End Property

                Public Shared ReadOnly Property NumberBasedTemplateNotAllowed As String
                    Get
                        Return "Resource Based templates have been applied from {0} to {1} for the clinic.  Number Based templates can be applied after {1}."
                    End Get
                End Property

            End Class

        End Class

        Public Class RoleAssociation
            Public Class ValidationErrorMessages

                ''' <summary>
                ''' The two FTE texts disagree at the boundary by their wording: InValidFTEValue
                ''' speaks of a total above 1, AddRoleLimit of a total of 1 or more. At a total of 1
                ''' only AddRoleLimit applies, and at 1.25 both do.
                ''' </summary>
                Public Shared ReadOnly Property InValidFTEValue As String
                    Get
                        Return "Total FTE value for user exceeded '1'. Please refer to 'FTE Details' and 'FTE Overage' sections below for more information."
                    End Get
                End Property

                Public Shared ReadOnly Property AddRoleLimit As String
                    Get
                        Return "Roles cannot be added further as Total FTE is greater than or equal to 1."
                    End Get
                End Property

                ''' <summary>
                ''' Requires at least one role; this text and the two FTE texts live in the
                ''' RoleAssociation group, not in Clinic.ValidationErrorMessages.
                ''' </summary>
                Public Shared ReadOnly Property RoleRequired As String
                    Get
                        Return "Please select at least one Role."
                    End Get
                End Property


            End Class
            Public Class InformationalMessages
                Public Shared ReadOnly Property RoleAssociationSaveSuccess As String
                    Get
                        Return "User role information was saved successfully."
                    End Get
                End Property
            End Class
            ''' <summary>
            ''' A title and a question for the role deletion dialog, held apart from the validation
            ''' and informational groups.
            ''' </summary>
            Public Class PromptMessages
                Public Shared ReadOnly Property DeleteConfirmationTitle As String
                    Get
                        Return "Delete Confirmation"
                    End Get
                End Property

                Public Shared ReadOnly Property DeleteRole As String
                    Get
                        Return "Are you sure you want to delete Role?"
                    End Get
                End Property
            End Class

        End Class

        Public Class WarningMessages
            ''' <summary>
            ''' {0} takes the closing date; String.Format(ClinicEndFiscalYearWarning, "D") yields
            ''' "The Clinic will be closed on D."
            ''' </summary>
            Public Shared ReadOnly Property ClinicEndFiscalYearWarning As String
                Get
                    Return "The Clinic will be closed on {0}."
                End Get
            End Property
        End Class
        Public Class InformationalMessages
            Public Shared ReadOnly Property OfflineClinicCheckInAlert As String
                Get
                    ' {0} takes the clinic and {1} the day count;
                    ' String.Format(OfflineClinicCheckInAlert, "North", 12) yields "Clinic North
                    ' is checked out for 12 days. Consider checking in."
                    Return "Clinic {0} is checked out for {1} days. Consider checking in."
                End Get
            End Property

            Public Shared ReadOnly Property OfflineClinicCheckReadOnlyMode As String
                Get
                    ' Tells the user that a disconnected clinic opens in read-only mode, rather
                    ' than refusing to open it.
                    Return "Selected clinic is disconnected, opens in read only mode."
                End Get
            End Property
        End Class
    End Class

    Public Class LocalAgency

        ''' <summary>
        ''' LocalAgencyUpdate and LocalAgencyCreate separate an edit from the first save, like the
        ''' clinic pair above.
        ''' </summary>
        Public Shared ReadOnly Property LocalAgencyUpdate As String
            Get
                Return "Local Agency information was updated successfully."
            End Get
        End Property

        Public Shared ReadOnly Property LocalAgencyCreate As String
            Get
                Return "New Local Agency information was saved successfully"
            End Get
        End Property

        ''' <summary>
        ''' {0} supplies the area's label, so one text serves any kind of regional area;
        ''' String.Format(RegionalAreaCreate, "Region") yields "New Region information was saved
        ''' successfully".
        ''' </summary>
        Public Shared ReadOnly Property RegionalAreaUpdate As String
            Get
                Return "{0} information was updated successfully."
            End Get
        End Property

        Public Shared ReadOnly Property RegionalAreaCreate As String
            Get
                Return "New {0} information was saved successfully"
            End Get
        End Property

        Public Shared ReadOnly Property ErrorSaving As String
            Get
                Return "Error occurred attempting to save Local Agency information."
            End Get
        End Property

        Public Shared ReadOnly Property NoDataChange As String
            Get
                Return "No changes were made since last save operation."
            End Get
        End Property

        Public Class ValidationErrorMessages

            ''' <summary>
            ''' The required-field texts here cover the agency's identity, its finance code, contact
            ''' person and fiscal years, each with its own member so the message names the missing
            ''' field.
            ''' </summary>
            Public Shared ReadOnly Property NameRequired As String
                Get
                    Return "The Name is a required field."
                End Get
            End Property

            Public Shared ReadOnly Property AlternateIdRequired As String
                Get
                    Return "Alternate Id is a required field."
                End Get
            End Property

            Public Shared ReadOnly Property FinanceBillingCodeRequired As String
                Get
                    Return "Finance/Billing Code is a required field."
                End Get
            End Property

            Public Shared ReadOnly Property ContactPersonLastName As String
                Get
                    Return "Contact Person Last Name is a required field."
                End Get
            End Property

            Public Shared ReadOnly Property ContactPersonFirstName As String
                Get
                    Return "Contact Person First Name is a required field."
                End Get
            End Property

            Public Shared ReadOnly Property StartFiscalYear As String
                Get
                    Return "Start Fiscal Year is a required field."
                End Get
            End Property

            Public Shared ReadOnly Property EndFiscalYear As String
                Get
                    Return "End Fiscal Year is a required field."
                End Get
            End Property

            ''' <summary>
            ''' The rule stated is that End Fiscal Year may equal Start Fiscal Year but not precede
            ''' it.
            ''' </summary>
            Public Shared ReadOnly Property FiscalYearRange As String
                Get
                    Return "End Fiscal Year can not be less than Start Fiscal Year."
                End Get
            End Property

            ''' <summary>
            ''' Four separate uniqueness rules among local agencies: name, Finance/Billing Code,
            ''' alternate ID, and physical and mailing addresses each on their own.
            ''' </summary>
            Public Shared ReadOnly Property DuplicateName As String
                Get
                    Return "Duplicate Local Agency Name. Local Agency with the same name already exists."
                End Get
            End Property

            Public Shared ReadOnly Property DuplicateFinanceBillingCode As String
                Get
                    Return "Duplicate Finance/Billing Code. Local Agency with the same Finance/Billing Code already exists."
                End Get
            End Property

            Public Shared ReadOnly Property DuplicateAlternateId As String
                Get
                    Return "Duplicate Alternate Id. Local Agency with the same Alternate Id already exists."
                End Get
            End Property

            Public Shared ReadOnly Property DuplicatePhysicalAddress As String
                Get
                    Return "Duplicate Physical Address. Local Agency with the same Physical Address already exists."
                End Get
            End Property

            Public Shared ReadOnly Property DuplicateMailingAddress As String
                Get
                    Return "Duplicate Mailing Address. Local Agency with the same Mailing Address already exists."
                End Get
            End Property

            ''' <summary>
            ''' Whatever its name suggests, the text asks for at least one working day, so an agency
            ''' with no working day selected fails this rule.
            ''' </summary>
            Public Shared ReadOnly Property LocalAgencyClosed As String
                Get
                    Return "Please select at least one Working Day."
                End Get
            End Property

            Public Shared ReadOnly Property LocalAgencyStartDateInValid As String
                Get
                    Return "Local Agency Start Date should be greater than or equal to today's date."
                End Get
            End Property

            ''' <summary>
            ''' ContactPersonTelephoneRequired demands the telephone alone, while
            ''' ContactPersonTelephoneOrEmailRequired accepts either one; pick the text that matches
            ''' the rule being checked.
            ''' </summary>
            Public Shared ReadOnly Property ContactPersonTelephoneRequired As String
                Get
                    Return "Contact Person Telephone is a required  field."
                End Get
            End Property

            Public Shared ReadOnly Property LocalAgencyEmailOrTelephoneRequired As String
                Get
                    Return "Either Local Agency Telephone or Local Agency Email is required."
                End Get
            End Property

            Public Shared ReadOnly Property ContactPersonTelephoneOrEmailRequired As String
                Get
                    Return "Either Contact Person Telephone or Contact Person Email is required."
                End Get
            End Property

            ''' <summary>
            ''' Email is nested inside ValidationErrorMessages, so its members are reached as
            ''' StringTable.LocalAgency.ValidationErrorMessages.Email.Required and .InvalidFormat.
            ''' </summary>
            Public Class Email

                Public Shared ReadOnly Property Required As String
                    Get
                        Return "Contact Person Email is a required  field."
                    End Get
                End Property

                Public Shared ReadOnly Property InvalidFormat As String
                    Get
                        ' The quoted sample inside the text shows the expected shape of a name, an
                        ' @ sign and a domain; it is plain text and takes no format argument.
                        Return "Please enter contact email in the following format: 'Name@Company.com'."
                    End Get
                End Property

            End Class

            Public Class Person

                ''' <summary>
                ''' Nested like Email, so the path is
                ''' StringTable.LocalAgency.ValidationErrorMessages.Person.TitleRequired.
                ''' </summary>
                Public Shared ReadOnly Property TitleRequired As String
                    Get
                        Return "Contact Person Title is a required field."
                    End Get
                End Property

            End Class

        End Class

        Public Class WarningMessages
            Public Shared ReadOnly Property LocalAgencyEndFiscalYearWarning As String
                Get
                    ' {0} takes the closing date, in the same way as
                    ' Clinic.WarningMessages.ClinicEndFiscalYearWarning.
                    Return "The Local Agency will be closed on {0}."
                End Get
            End Property

        End Class

    End Class

    Public Class CustomerServiceIssue

        Public Class ValidationErrorMessages

            ''' <summary>
            ''' Whatever its name suggests, this and NameExists speak of a vendor name: one for a
            ''' missing name, one for a duplicate.
            ''' </summary>
            Public Shared ReadOnly Property Name As String
                Get
                    Return "Vendor Name is required."
                End Get
            End Property

            Public Shared ReadOnly Property NameExists As String
                Get
                    Return "Vendor Name already exists."
                End Get
            End Property


            ''' <summary>
            ''' Description and CommentDescription return the same text but are separate members, so
            ''' one can be reworded without touching the other.
            ''' </summary>
            Public Shared ReadOnly Property Description As String
                Get
                    Return "Description is a required field."
                End Get
            End Property

            Public Shared ReadOnly Property IssueType As String
                Get
                    Return "Issue Type is a required field."
                End Get
            End Property

            Public Shared ReadOnly Property IssueStatus As String
                Get
                    Return "Issue Status is a required field."
                End Get
            End Property

            Public Shared ReadOnly Property IncidentDate As String
                Get
                    Return "Incident Date is a required field."
                End Get
            End Property

            ''' <summary>
            ''' The rule stated is that the incident date may equal the issue creation date but not
            ''' come after it.
            ''' </summary>
            Public Shared ReadOnly Property IncidentDateExceed As String
                Get
                    Return "Incident Date can not Exceed Issue Creation Date."
                End Get
            End Property

            Public Shared ReadOnly Property TargetResolutionDate As String
                Get
                    Return "Target Resolution Date is a required field."
                End Get
            End Property

            Public Shared ReadOnly Property IssueCreatedDate As String
                Get
                    Return "Issue Creation Date is a required field."
                End Get
            End Property

            Public Shared ReadOnly Property CommentDescription As String
                Get
                    Return "Description is a required field."
                End Get
            End Property

            Public Shared ReadOnly Property IsSelected As String
                Get
                    Return "Select Customer Service Issue to be Associated."
                End Get
            End Property

            ''' <summary>
            ''' InvalidFamilyID, InvalidVendorID and InvalidWICStaffUserID report a value that was
            ''' entered but not accepted, as distinct from the required-field texts that follow.
            ''' </summary>
            Public Shared ReadOnly Property InvalidFamilyID As String
                Get
                    Return "Family ID entered is Invalid"
                End Get
            End Property

            Public Shared ReadOnly Property InvalidVendorID As String
                Get
                    Return "Vendor ID entered is Invalid"
                End Get
            End Property

            Public Shared ReadOnly Property InvalidWICStaffUserID As String
                Get
                    Return "WIC Staff User ID is Invalid"
                End Get
            End Property

            ''' <summary>
            ''' Reported By and Reported About each have Family ID, Vendor ID, WIC Staff User ID and
            ''' Other variants; Reported About also has Policy And Procedure and a location choice.
            ''' </summary>
            Public Shared ReadOnly Property IsReportedAbout As String
                Get
                    Return "Issue Reported About is a required field."
                End Get
            End Property

            Public Shared ReadOnly Property IsReportedBy As String
                Get
                    Return "Issue Reported By is a required field."
                End Get
            End Property

            Public Shared ReadOnly Property SelectedReportedByWICID As String
                Get
                    Return "Reported By Family ID is required field."
                End Get
            End Property

            Public Shared ReadOnly Property SelectedReportedByVendorID As String
                Get
                    Return "Reported By Vendor ID is required field."
                End Get
            End Property

            Public Shared ReadOnly Property SelectedReportedByWICStaffUserName As String
                Get
                    Return "Reported By WIC Staff User ID is a required field."
                End Get
            End Property

            Public Shared ReadOnly Property ReportedByOther As String
                Get
                    Return "Reported By Other is a required field."
                End Get
            End Property

            Public Shared ReadOnly Property SelectedReportedAboutWICID As String
                Get
                    Return "Reported About Family ID is required field."
                End Get
            End Property

            Public Shared ReadOnly Property SelectedReportedAboutVendorID As String
                Get
                    Return "Reported About Vendor ID is required field."
                End Get
            End Property


            Public Shared ReadOnly Property SelectedReportedAboutWICStaffUserName As String
                Get
                    Return "Reported About WIC Staff User ID is a required field."
                End Get
            End Property

            Public Shared ReadOnly Property ReportedAboutOther As String
                Get
                    Return "Reported About Other is a required field."
                End Get
            End Property

            Public Shared ReadOnly Property ReportedAboutPolicyAndProcedure As String
                Get
                    Return "Reported About Policy And Procedure is a required field."
                End Get
            End Property

            Public Shared ReadOnly Property IsReportedAboutLocation As String
                Get
                    Return "Selecting Location is a required field"
                End Get
            End Property

            ''' <summary>
            ''' Location texts escalate from state office to local agency to clinic; unlike most
            ''' texts here they end without a period.
            ''' </summary>
            Public Shared ReadOnly Property SelectedStateAgency As String
                Get
                    Return "State Office is a required field"
                End Get
            End Property

            Public Shared ReadOnly Property SelectedLocalAgency As String
                Get
                    Return "Local Agency is a required field"
                End Get
            End Property

            Public Shared ReadOnly Property SelectedClinic As String
                Get
                    Return "Clinic is a required field"
                End Get
            End Property

            ''' <summary>
            ''' Assignment and priority texts for creating or assigning an issue;
            ''' AssignedToLocalAgency and AssignedToClinic further down name the assignment target
            ''' in their wording.
            ''' </summary>
            Public Shared ReadOnly Property SelectedAssignedToRole As String
                Get
                    Return "Assigned To Role is a required field"
                End Get
            End Property

            Public Shared ReadOnly Property SelectedTaskPriorityLevel As String
                Get
                    Return "Issue Priority is a required field"
                End Get
            End Property

            ''' <summary>
            ''' Search range texts follow one naming scheme for issue creation, incident and target
            ''' resolution dates: a ...StartDate member reports a start after the end, while
            ''' ...StartDateEmpty and ...EndDate report an empty start or end.
            ''' </summary>
            Public Shared ReadOnly Property IssueCreationStartDate As String
                Get
                    Return "Issue Creation Start Date should not exceed end date"
                End Get
            End Property


            Public Shared ReadOnly Property IssueCreationStartDateEmpty As String
                Get
                    Return "Issue Creation Start Date should not be empty."
                End Get
            End Property

            Public Shared ReadOnly Property IssueCreationEndDate As String
                Get
                    Return "Issue Creation End Date should not be empty."
                End Get
            End Property

            Public Shared ReadOnly Property IncidentStartDate As String
                Get
                    Return "Incident Start Date should not exceed end date"
                End Get
            End Property


            Public Shared ReadOnly Property IncidentStartDateEmpty As String
                Get
                    Return "Incident Start Date should not be empty."
                End Get
            End Property

            Public Shared ReadOnly Property IncidentEndDate As String
                Get
                    Return "Incident End Date should not be empty."
                End Get
            End Property

            ''' <summary>
            ''' Whatever its name suggests, the text says that the target resolution date may not
            ''' come after the incident date.
            ''' </summary>
            Public Shared ReadOnly Property TargetIncidentDate As String
                Get
                    Return "Target Resolution Date can not Exceed Incident Date."
                End Get
            End Property

            Public Shared ReadOnly Property TargetResolutionStartDate As String
                Get
                    Return "Target Resolution Start Date should not exceed end date"
                End Get
            End Property


            Public Shared ReadOnly Property TargetResolutionStartDateEmpty As String
                Get
                    Return "Target Resolutio Start Date should not be empty."
                End Get
            End Property

            Public Shared ReadOnly Property TargetResolutionEndDate As String
                Get
                    Return "Target Resolutio End Date should not be empty."
                End Get
            End Property

            ''' <summary>
            ''' Required when an issue is resolved, so the resolution reason is tied to
            ''' IssueResolved and IssueCreatedAndResolved in the informational group.
            ''' </summary>
            Public Shared ReadOnly Property SelectedResolutionReason As String
                Get
                    Return "Resolution Reason is a required field."
                End Get
            End Property

            Public Shared ReadOnly Property AssignedToLocalAgency As String
                Get
                    Return "Assigned To - Local Agency is a required field."
                End Get
            End Property

            Public Shared ReadOnly Property AssignedToClinic As String
                Get
                    Return "Assigned To - Clinic is a required field."
                End Get
            End Property
        End Class

        Public Class InformationalMessages
            Public Shared ReadOnly Property SaveSuccess As String
                Get
                    Return "Customer Service Issue was updated successfully."
                End Get
            End Property

            Public Shared ReadOnly Property SaveFail As String
                Get
                    Return "Error occurred attempting to update Customer Service Issue."
                End Get
            End Property

            ''' <summary>
            ''' Ends with "ID: " and has no placeholder, so the ID is added by concatenation:
            ''' IssueCreatedAndAssigned &amp; "42" yields "Customer Service Issue was Created and
            ''' Assigned successfully with ID: 42". IssueCreated, IssueCreatedAndResolved and
            ''' IssueCreatedAndClosedInvalid work the same way.
            ''' </summary>
            Public Shared ReadOnly Property IssueCreatedAndAssigned As String
                Get
                    Return "Customer Service Issue was Created and Assigned successfully with ID: "
                End Get
            End Property

            ''' <summary>
            ''' Unlike the ID-suffixed texts, this one places the ID through {0};
            ''' String.Format(IssueAssigned, 42) yields "Customer Service Issue with ID: 42 was
            ''' assigned successfully."
            ''' </summary>
            Public Shared ReadOnly Property IssueAssigned As String
                Get
                    Return "Customer Service Issue with ID: {0} was assigned successfully."
                End Get
            End Property

            Public Shared ReadOnly Property IssueReAssigned As String
                Get
                    Return "Customer Service Issue was Reassigned successfully."
                End Get
            End Property

            ''' <summary>
            ''' IssueAssignmentNoChange and IssueAssociatedNoChange report a save with nothing
            ''' changed, for assignment and association respectively.
            ''' </summary>
            Public Shared ReadOnly Property IssueAssignmentNoChange As String
                Get
                    Return "There are no Changes on the Existig Issue Asssignment."
                End Get
            End Property

            Public Shared ReadOnly Property IssueCreated As String
                Get
                    Return "Customer Service Issue was Created successfully with ID: "
                End Get
            End Property

            Public Shared ReadOnly Property IssueResolved As String
                Get
                    Return "Customer Service Issue was Resolved successfully."
                End Get
            End Property

            Public Shared ReadOnly Property IssueClosedInvalid As String
                Get
                    Return "Customer Service Issue was Closed Invalid."
                End Get
            End Property

            Public Shared ReadOnly Property IssueEdited As String
                Get
                    Return "Customer Service Issue was Edited successfully."
                End Get
            End Property

            Public Shared ReadOnly Property IssueCreatedAndResolved As String
                Get
                    Return "Customer Service Issue was Created and Resolved successfully with ID: "
                End Get
            End Property

            Public Shared ReadOnly Property IssueCreatedAndClosedInvalid As String
                Get
                    Return "Customer Service Issue was Created and Closed Invalid successfully with ID: "
                End Get
            End Property

            Public Shared ReadOnly Property IssueAssociated As String
                Get
                    Return "Customer Service Issue was Associated successfully."
                End Get
            End Property

            Public Shared ReadOnly Property IssueReassociated As String
                Get
                    Return "Customer Service Issue was Reassociated successfully."
                End Get
            End Property

            Public Shared ReadOnly Property IssueAssociatedNoChange As String
                Get
                    Return "There are no Changes on the Existig Issue Association."
                End Get
            End Property

            ''' <summary>
            ''' Shown when no issue shares the same Reported By or Reported About, so the
            ''' association list has nothing to offer.
            ''' </summary>
            Public Shared ReadOnly Property NoCustomerServiceIssueMessage As String
                Get
                    Return "There is no Customer Service Issue with the same Reported By or Reported About"
                End Get
            End Property

            Public Shared ReadOnly Property NoVendorCompliantMessage As String
                Get
                    Return "No Complaint has been reported about this Vendor."
                End Get
            End Property

            ''' <summary>
            ''' Whatever its name suggests, the text states that the preferred contact method is
            ''' mail; NoContact states that no contact is preferred.
            ''' </summary>
            Public Shared ReadOnly Property PrimaryContact As String
                Get
                    Return "Preferred Contact Method is Mail."
                End Get
            End Property

            Public Shared ReadOnly Property NoContact As String
                Get
                    Return "Preferred Contact Method is No Contact."
                End Get
            End Property


            ''' <summary>
            ''' Vendor complaint texts: a successful association with an investigation, nothing to
            ''' save, and a refusal until the vendor is authorized.
            ''' </summary>
            Public Shared ReadOnly Property VendorComplaintAssociatedWithInvestigation As String
                Get
                    Return "Vendor Complaint was Associated with Investigation Successfully."
                End Get
            End Property

            Public Shared ReadOnly Property NoChangeOnVendorComplaint As String
                Get
                    Return "There is no Vendor Complaint's Change to Save."
                End Get
            End Property

            Public Shared ReadOnly Property UnauthorizedVendorToInvestigation As String
                Get
                    Return "Vendor should be Authorized First beore Association with Investigation."
                End Get
            End Property

        End Class

        Public Class WarningMessages

            ''' <summary>
            ''' AssignIssue is a Yes/No question, while IssueSelection asks the user to pick an
            ''' issue before acting on it.
            ''' </summary>
            Public Shared ReadOnly Property AssignIssue As String
                Get
                    Return "Would you like to Assign this Customer Issue?"
                End Get
            End Property

            Public Shared ReadOnly Property IssueSelection As String
                Get
                    Return "Please select Customer Service Issue First."
                End Get
            End Property

        End Class


    End Class

    Public Class ProductType
        Public Class ValidationErrorMessages

            ''' <summary>
            ''' TypeName covers a missing name and TypeNameAvailability a name already in use, so
            ''' new inventory types must carry unique names.
            ''' </summary>
            Public Shared ReadOnly Property TypeName As String
                Get
                    Return "Type Name is a required field."
                End Get
            End Property

            Public Shared ReadOnly Property TypeNameAvailability As String
                Get
                    Return "Existing Inventory Type Name can not be used to create new Inventory Type."
                End Get
            End Property

            ''' <summary>
            ''' Though grouped with validation errors, TypeDeactivation and TypeActivation are
            ''' confirmation questions; their results are reported by DeactivationSuccess and
            ''' ActivationSuccess in InformationalMessages.
            ''' </summary>
            Public Shared ReadOnly Property TypeDeactivation As String
                Get
                    Return "Are you sure you want to Deactivate this Inventory Type?"
                End Get
            End Property

            Public Shared ReadOnly Property TypeActivation As String
                Get
                    Return "Are you sure you want to Activate this Inventory Type?"
                End Get
            End Property
        End Class

        Public Class InformationalMessages
            ''' <summary>
            ''' CreateNewProductType and EditProductType separate the first save of an inventory
            ''' type from later edits, like the manufacturer pair below.
            ''' </summary>
            Public Shared ReadOnly Property CreateNewProductType As String
                Get
                    Return "New Inventory Type was Saved Successfully."
                End Get
            End Property

            Public Shared ReadOnly Property EditProductType As String
                Get
                    Return "Inventory Type was Edited successfully."
                End Get
            End Property

            Public Shared ReadOnly Property DeactivationSuccess As String
                Get
                    Return "Inventory Type was Deactivated Successfully."
                End Get
            End Property

            Public Shared ReadOnly Property ActivationSuccess As String
                Get
                    Return "Inventory Type was Activated Successfully."
                End Get
            End Property
        End Class
    End Class

    Public Class Manufacturer
        Public Class InformationalMessages
            ''' <summary>
            ''' CreateNewManufacturer is for the first save, EditManufacturer for saving changes to
            ''' an existing one.
            ''' </summary>
            Public Shared ReadOnly Property CreateNewManufacturer As String
                Get
                    Return "New Manufacturer was Saved Successfully."
                End Get
            End Property

            Public Shared ReadOnly Property EditManufacturer As String
                Get
                    Return "Manufacturer data was saved successfully."
                End Get
            End Property
        End Class

    End Class

    Partial Public Class Dashboard
        Partial Public Class GroupBoxIcon

            ''' <summary>
            ''' Gets Applicant Icon.
            ''' </summary>
            Public Shared ReadOnly Property Applicant As String
                Get
                    ' The path uses the relative WPF pack URI form: the assembly name, then
                    ' ";component", then the file's path inside that assembly, so the image has to
                    ' be built into Tormevo.Clinic.View as a resource under Resources/Images.
                    Return "/Tormevo.Clinic.View;component/Resources/Images/participant.png"
                End Get
            End Property

            ''' <summary>
            ''' Gets food redemption Icon.
            ''' </summary>
            Public Shared ReadOnly Property FoodIssuance As String
                Get
                    Return "/Tormevo.Clinic.View;component/Resources/Images/food_redemption.gif"
                End Get
            End Property

            ''' <summary>
            ''' Gets food issuance Icon.
            ''' </summary>
            Public Shared ReadOnly Property FoodRedemption As String
                Get
                    Return "/Tormevo.Clinic.View;component/Resources/Images/food_issuance.gif"
                End Get
            End Property

            ''' <summary>
            ''' Gets Vendor Icon.
            ''' </summary>
            Public Shared ReadOnly Property Vendor As String
                Get
                    ' The file types differ (png for Applicant, gif for the others), so each
                    ' extension has to match the resource file exactly or the image is not found.
                    Return "/Tormevo.Clinic.View;component/Resources/Images/vendor.gif"
                End Get
            End Property

        End Class
    End Class

End Class
