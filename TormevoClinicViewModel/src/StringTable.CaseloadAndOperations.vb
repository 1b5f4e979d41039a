' Supplies fixed user-facing text for caseload, survey distribution, case file, operations, role,
' EBT and user profile screens, as Shared read-only properties grouped by screen and by kind of
' message (validation errors, informational, prompts, warnings, errors). Every getter returns a
' literal and keeps no state, so the properties can be read in any order and from any caller
' without setup. Texts with {0}, {1} or {2} are composite format strings that a caller fills with
' String.Format, and a missing argument makes that call throw FormatException. The bounds and
' rules quoted in the texts are wording only and are not checked here.
Partial Public Class StringTable



    Partial Public Class CaseLoad
        Partial Public Class WaitList

            Partial Public Class ValidationErrorMessages

                ''' <summary>
                ''' The 8 to 65 bound exists only as wording. Nothing here compares an age, so if
                ''' the accepted range changes, this text has to be edited to match.
                ''' </summary>
                Public Shared ReadOnly Property WomanAgeOutOfRange() As String
                    Get
                        Return "Mother age must be between 8 and 65 years."
                    End Get
                End Property

                ''' <summary>
                ''' Like the age message, the 1 and 10000 limits are stated in prose only. The
                ''' property returns the sentence and performs no range test.
                ''' </summary>
                Public Shared ReadOnly Property RiskScoreOutOfRange() As String
                    Get
                        Return "Risk Score must be between 1 and 10000."
                    End Get
                End Property

                ''' <summary>
                ''' The wording describes a conflict on the pair of Location and Date and tells the
                ''' user that changing either one clears it. It has no placeholder, so the
                ''' conflicting values are not echoed back.
                ''' </summary>
                Public Shared ReadOnly Property WaitListRepeated() As String
                    Get
                        Return "Wait List Criteria already created for same Location and Date. Please select another Location or Date."
                    End Get
                End Property

                ''' <summary>
                ''' This repeats WaitListRepeated with the Caseload Restriction Criteria label, the
                ''' same label the CallList messages below use. Keep the two sentences parallel when
                ''' editing either one.
                ''' </summary>
                Public Shared ReadOnly Property CallListRepeated() As String
                    Get
                        Return "Caseload Restriction Criteria already created for same Location and Date. Please select another Location or Date."
                    End Get
                End Property

                ''' <summary>
                ''' The text is returned exactly as written, including its leading space. Any code
                ''' that joins it after another sentence gets that spacing from the literal itself.
                ''' </summary>
                Public Shared ReadOnly Property WaitListCriteriaSettingsRequired() As String
                    Get
                        Return " Wait List criteria settings must be established before saving Wait List definition"
                    End Get
                End Property

            End Class
        End Class

        ''' <summary>
        ''' The messages in this class refer to Caseload Restriction Criteria rather than to a call
        ''' list. Anyone searching for the screen text should search for that wording.
        ''' </summary>
        Public Class CallList
            Public Class InformationalMessages

                ''' <summary>
                ''' This is plain text with no placeholder, worded for a lookup in which no criteria
                ''' record matched.
                ''' </summary>
                Public Shared ReadOnly Property CallListCriteriaNoResult() As String
                    Get
                        Return "No Caseload Restriction criteria was found."
                    End Get
                End Property

                ''' <summary>
                ''' This is a fixed success text for the save of restriction criteria; it does not
                ''' name the location or date that was saved.
                ''' </summary>
                Public Shared ReadOnly Property CallListCriteriaSaveSuccess() As String
                    Get
                        Return "Caseload Restriction Criteria was saved successfully."
                    End Get
                End Property

                ''' <summary>
                ''' The property name mentions WaitListCriteria, but the text it returns reports a
                ''' Caseload Restriction Criteria deletion.
                ''' </summary>
                Public Shared ReadOnly Property CallListCriteriaWaitListCriteriaDeleted() As String
                    Get
                        Return "Caseload Restriction Criteria was deleted successfully."
                    End Get
                End Property

            End Class

            ''' <summary>
            ''' A second ValidationErrorMessages class exists under WaitList. Callers must use the
            ''' full path (CallList.ValidationErrorMessages or WaitList.ValidationErrorMessages) to
            ''' get the intended message.
            ''' </summary>
            Public Class ValidationErrorMessages
                Public Shared ReadOnly Property CaseloadRestrictionReasonRequired As String
                    Get
                        Return "Reason is a required field."
                    End Get
                End Property
            End Class

        End Class

        Partial Public Class InformationalMessages

            ''' <summary>
            ''' This is the generic empty-result text under CaseLoad. Its wording differs from the
            ''' CallList and outreach no-result texts, so callers choose by full nested path.
            ''' </summary>
            Public Shared ReadOnly Property NoResult() As String
                Get
                    Return "No results found."
                End Get
            End Property

            ''' <summary>
            ''' The string has one format item: String.Format(ResultsFound, 3) gives "3 Staff
            ''' Event(s) Found". The "(s)" covers both one and many, so no branching on the count is
            ''' needed.
            ''' </summary>
            Public Shared ReadOnly Property ResultsFound As String
                Get
                    Return "{0} Staff Event(s) Found"
                End Get
            End Property

        End Class


        Partial Public Class Allocation
            Partial Public Class Messages
                ''' <summary>
                ''' SavedSuccess and NoneSaved are the two outcomes of a caseload allocation save:
                ''' one says it was saved, the other that nothing was modified.
                ''' </summary>
                Public Shared ReadOnly Property SavedSuccess As String
                    Get
                        Return "Caseload allocation saved successfully."
                    End Get
                End Property

                ''' <summary>
                ''' This text reports an unchanged allocation and takes no argument, so it reads the
                ''' same whatever was on screen.
                ''' </summary>
                Public Shared ReadOnly Property NoneSaved As String
                    Get
                        Return "Caseload allocation was not modified."
                    End Get
                End Property

                ''' <summary>
                ''' StateSavedSuccess and TrialStateSavedSuccess differ only by the word "trial".
                ''' This lets a save report which of the two caseload kinds it stored.
                ''' </summary>
                Public Shared ReadOnly Property StateSavedSuccess As String
                    Get
                        Return "State agency caseload was saved."
                    End Get
                End Property


                Public Shared ReadOnly Property TrialStateSavedSuccess As String
                    Get
                        Return "State agency trial caseload was saved."
                    End Get
                End Property

                ''' <summary>
                ''' This is a yes/no question warning that switching agency or fiscal year throws
                ''' away unsaved edits. Its wording assumes it is asked before the selector value
                ''' changes.
                ''' </summary>
                Public Shared ReadOnly Property FundSelectorChanging As String
                    Get
                        Return "If you change agency or fiscal year without saving, you will lose your current changes. Are you sure you want to continue?"
                    End Get
                End Property

                ''' <summary>
                ''' The single format item holds the duplicate name:
                ''' String.Format(DuplicateNameAllowed, "Plan B") gives "Plan B already exists. Do
                ''' you wish to overlay the existing trial allocation values?". It asks for
                ''' confirmation, unlike DuplicateNameError, which rejects the name.
                ''' </summary>
                Public Shared ReadOnly Property DuplicateNameAllowed As String
                    Get
                        Return "{0} already exists. Do you wish to overlay the existing trial allocation values?"
                    End Get
                End Property

                ''' <summary>
                ''' This is the rejecting counterpart of DuplicateNameAllowed. It covers a name
                ''' already taken by another agency type, where no overlay is offered and the user
                ''' must pick a new name.
                ''' </summary>
                Public Shared ReadOnly Property DuplicateNameError As String
                    Get
                        Return "{0} already exists for another agency type. Please choose another name."
                    End Get
                End Property
            End Class

            Partial Public Class Errors

                ''' <summary>
                ''' The wording sets a strict lower bound, so a total of exactly zero fits this
                ''' message as well as negative totals.
                ''' </summary>
                Public Shared ReadOnly Property CaseloadRequired As String
                    Get
                        Return "Total caseload must be greater than zero."
                    End Get
                End Property

                ''' <summary>
                ''' InvalidAgencyPlaceholder and InvalidClinicPlaceholder mirror each other. Each
                ''' names the level that cannot be calculated and the opposite level's placeholders
                ''' found in the function.
                ''' </summary>
                Public Shared ReadOnly Property InvalidAgencyPlaceholder As String
                    Get
                        Return "Cannot calculate for local agencies because there are clinic placeholders in the function."
                    End Get
                End Property

                ''' <summary>
                ''' This is the clinic-side half of the placeholder pair. Keep its sentence shape in
                ''' step with InvalidAgencyPlaceholder when editing either one.
                ''' </summary>
                Public Shared ReadOnly Property InvalidClinicPlaceholder As String
                    Get
                        Return "Cannot calculate for clinics because there are local agency placeholders in the function."
                    End Get
                End Property

                ''' <summary>
                ''' The {0} item gets whatever names the calculation target:
                ''' String.Format(DivideByZero, "Clinic 4") gives "Attempted to divide by zero
                ''' calculating caseload for Clinic 4.".
                ''' </summary>
                Public Shared ReadOnly Property DivideByZero As String
                    Get
                        Return "Attempted to divide by zero calculating caseload for {0}."
                    End Get
                End Property

                ''' <summary>
                ''' The {0} item is the ceiling shown to the user; with 1500 the text reads
                ''' "Allocated caseload amount cannot exceed 1500.". String.Format without a
                ''' provider formats numbers with the current culture.
                ''' </summary>
                Public Shared ReadOnly Property AllocationOutOfRange As String
                    Get
                        Return "Allocated caseload amount cannot exceed {0}."
                    End Get
                End Property

                ''' <summary>
                ''' The {0} item comes after a colon, so the offending value appears at the end:
                ''' String.Format(NegativeAllocation, -12) gives "Caseload assignment cannot be
                ''' negative: -12.".
                ''' </summary>
                Public Shared ReadOnly Property NegativeAllocation As String
                    Get
                        Return "Caseload assignment cannot be negative: {0}."
                    End Get
                End Property


                ''' <summary>
                ''' Read together, the three threshold texts describe three rules: over must exceed
                ''' 100, under must be below 100, and over must exceed under. With over 90 and under
                ''' 80, only this wording fits, because 90 already exceeds 80.
                ''' </summary>
                Public Shared ReadOnly Property OverThresholdOutOfRange As String
                    Get
                        Return "Over threshold percent must be greater than 100: {0}."
                    End Get
                End Property

                ''' <summary>
                ''' The wording says strictly less than 100, so an under threshold of exactly 100
                ''' matches this message, just as an over threshold of exactly 100 matches the
                ''' previous one.
                ''' </summary>
                Public Shared ReadOnly Property UnderThresholdOutOfRange As String
                    Get
                        Return "Under threshold percent must be less than 100: {0}."
                    End Get
                End Property

                ''' <summary>
                ''' The rule compares two values, but the text takes only one argument. The caller
                ''' decides which single value goes after the colon.
                ''' </summary>
                Public Shared ReadOnly Property OverUnderThresholdOutOfRange As String
                    Get
                        Return "Over threshold must be greater than under threshold: {0}."
                    End Get
                End Property

                ''' <summary>
                ''' ReminderDateNull and ReminderDateOutOfRange split the reminder rule in two:
                ''' first a missing date on an unpublished caseload, then a date that is not in the
                ''' future.
                ''' </summary>
                Public Shared ReadOnly Property ReminderDateNull As String
                    Get
                        Return "You must set a reminder date for unpublished caseloads."
                    End Get
                End Property

                ''' <summary>
                ''' There is no date placeholder, so the rejected reminder date is not echoed back
                ''' to the user.
                ''' </summary>
                Public Shared ReadOnly Property ReminderDateOutOfRange As String
                    Get
                        Return "Publish reminder date must be in the future."
                    End Get
                End Property
            End Class
        End Class
    End Class

    Partial Public Class SurveyDistributionList
        ''' <summary>
        ''' These are required-field texts for the survey distribution form. SamplePercentage also
        ''' states a range.
        ''' </summary>
        Public Class ValidationErrorMessages
            Public Shared ReadOnly Property SurveyDistributionSystem As String
                Get
                    Return "Survey distribution system is required."
                End Get
            End Property

            ''' <summary>
            ''' The audience and sample level texts follow the same "X is required." pattern and
            ''' carry no format items.
            ''' </summary>
            Public Shared ReadOnly Property SurveyAudience As String
                Get
                    Return "Survey Audience is required."
                End Get
            End Property

            Public Shared ReadOnly Property SampleLevel As String
                Get
                    Return "Sample Level is required."
                End Get
            End Property

            ''' <summary>
            ''' Both ends of the range are exclusive in the wording, so 0 and 100 themselves are out
            ''' of range: 50 fits and 100 does not.
            ''' </summary>
            Public Shared ReadOnly Property SamplePercentage As String
                Get
                    Return "Percentage must be more than 0 and less than 100."
                End Get
            End Property


        End Class

        ''' <summary>
        ''' ExportSuccess and ExportFailure are the two results of one export. NoResults covers a
        ''' distribution list with nothing in it.
        ''' </summary>
        Public Class InformationalMessages

            Public Shared ReadOnly Property ExportSuccess As String
                Get
                    Return "Survey Distribution list was exported successfully."
                End Get
            End Property

            Public Shared ReadOnly Property ExportFailure As String
                Get
                    ' The failure text names no cause and has no placeholder, so any detail has to
                    ' be shown separately.
                    Return "Survey distribution error."
                End Get
            End Property

            Public Shared ReadOnly Property NoResults As String
                Get
                    Return "No survey distribution results found."
                End Get
            End Property

        End Class
    End Class

    Partial Public Class CaseFile
        Partial Public Class ValidationErrorMessages

            ''' <summary>
            ''' These are required-field and date-order texts for case file forms. The sanction,
            ''' appeal and hearing rules share this one class, so each property name is unique
            ''' within it.
            ''' </summary>
            Public Shared ReadOnly Property AssessmentRequired As String
                Get
                    Return "Final Assessment is required."
                End Get
            End Property

            ''' <summary>
            ''' The property name and the text differ: users see "Family ID".
            ''' UserProfile.ValidationErrorMessages.RequiredFamilyID states the same requirement in
            ''' slightly different words.
            ''' </summary>
            Public Shared ReadOnly Property WICIDIsRequired As String
                Get
                    Return "Family ID is required."
                End Get
            End Property

            Public Shared ReadOnly Property InvestigationReason As String
                Get
                    Return "Investigation reason is required."
                End Get
            End Property

            Public Shared ReadOnly Property SanctionType As String
                Get
                    Return "Sanction type is required."
                End Get
            End Property

            Public Shared ReadOnly Property SanctionTerm As String
                Get
                    Return "Sanction term is required."
                End Get
            End Property

            Public Shared ReadOnly Property DateofAppeal As String
                Get
                    Return "Date of appeal is required."
                End Get
            End Property

            ''' <summary>
            ''' Only a request date later than the last date to appeal matches this wording. An
            ''' equal date does not.
            ''' </summary>
            Public Shared ReadOnly Property DateofAppealCannotBeLaterThan As String
                Get
                    Return "Appeal Request Date cannot be later than the Last date to appeal."
                End Get
            End Property

            Public Shared ReadOnly Property NameofAppellant As String
                Get
                    Return "Name of appellant is required."
                End Get
            End Property

            Public Shared ReadOnly Property ReasonforAppeal As String
                Get
                    Return "Reason of appeal is required."
                End Get
            End Property

            ''' <summary>
            ''' The date-order texts say "greater than", so equal dates fall outside what each one
            ''' allows: an appeal request dated on the notification date matches this message.
            ''' </summary>
            Public Shared ReadOnly Property DateofAppealLessThanNotificationDate As String
                Get
                    Return "Appeal Request Date must be greater than Notification Date."
                End Get
            End Property
            ''' <summary>
            ''' This puts the appeal date after the claim due date. Together with
            ''' ClaimDateLessThanNotificationDate, the wording implies the order: notification, then
            ''' claim due date, then appeal.
            ''' </summary>
            Public Shared ReadOnly Property DateofAppealLessThanClaimDate As String
                Get
                    Return "Date of Appeal must be greater than Claim Due Date."
                End Get
            End Property

            ''' <summary>
            ''' Notification date and claim due date on the same day match this message, because the
            ''' wording requires strictly greater.
            ''' </summary>
            Public Shared ReadOnly Property ClaimDateLessThanNotificationDate As String
                Get
                    Return "Claim Due Date must be greater than Notification Date."
                End Get
            End Property

            ''' <summary>
            ''' Ruling officer, hearing date and hearing location each have their own required text,
            ''' so a form can report each missing hearing field separately.
            ''' </summary>
            Public Shared ReadOnly Property RulingOfficer As String
                Get
                    Return "Ruling officer is required."
                End Get
            End Property

            Public Shared ReadOnly Property HearingDate As String
                Get
                    Return "Hearing date is required."
                End Get
            End Property


            Public Shared ReadOnly Property HearingLocation As String
                Get
                    Return "Hearing location is required."
                End Get
            End Property
            ''' <summary>
            ''' This is a selection rule, not a field rule: at least one individual must be chosen.
            ''' CaseSanction.ErrorMessages separately requires the sanction itself to be saved
            ''' first.
            ''' </summary>
            Public Shared ReadOnly Property SanctionedIndividuals As String
                Get
                    Return "You must select Individual(s) to be sanctioned."
                End Get
            End Property

        End Class

        Partial Public Class InformationalMessages

            ''' <summary>
            ''' The {0} item is the case file identifier: String.Format(OpenSuccess, 1042) gives
            ''' "Case File 1042 has been created.". CloseSuccess uses the same argument.
            ''' </summary>
            Public Shared ReadOnly Property OpenSuccess As String
                Get
                    Return "Case File {0} has been created."
                End Get
            End Property

            Public Shared ReadOnly Property CloseSuccess As String
                Get
                    Return "Case File {0} is closed."
                End Get
            End Property

            ''' <summary>
            ''' InvalidCaseFileNumber and InvalidWICID show the rejected input after a colon, so the
            ''' user sees exactly what was entered.
            ''' </summary>
            Public Shared ReadOnly Property InvalidCaseFileNumber As String
                Get
                    Return "Case File Number: {0} is invalid."
                End Get
            End Property

            Public Shared ReadOnly Property InvalidWICID As String
                Get
                    Return "Family ID: {0} is invalid."
                End Get
            End Property

            ''' <summary>
            ''' The {0} item names who receives the letter, and the sentence is a yes/no question.
            ''' </summary>
            Public Shared ReadOnly Property SendNotification As String
                Get
                    Return "Would you like to send {0} a notification letter?"
                End Get
            End Property

            ''' <summary>
            ''' The count is inserted as given, so String.Format(SearchResults, 0) gives "Search
            ''' returned 0 case files.".
            ''' </summary>
            Public Shared ReadOnly Property SearchResults As String
                Get
                    Return "Search returned {0} case files."
                End Get
            End Property
        End Class

        Partial Public Class CaseAppeal
            Partial Public Class InformationalMessages

                ''' <summary>
                ''' CaseAppeal, CaseSanction, CaseInvestigation and CaseFairHearing each offer a
                ''' created and an updated message. The caller picks one of the pair for each save.
                ''' </summary>
                Public Shared ReadOnly Property CaseAppealCreatedSuccess As String
                    Get
                        Return "Case Appeal created successfully."
                    End Get
                End Property

                Public Shared ReadOnly Property CaseAppealUpdatedSuccess As String
                    Get
                        Return "Case Appeal updated successfully."
                    End Get
                End Property
            End Class
        End Class

        Partial Public Class CaseSanction
            Partial Public Class ErrorMessages
                ''' <summary>
                ''' The text ends with a space and sets an order of steps: the case sanction must be
                ''' saved before its sanctioned individuals are.
                ''' </summary>
                Public Shared ReadOnly Property SanctionedIndividialsSaving As String
                    Get
                        Return "Please save case sanction before saving sanctioned individuals. "
                    End Get
                End Property
            End Class
            Partial Public Class InformationalMessages

                ''' <summary>
                ''' The created and updated sanction texts take no format items, so they do not name
                ''' the case file involved.
                ''' </summary>
                Public Shared ReadOnly Property CaseSanctionCreatedSuccess As String
                    Get
                        Return "Case Sanction created successfully."
                    End Get
                End Property

                Public Shared ReadOnly Property CaseSanctionUpdatedSuccess As String
                    Get
                        Return "Case Sanction updated successfully."
                    End Get
                End Property
            End Class
        End Class

        Partial Public Class CaseInvestigation
            Partial Public Class InformationalMessages

                ''' <summary>
                ''' The investigation messages follow the same created and updated pairing as the
                ''' appeal and sanction classes.
                ''' </summary>
                Public Shared ReadOnly Property CaseInvestigationCreatedSuccess As String
                    Get
                        Return "Case Investigation created successfully."
                    End Get
                End Property

                Public Shared ReadOnly Property CaseInvestigationUpdatedSuccess As String
                    Get
                        Return "Case Investigation updated successfully."
                    End Get
                End Property
            End Class
        End Class

        Partial Public Class CaseFairHearing
            Partial Public Class InformationalMessages

                ''' <summary>
                ''' The fair-hearing texts say "Case Hearing", dropping "Fair" from the class name,
                ''' so search the screen text by that wording.
                ''' </summary>
                Public Shared ReadOnly Property CaseFairHearingCreatedSuccess As String
                    Get
                        Return "Case Hearing created successfully."
                    End Get
                End Property

                Public Shared ReadOnly Property CaseFairHearingUpdatedSuccess As String
                    Get
                        Return "Case Hearing updated successfully."
                    End Get
                End Property
            End Class
        End Class
    End Class

    Partial Public Class Administration
        ''' <summary>
        ''' At most one formula supplier may carry the CAP warehouse flag. The text has no
        ''' placeholder naming the supplier that already has it.
        ''' </summary>
        Public Shared ReadOnly Property UniqueIsCAPWarehouse As String
            Get
                Return "Only one Formula Supplier can be selected as a CAP warehouse."
            End Get
        End Property
    End Class

    Partial Public Class Operations
        Partial Public Class News

            Partial Public Class ValidationErrorMessages

                ''' <summary>
                ''' This is an either-or rule: having just one of the two fields is enough, and only
                ''' both empty matches this wording.
                ''' </summary>
                Public Shared ReadOnly Property ExternalLinkOrArticleTextRequired As String
                    Get
                        Return "External link or Article text is required."
                    End Get
                End Property

                ''' <summary>
                ''' The title, effective date and expiration date texts each cover one empty field
                ''' and take no arguments.
                ''' </summary>
                Public Shared ReadOnly Property TitlecannotbeEmpty() As String
                    Get
                        Return "Title cannot be empty."
                    End Get
                End Property

                Public Shared ReadOnly Property EffectiveDatecannotbeEmpty() As String
                    Get
                        Return "Effective date cannot be empty."
                    End Get
                End Property

                Public Shared ReadOnly Property ExpirationDatecannotbeEmpty() As String
                    Get
                        Return "Expiriation date cannot be empty."
                    End Get
                End Property

                ''' <summary>
                ''' The wording says "greater than", so equal effective and expiration dates also
                ''' fall under this message.
                ''' </summary>
                Public Shared ReadOnly Property ExpirationDateshouldbegreaterthanEffectivedate() As String
                    Get
                        Return "Expiriation date should be greater than Effective date."
                    End Get
                End Property

                ''' <summary>
                ''' This is checked against the current date, and "in the past" wording leaves a
                ''' date equal to today outside the message.
                ''' </summary>
                Public Shared ReadOnly Property ExpirationDateshouldnotbeinthepast() As String
                    Get
                        Return "Expiriation date should not be in the past."
                    End Get
                End Property

                ''' <summary>
                ''' The sample address in the text is a format hint for the user. The property
                ''' performs no URL check.
                ''' </summary>
                Public Shared ReadOnly Property CorrectExternalLinkformat() As String
                    Get
                        Return "Please enter the external link in the format http://www.yoursite.com"
                    End Get
                End Property

            End Class

            Partial Public Class InformationalMessages

                ''' <summary>
                ''' This is the confirmation shown after a delete. It pairs with
                ''' DoyouwanttoDeleteNewsItem, which is asked before the delete.
                ''' </summary>
                Public Shared ReadOnly Property NewsDeleteConfirmation() As String
                    Get
                        Return "Selected News Item was deleted successfully"
                    End Get
                End Property

                Public Shared ReadOnly Property DoyouwanttoDeleteNewsItem() As String
                    Get
                        Return "Do you want to delete selected News Item?"
                    End Get
                End Property

            End Class
        End Class


        ''' <summary>
        ''' The training type texts are split into prompt, informational and validation classes.
        ''' PromptMessages pairs a message body with a dialog title.
        ''' </summary>
        Public Class ManageTrainingTypes
            Partial Public Class PromptMessages

                ''' <summary>
                ''' There are two format items: {0} is the quoted training title, and {1} sits
                ''' between the first sentence and "  Continue?". String.Format(RescheduleMessage,
                ''' "Safety", "") gives "All users with the training title 'Safety' will be
                ''' rescheduled.  Continue?".
                ''' </summary>
                Public Shared ReadOnly Property RescheduleMessage As String
                    Get
                        Return "All users with the training title '{0}' will be rescheduled.{1}  Continue?"
                    End Get
                End Property

                ''' <summary>
                ''' This is the title for the same prompt as RescheduleMessage and has no
                ''' placeholders.
                ''' </summary>
                Public Shared ReadOnly Property RescheduleMessageTitle As String
                    Get
                        Return "Reschedule Staff Training?"
                    End Get
                End Property

            End Class

            Partial Public Class InformationalMessages
                ''' <summary>
                ''' The same property name appears in AssociateTrainingTypeMaintenance and
                ''' RoleMaintenance, but this one takes no argument. String.Format given extra
                ''' arguments leaves this text unchanged.
                ''' </summary>
                Public Shared ReadOnly Property SaveSuccess As String
                    Get
                        Return "Staff training type changes were saved successfully."
                    End Get
                End Property

                ''' <summary>
                ''' The {0} item is the training type: String.Format(RescheduleSuccess, "Safety")
                ''' gives "Active items for training type Safety was rescheduled successfully.".
                ''' </summary>
                Public Shared ReadOnly Property RescheduleSuccess As String
                    Get
                        Return "Active items for training type {0} was rescheduled successfully."
                    End Get
                End Property

            End Class

            Partial Public Class ValidationErrorMessages
                ''' <summary>
                ''' The description text rule and the due-date range are the only field rules for a
                ''' training type in this class.
                ''' </summary>
                Public Shared ReadOnly Property DescriptionTextRequired As String
                    Get
                        Return "Description text is required."
                    End Get
                End Property

                ''' <summary>
                ''' The bounds 0 and 365 read as inclusive, so a due date of 0 days fits the wording
                ''' and 366 does not.
                ''' </summary>
                Public Shared ReadOnly Property DueDateValue As String
                    Get
                        Return "Due Date in days must be between 0 and 365 days."
                    End Get
                End Property

            End Class
        End Class

        Partial Public Class AssociateTrainingTypeMaintenance

            Partial Public Class PromptMessages

                ''' <summary>
                ''' The {0} item is the previous role name in quotes, and {1} comes before the three
                ''' spaces ahead of "Save these changes?". This is the same layout as
                ''' RescheduleMessage.
                ''' </summary>
                Public Shared ReadOnly Property PreviousChangeMessage As String
                    Get
                        Return "Changes were made to the previous role '{0}'.{1}   Save these changes?"
                    End Get
                End Property

                ''' <summary>
                ''' This is the dialog title for PreviousChangeMessage and has no format items.
                ''' </summary>
                Public Shared ReadOnly Property PreviousChangeTitle As String
                    Get
                        Return "Save Previous Changes?"
                    End Get
                End Property

            End Class

            Partial Public Class InformationalMessages

                ''' <summary>
                ''' Unlike the ManageTrainingTypes SaveSuccess, this text needs an argument.
                ''' String.Format with only the format string throws FormatException, because index
                ''' 0 has nothing to bind to.
                ''' </summary>
                Public Shared ReadOnly Property SaveSuccess As String
                    Get
                        Return "Associated Training Types changes for {0} were saved successfully."
                    End Get
                End Property

            End Class
        End Class
        Partial Public Class SearchDualPartcipation
            Partial Public Class PromptMessages

                ''' <summary>
                ''' This is the yes/no confirmation before a disassociation. DisassociateSuccessful
                ''' and DisassociateFailed report its two outcomes.
                ''' </summary>
                Public Shared ReadOnly Property DisassociateConfirmation() As String
                    Get
                        Return "Are you sure you want to Disassociate these records?"
                    End Get
                End Property

                ''' <summary>
                ''' This is asked before navigating back, since the text warns that leaving discards
                ''' unsaved changes.
                ''' </summary>
                Public Shared ReadOnly Property CancelMessage() As String
                    Get
                        Return "Are you sure you want to navigate back and lose all changes?"
                    End Get
                End Property

            End Class
            Partial Public Class InformationalMessages

                ''' <summary>
                ''' Both outcome texts refer to the selected participant combination and name no
                ''' records, so they read the same for any pair.
                ''' </summary>
                Public Shared ReadOnly Property DisassociateSuccessful() As String
                    Get
                        Return "Disassociation is successful for the selected participant combination."
                    End Get
                End Property

                Public Shared ReadOnly Property DisassociateFailed() As String
                    Get
                        Return "Disassociation is failed for the selected participant combination."
                    End Get
                End Property

            End Class

            Partial Public Class ValidationErrorMessages
                ''' <summary>
                ''' At least one criterion must be chosen, so a search with every criterion blank
                ''' matches this message.
                ''' </summary>
                Public Shared ReadOnly Property CriteriaSelectionRequired As String
                    Get
                        Return "Please select at least one search criteria."
                    End Get
                End Property
            End Class
        End Class

        Partial Public Class MonitoringFunctionalAreas
            Partial Public Class ValidationErrorMessages
                ''' <summary>
                ''' The functional area texts cover blank and duplicate names for both areas and
                ''' tasks, plus a minimum of one monitoring task per area.
                ''' </summary>
                Public Shared ReadOnly Property MonitoringTaskMissing As String
                    Get
                        Return "A Functional Area must have at least one Monitoring Task."
                    End Get
                End Property

                Public Shared ReadOnly Property FunctionalAreaEmpty As String
                    Get
                        Return "Functional Area Name cannot be blank."
                    End Get
                End Property

                ''' <summary>
                ''' There is no placeholder, so the duplicate name is not echoed back. The same
                ''' holds for MonitorTaskNameExists.
                ''' </summary>
                Public Shared ReadOnly Property FunctionalAreaExists As String
                    Get
                        Return "Functional Area Name already exists."
                    End Get
                End Property

                Public Shared ReadOnly Property MonitorTaskNameEmpty As String
                    Get
                        Return "Monitoring Task Name cannot be blank."
                    End Get
                End Property

                Public Shared ReadOnly Property MonitorTaskNameExists As String
                    Get
                        Return "Monitoring Task Name already exists."
                    End Get
                End Property
            End Class

            Partial Public Class InformationalMessages
                ''' <summary>
                ''' FunctionalAreaSaved and FunctionalAreaNotSaved are the saved and not-saved
                ''' outcomes of one functional area save.
                ''' </summary>
                Public Shared ReadOnly Property FunctionalAreaSaved As String
                    Get
                        Return "Functional Area was successfully saved."
                    End Get
                End Property
                Public Shared ReadOnly Property FunctionalAreaNotSaved As String
                    Get
                        Return "Functional Area was not saved."
                    End Get
                End Property
            End Class
        End Class


        Partial Public Class LocalAgencyMonitoring
            Partial Public Class ValidationErrorMessages


                ''' <summary>
                ''' Scheduled start and end each have required, fiscal-year and order texts.
                ''' End-before-start is the only cross-field date rule, and equal dates do not match
                ''' its "before" wording.
                ''' </summary>
                Public Shared ReadOnly Property MonitoringStartDateFiscalYear As String
                    Get
                        Return "Scheduled Start Date must be within the Selected Fiscal Year"
                    End Get
                End Property

                Public Shared ReadOnly Property MonitoringStartDateRequired As String
                    Get
                        Return "Scheduled Start Date is required."
                    End Get
                End Property


                Public Shared ReadOnly Property MonitoringEndDateRequired As String
                    Get
                        Return "Scheduled End Date is required."
                    End Get
                End Property

                Public Shared ReadOnly Property MonitoringEndDateBeforeStartDate As String
                    Get
                        Return "Scheduled End Date cannot be before Scheduled Start Date"
                    End Get
                End Property

                Public Shared ReadOnly Property MonitoringEndDateFiscalYear As String
                    Get
                        Return "Scheduled End Date must be within the Selected Fiscal Year"
                    End Get
                End Property

                Public Shared ReadOnly Property OnsiteSelfMonitoring As String
                    Get
                        Return "Either On-Site or Self Monitoring must be checked"
                    End Get
                End Property

                Public Shared ReadOnly Property FunctionalAreasRequired As String
                    Get
                        Return "At least one Functional Area must be selected."
                    End Get
                End Property

                ''' <summary>
                ''' MonitoredStartTime and MonitoredEndTime state one order rule from each side, so
                ''' the error can be attached to either time field.
                ''' </summary>
                Public Shared ReadOnly Property MonitoredStartTime As String
                    Get
                        Return "Scheduled Start Time cannot be After Scheduled End Time"
                    End Get
                End Property

                Public Shared ReadOnly Property MonitoredEndTime As String
                    Get
                        Return "Scheduled End Time cannot be before Scheduled Start Time"
                    End Get
                End Property

                'Complete Monitoring
                Public Shared ReadOnly Property MonitoredStartDateFiscalYear As String
                    Get
                        ' This group covers the actual monitoring dates. They are measured against
                        ' the scheduled fiscal year, not the selected fiscal year used by the
                        ' scheduling texts above.
                        Return "Monitoring Start Date must be within the Scheduled Fiscal Year."
                    End Get
                End Property

                ''' <summary>
                ''' Start and end each have a future-date text, separate from their required and
                ''' fiscal-year texts.
                ''' </summary>
                Public Shared ReadOnly Property MonitoredStartDateFuture As String
                    Get
                        Return "Monitoring Start Date cannot be in the future."
                    End Get
                End Property

                Public Shared ReadOnly Property MonitoredStartDateRequired As String
                    Get
                        Return "Monitoring Start Date is required."
                    End Get
                End Property

                Public Shared ReadOnly Property MonitoredEndDateRequired As String
                    Get
                        Return "Monitoring End Date is required."
                    End Get
                End Property

                ''' <summary>
                ''' This mirrors MonitoringEndDateBeforeStartDate for actual rather than scheduled
                ''' dates. Equal start and end dates do not match "before".
                ''' </summary>
                Public Shared ReadOnly Property MonitoredEndDateBeforeStartDate As String
                    Get
                        Return "Monitoring End Date cannot be before Monitoring Start Date"
                    End Get
                End Property

                Public Shared ReadOnly Property MonitoredEndDateFiscalYear As String
                    Get
                        Return "Monitoring End Date must be within the Scheduled Fiscal Year."
                    End Get
                End Property

                Public Shared ReadOnly Property MonitoredEndDateFuture As String
                    Get
                        Return "Monitoring End Date cannot be in the future."
                    End Get
                End Property

                Public Shared ReadOnly Property FollowUpDueDateRequired As String
                    Get
                        Return "Follow-Up Action Due Date is required when a task is set to Follow-Up."
                    End Get
                End Property

                ''' <summary>
                ''' The {0} item takes the caller's formatted monitoring end date after "of", so the
                ''' sentence ends with that date followed by a period.
                ''' </summary>
                Public Shared ReadOnly Property FollowUpDueDateBeforeEndDate As String
                    Get
                        Return "Follow-Up Action Due Date can not be before Monitoring End Date of {0}."
                    End Get
                End Property

                ''' <summary>
                ''' The completed date has two lower bounds in these texts: the monitoring end date
                ''' and the follow-up due date. A date that meets one can still break the other.
                ''' </summary>
                Public Shared ReadOnly Property FollowUpCompletedDateBeforeEndDate As String
                    Get
                        Return "Follow-Up Action Completed Date can not be before Monitoring End Date."
                    End Get
                End Property

                Public Shared ReadOnly Property FollowUpCompletedDateBeforeDueDate As String
                    Get
                        Return "Follow-Up Action Completed Date can not be before Follow-Up Action Due Date."
                    End Get
                End Property

                ''' <summary>
                ''' The approve and submit texts are both confirmation questions warning that the
                ''' action locks the follow-up against further changes. The submit text speaks of
                ''' approval as the step that follows.
                ''' </summary>
                Public Shared ReadOnly Property ApproveFollowUpActionPerformed As String
                    Get
                        Return "No more changes can be made to this follow up corrective action for this task. Are you sure you want to approve the follow up corrective action performed?"
                    End Get
                End Property

                Public Shared ReadOnly Property SubmitFollowUpActionPerformed As String
                    Get
                        Return "No more changes can be made to this follow up corrective action performed for this task. Are you sure you want to submit the follow up corrective action performed for approval?"
                    End Get
                End Property

                ''' <summary>
                ''' The Required and Performed text fields each have their own message, and both ask
                ''' for descriptive text rather than just any value.
                ''' </summary>
                Public Shared ReadOnly Property FollowUpActionRequiredIsRequired As String
                    Get
                        Return "Follow-Up Action Required is a required field. Please enter some descriptive text."
                    End Get
                End Property
                Public Shared ReadOnly Property FollowUpActionPerformedIsRequired As String
                    Get
                        Return "Follow-Up Action Performed is a required field. Please enter some descriptive text."
                    End Get
                End Property


                ' Complete Site Monitoring
                Public Shared ReadOnly Property CompleteSiteMonitoringCompleteDateIsRequired As String
                    Get
                        ' The site monitoring completed date has these rules in the texts:
                        ' required, not in the future, not before the last closed task, and not
                        ' before the monitoring end date.
                        Return "Completed Date is a required field."
                    End Get
                End Property

                Public Shared ReadOnly Property CompleteSiteMonitoringCompleteDateInFuture As String
                    Get
                        Return "Completed Date cannot be in the future."
                    End Get
                End Property

                ''' <summary>
                ''' The {0} item is the date of the latest closed task. When no task has been
                ''' closed, CompleteSiteMonitoringCompleteDateNothingCompleted states the same rule
                ''' without a date.
                ''' </summary>
                Public Shared ReadOnly Property CompleteSiteMonitoringCompleteDateInvalid As String
                    Get
                        Return "Completed Date cannot be before the date the latest functional area task was closed. The last closed task occurred on {0}."
                    End Get
                End Property

                Public Shared ReadOnly Property CompleteSiteMonitoringCompleteDateNothingCompleted As String
                    Get
                        Return "Completed Date cannot be before the date the latest functional area task was closed. No tasks have been closed."
                    End Get
                End Property

                ''' <summary>
                ''' Here {0} is placed as the subject of "is the last approved task", so the
                ''' argument should name that task.
                ''' </summary>
                Public Shared ReadOnly Property ClosedMonitoringCompleteDateInvalid As String
                    Get
                        Return "Completed Date cannot be before the date the latest followup task was approved. {0} is the last approved task."
                    End Get
                End Property

                Public Shared ReadOnly Property CompleteDateBeforeEndDate As String
                    Get
                        Return "Completed Date can not be before Monitoring End Date."
                    End Get
                End Property

                ''' <summary>
                ''' This is a required-field text for the user who closes the monitoring. It has no
                ''' placeholder.
                ''' </summary>
                Public Shared ReadOnly Property ClosedByUserIsRequired As String
                    Get
                        Return "Closed By User is a required field."
                    End Get
                End Property

                ''' <summary>
                ''' The {0} item is the open-task count:
                ''' String.Format(CompleteSiteMonitoringOpenTasks, 3) gives "There are 3 open tasks
                ''' yet to be completed.  Please review and close all tasks before performing this
                ''' function.".
                ''' </summary>
                Public Shared ReadOnly Property CompleteSiteMonitoringOpenTasks As String
                    Get
                        Return "There are {0} open tasks yet to be completed.  Please review and close all tasks before performing this function."
                    End Get
                End Property


                ' Close Monitoring Task
                Public Shared ReadOnly Property CloseMonitoringTaskOpenTasks As String
                    Get
                        ' This has the same count layout as CompleteSiteMonitoringOpenTasks, but
                        ' counts the follow-up tasks that block closing one monitoring task.
                        Return "There are {0} open follow-up tasks yet to be completed.  Please complete and approve the follow-up tasks before closing this monitoring task."
                    End Get
                End Property

                Public Shared ReadOnly Property TaskAssessmentIsRequired As String
                    Get
                        Return "Task Assessment is a required field."
                    End Get
                End Property

                ''' <summary>
                ''' This reports a partial refusal: the wording says one or more tasks were kept
                ''' because they hold entered data.
                ''' </summary>
                Public Shared ReadOnly Property TaskCouldNotBeDeleted As String
                    Get
                        Return "One or more tasks has data entered so could not be deleted."
                    End Get
                End Property
            End Class

            Partial Public Class InformationalMessages

                ''' <summary>
                ''' One message covers both add and update, so the caller does not need to branch on
                ''' which one happened.
                ''' </summary>
                Public Shared ReadOnly Property FollowUpTaskUpdated As String
                    Get
                        Return "Follow-Up Task was added or updated."
                    End Get
                End Property
            End Class
        End Class

        ''' <summary>
        ''' Its only message is worded differently from CaseLoad.InformationalMessages.NoResult, so
        ''' the two same-named properties cannot be swapped for each other.
        ''' </summary>
        Public Class CreateAndMaintaintOutreachOrganizations
            Partial Public Class InformationalMessages
                Public Shared ReadOnly Property NoResult() As String
                    Get
                        Return "No search results found."
                    End Get
                End Property
            End Class
        End Class

    End Class

    Partial Public Class RoleMaintenance
        Partial Public Class ValidationErrorMessages

            ''' <summary>
            ''' The role field rules here are: name required, job category required, and role names
            ''' unique.
            ''' </summary>
            Public Shared ReadOnly Property RequireName() As String
                Get
                    Return "Name is required."
                End Get
            End Property

            Public Shared ReadOnly Property JobCategoryRequired() As String
                Get
                    Return "Job Category is required."
                End Get
            End Property

            Public Shared ReadOnly Property DuplicateRoleName() As String
                Get
                    Return "Duplicate Role Name. Role with the same name already exists."
                End Get
            End Property

        End Class

        Partial Public Class InformationalMessages

            ''' <summary>
            ''' Each role message takes the role name as {0}: String.Format(SaveSuccess, "Clerk")
            ''' gives "Role - Clerk was saved successfully.".
            ''' </summary>
            Public Shared ReadOnly Property SaveSuccess() As String
                Get
                    Return "Role - {0} was saved successfully."
                End Get
            End Property

            Public Shared ReadOnly Property SaveFail() As String
                Get
                    Return "Error while saving Role - {0}."
                End Get
            End Property

            ''' <summary>
            ''' This is the question asked before a delete. DeleteSuccess or DeleteFail then reports
            ''' the result with the same role name.
            ''' </summary>
            Public Shared ReadOnly Property DeleteConfirmation() As String
                Get
                    Return "Do you want to delete the selected role - {0}?"
                End Get
            End Property

            Public Shared ReadOnly Property DeleteSuccess() As String
                Get
                    Return "Role - {0} was deleted successfully from Roles List."
                End Get
            End Property

            Public Shared ReadOnly Property DeleteFail() As String
                Get
                    Return "Error while deleting Role - {0} from Roles List."
                End Get
            End Property
        End Class

        Partial Public Class RoleApprovalMessages

            ''' <summary>
            ''' These are texts for approving roles in bulk. The prompt takes no argument, while the
            ''' result summary takes three.
            ''' </summary>
            Public Class InformationalMessages

                Public Shared ReadOnly Property ConformationPrompt As String
                    Get
                        Return "Are you sure you want to approve the selected roles?"
                    End Get
                End Property

                ''' <summary>
                ''' The {0} and {1} items are the approved and denied counts, and {2} is the
                ''' inactive roles in quotes: String.Format(AfterApproveDenyClick, 4, 1, "Clerk")
                ''' gives "Roles approved/denied:  4/1.  Inactive roles not processed: 'Clerk'".
                ''' </summary>
                Public Shared ReadOnly Property AfterApproveDenyClick() As String
                    Get
                        Return "Roles approved/denied:  {0}/{1}.  Inactive roles not processed: '{2}'"
                    End Get
                End Property

            End Class

            Public Class ValidationErrorMessages
                ''' <summary>
                ''' An approval list with nothing selected matches this text.
                ''' </summary>
                Public Shared ReadOnly Property NoRoleSelected As String
                    Get
                        Return "No role is selected."
                    End Get
                End Property
            End Class
        End Class

    End Class

    Partial Public Class EBT
        Partial Public Class InformationMessages
            ''' <summary>
            ''' This is a title rather than a sentence, so it has no ending period.
            ''' </summary>
            Public Shared ReadOnly Property EBTPrintTitle() As String
                Get
                    Return "Food Benefits Issuance Signature Confirmation"
                End Get
            End Property

            Public Shared ReadOnly Property EBTBenefitsIssuedSucessfully() As String
                Get
                    Return "Food Benefits have been Issued successfully."
                End Get
            End Property

            ''' <summary>
            ''' The text ends with a space, so error text appended directly after it reads as a
            ''' separate sentence. EBTUnknownError gives fallback wording when no specific error
            ''' text is available.
            ''' </summary>
            Public Shared ReadOnly Property EBTErrorMessage() As String
                Get
                    Return "The following error occurred during EBT Food Benefits Issuance. Please correct the error and try again or contact Technical Support for help. "
                End Get
            End Property

            Public Shared ReadOnly Property EBTUnknownError() As String
                Get
                    Return "Unknown EBT Error"
                End Get
            End Property

            ''' <summary>
            ''' This explains why a void is refused once part of the issued benefit has been spent,
            ''' and points to other functions. No amounts are inserted.
            ''' </summary>
            Public Shared ReadOnly Property BenefitBalanceUnavailableToVoid() As String
                Get
                    Return "The full benefits that were issued are no longer available to Void. Purchases have reduced the remaining balance. Use the Exchange Formula or Replacement functions to modify the current month benefits."
                End Get
            End Property

            Public Shared ReadOnly Property NoResultFound() As String
                Get
                    Return "No records found."
                End Get
            End Property


            ''' <summary>
            ''' A start date equal to the end date does not match "greater than", so a one-day range
            ''' fits the wording.
            ''' </summary>
            Public Shared ReadOnly Property EBTStartDategreaterthanenddate() As String
                Get
                    Return "Start date cannot be greater than end date."
                End Get
            End Property

            Public Shared ReadOnly Property EBTReconciliationExceptionDetailsSucessfullySaved() As String
                Get
                    Return "EBT Reconciliation Exception Details successfully saved."
                End Get
            End Property

            ''' <summary>
            ''' This handles a one-character limit with singular wording:
            ''' String.Format(InvalidStringLength1, "Flag") gives "Flag should not exceed 1
            ''' character.".
            ''' </summary>
            Public Shared ReadOnly Property InvalidStringLength1() As String
                Get
                    Return "{0} should not exceed 1 character."
                End Get
            End Property
            ''' <summary>
            ''' The {0} item is the field name and {1} the limit: String.Format(InvalidStringLength,
            ''' "Code", 20) gives "Code should not exceed 20 characters.".
            ''' </summary>
            Public Shared ReadOnly Property InvalidStringLength() As String
                Get
                    Return "{0} should not exceed {1} characters."
                End Get
            End Property

            ''' <summary>
            ''' The "(s)" lets one text cover a single failed issuance or several.
            ''' </summary>
            Public Shared ReadOnly Property EBTBenefitsIssuedFailed() As String
                Get
                    Return "Food Benefit issuance(s) have failed."
                End Get
            End Property

        End Class

        Partial Public Class EBTRedemptionOverride

            Partial Public Class ValidationErrorMessages
                ''' <summary>
                ''' The override form has two required rules. TotalPaymentRequired applies per item,
                ''' so one missing total among many items matches it.
                ''' </summary>
                Public Shared ReadOnly Property OverridePaymentReasonRequired As String
                    Get
                        Return "Override Payment Reason is a required field."
                    End Get
                End Property

                Public Shared ReadOnly Property TotalPaymentRequired As String
                    Get
                        Return "Total Payment is a required field for each item."
                    End Get
                End Property

            End Class

            Partial Public Class InformationMessages
                ''' <summary>
                ''' A single success text covers the override together with its ACH payment request.
                ''' </summary>
                Public Shared ReadOnly Property EBTOverrideSavedSuccessfully() As String
                    Get
                        Return "EBT Redemption Override and ACH Payment Request saved successfully."
                    End Get
                End Property

            End Class

        End Class

        Partial Public Class EBTACHPaymentRequest

            Partial Public Class ValidationErrorMessages

                ''' <summary>
                ''' Amount has three texts: missing, no configured maximum, and over the maximum.
                ''' AmountMaximumRequired is about a system setting, not about user input.
                ''' </summary>
                Public Shared ReadOnly Property AmountRequired As String
                    Get
                        Return "Amount is a required field."
                    End Get
                End Property
                Public Shared ReadOnly Property AmountMaximumRequired As String
                    Get
                        Return "The system setting EBT Maximum ACH Amount is not defined."
                    End Get
                End Property

                ''' <summary>
                ''' The bound is inclusive, so an amount equal to {0} fits:
                ''' String.Format(AmountMaximumExceeded, 5000) gives "Amount must be less than or
                ''' equal to 5000.".
                ''' </summary>
                Public Shared ReadOnly Property AmountMaximumExceeded As String
                    Get
                        Return "Amount must be less than or equal to {0}."
                    End Get
                End Property

                ''' <summary>
                ''' The payor vendor and payor corporation texts each name one party. Both are
                ''' required-field messages without placeholders.
                ''' </summary>
                Public Shared ReadOnly Property VendorRequired As String
                    Get
                        Return "Payor Vendor is a required field."
                    End Get
                End Property
                Public Shared ReadOnly Property CorporationRequired As String
                    Get
                        Return "Payor Corporation is a required field."
                    End Get
                End Property
                Public Shared ReadOnly Property DescriptivePurposeRequired As String
                    Get
                        Return "Descriptive Purpose is a required field."
                    End Get
                End Property
                Public Shared ReadOnly Property BankNameRequired As String
                    Get
                        Return "Bank Name is a required field."
                    End Get
                End Property

                ''' <summary>
                ''' Despite its name, this text states a length rule: exactly nine digits, the
                ''' standard length of an ABA routing number.
                ''' </summary>
                Public Shared ReadOnly Property RoutingNumberRequired As String
                    Get
                        Return "ABA Routing Number must be 9 digits in length."
                    End Get
                End Property

                Public Shared ReadOnly Property AccountNumberRequired As String
                    Get
                        Return "Account Number is a required field."
                    End Get
                End Property

                Public Shared ReadOnly Property PaymentReasonRequired As String
                    Get
                        Return "Payment Reason is a required field."
                    End Get
                End Property
                Public Shared ReadOnly Property CommentsRequired As String
                    Get
                        Return "Comment is a required field."
                    End Get
                End Property
            End Class
            Partial Public Class InformationMessages

                ''' <summary>
                ''' This is the success text for a standalone ACH payment request. The override save
                ''' uses EBTOverrideSavedSuccessfully instead.
                ''' </summary>
                Public Shared ReadOnly Property ACHPaymentRequestsaved As String
                    Get
                        Return "ACH Payment Request saved successfully."
                    End Get
                End Property

            End Class

        End Class
    End Class

    Partial Public Class UserProfile

        ''' <summary>
        ''' This class holds a heading label rather than a message.
        ''' </summary>
        Public Class GeneralMessages
            Public Shared ReadOnly Property AccountInfo As String
                Get
                    Return "Account Information"
                End Get
            End Property
        End Class

        Partial Public Class ValidationErrorMessages

            ''' <summary>
            ''' Both password texts name a change that forces a password reset: a new User ID, or a
            ''' move from external to internal authentication.
            ''' </summary>
            Public Shared ReadOnly Property PasswordChangeRequiredOnUserIDChange() As String
                Get
                    Return "Change in User ID requires Password reset. Please reset the Password."
                End Get
            End Property

            Public Shared ReadOnly Property PasswordChangeRequiredOnAuthenticationTypeChange() As String
                Get
                    Return "Switch from external authentication to internal authentication requires Password reset. Please reset the Password."
                End Get
            End Property

            Public Shared ReadOnly Property RequiredUserID() As String
                Get
                    Return "User ID is a required field."
                End Get
            End Property

            ''' <summary>
            ''' These are the required texts for Family ID and Family Name. DuplicateFamilyID covers
            ''' the uniqueness side.
            ''' </summary>
            Public Shared ReadOnly Property RequiredFamilyID() As String
                Get
                    Return "Family ID is a required field."
                End Get
            End Property
            Public Shared ReadOnly Property RequiredFamilyName() As String
                Get
                    Return "Family Name is a required field."
                End Get
            End Property
            ''' <summary>
            ''' The three duplicate texts (external authentication ID, Family ID, User ID) all say
            ''' "already created in database" and carry no placeholder.
            ''' </summary>
            Public Shared ReadOnly Property DuplicatedExternalAuthenticationID() As String
                Get
                    Return "External Authentication ID already created in database."
                End Get
            End Property
            Public Shared ReadOnly Property DuplicateFamilyID() As String
                Get
                    Return "Family ID already created in database."
                End Get
            End Property
            Public Shared ReadOnly Property DuplicateUserID() As String
                Get
                    Return "User ID already created in database."
                End Get
            End Property
            Public Shared ReadOnly Property RequiredLastName() As String
                Get
                    Return "Last Name is a required field."
                End Get
            End Property
            Public Shared ReadOnly Property RequiredFirstName() As String
                Get
                    Return "First Name is a required field."
                End Get
            End Property

            Public Shared ReadOnly Property RequiredAppUserType() As String
                Get
                    Return "User Type is a required field."
                End Get
            End Property

            Public Shared ReadOnly Property RequiredPassword() As String
                Get
                    Return "Password is a required field."
                End Get
            End Property

            ''' <summary>
            ''' RoleSelectionRequired and LocationSelectionRequired cover an empty selection, and
            ''' EmptyRolesList and EmptyLocationsList cover a list with nothing to select.
            ''' RoleAssignmentRequired states the role rule for the user record.
            ''' </summary>
            Public Shared ReadOnly Property RoleSelectionRequired() As String
                Get
                    Return "Please select at least one Role."
                End Get
            End Property

            Public Shared ReadOnly Property LocationSelectionRequired() As String
                Get
                    Return "Please select at least one Location."
                End Get
            End Property

            Public Shared ReadOnly Property EmptyRolesList() As String
                Get
                    Return "Roles list is empty."
                End Get
            End Property

            Public Shared ReadOnly Property EmptyLocationsList() As String
                Get
                    Return "Locations list is empty."
                End Get
            End Property

            Public Shared ReadOnly Property RoleAssignmentRequired As String
                Get
                    Return "At least one role must be assigned to the User."
                End Get
            End Property
        End Class


        Partial Public Class WarningMessages
            ''' <summary>
            ''' This warns rather than blocks: the text says a matching internal account would stop
            ''' the external one from being used.
            ''' </summary>
            Public Shared ReadOnly Property ExternalAccountExists() As String
                Get
                    Return "External Account exists with the same User ID. All accounts must be unique and creation of an Internal Account matching an External Account will prevent use of the External account."
                End Get
            End Property
        End Class

        Partial Public Class InformationMessages

            ''' <summary>
            ''' The {0} item identifies the user profile. ErrorMessages.SaveFail takes the same
            ''' argument for the failure case.
            ''' </summary>
            Public Shared ReadOnly Property UserProfileSavedSuccessfully() As String
                Get
                    Return "User Profile {0} was saved successfully."
                End Get
            End Property

            Public Shared ReadOnly Property ExternalUserProfileSaveFail() As String
                Get
                    Return "Error updating external User Profile Information."
                End Get
            End Property

            ''' <summary>
            ''' ExternalAccountInformationPrefilled and GUIDsNotMatched are the two outcomes of
            ''' finding an external account with the same User ID: prefilled when it matches, not
            ''' prefilled when the GUIDs differ.
            ''' </summary>
            Public Shared ReadOnly Property ExternalAccountInformationPrefilled() As String
                Get
                    Return "A matching external account exists with the same User ID and the information was prefilled."
                End Get
            End Property
            Public Shared ReadOnly Property GUIDsNotMatched() As String
                Get
                    Return "A matching external account exists with the same User ID but GUID's differ hence the information was not prefilled. Account needs to be inactivated and archived."
                End Get
            End Property

            ''' <summary>
            ''' The {0} item names which identifier was looked up, unlike
            ''' ExternalAccountDoesNotExist, which always says User ID.
            ''' </summary>
            Public Shared ReadOnly Property ExternalAccountArchived() As String
                Get
                    Return "External account with the given {0} does not exist. Account needs to be inactivated and archived."
                End Get
            End Property
        End Class

        Partial Public Class ErrorMessages

            ''' <summary>
            ''' These texts give the reasons an existing external account cannot be added: setup not
            ''' finished, pending status, a refused account type, or expiry.
            ''' </summary>
            Public Shared ReadOnly Property StateOrLocalExternalAccountCRConfigIssue() As String
                Get
                    Return "External account with the given User ID exists but the user has not yet successfully logged into NORTARIA and set up their challenge questions and answers. The account cannot be added until that has completed."
                End Get
            End Property
            Public Shared ReadOnly Property IndividualOrBusinessExternalAccountStatusPending() As String
                Get
                    Return "External account with the given User ID exists but it is in pending status. The account cannot be added."
                End Get
            End Property
            ''' <summary>
            ''' None of the three type-mismatch texts takes a placeholder. The account type found
            ''' and the role it may not take are fixed in each literal.
            ''' </summary>
            Public Shared ReadOnly Property IndividualOrBusinessExternalAccountCannotbeWICStaff() As String
                Get
                    ' An Individual type NORTARIA may not be added as WIC staff.
                    Return "External account with the given User ID exists and it is an Individual type NORTARIA. An Individual type NORTARIA is not allowed to be added as WIC staff user."
                End Get
            End Property

            Public Shared ReadOnly Property StateExternalAccountCannotbeExternalVendor() As String
                Get
                    ' A State user type NORTARIA may not be added as an External Vendor.
                    Return "External account with the given User ID exists and it is a State user type NORTARIA. A State user type NORTARIA is not allowed to be added as External Vendor."
                End Get
            End Property

            Public Shared ReadOnly Property StateExternalAccountCannotbeExternalParticipant() As String
                Get
                    ' A State user type NORTARIA may not be added as an External Participant.
                    Return "External account with the given User ID exists and it is a State user type NORTARIA. A State user type NORTARIA is not allowed to be added as External Participant."
                End Get
            End Property

            ''' <summary>
            ''' This covers a lookup that found no external account for the User ID, as opposed to
            ''' the texts above, where one was found but refused.
            ''' </summary>
            Public Shared ReadOnly Property ExternalAccountDoesNotExist() As String
                Get
                    Return "External account with the given User ID does not exist."
                End Get
            End Property

            Public Shared ReadOnly Property SaveFail() As String
                Get
                    Return "Error while saving User Profile {0}."
                End Get
            End Property

            ''' <summary>
            ''' An expired external account is rejected with fixed wording. The text has no
            ''' placeholder, so the expiry is not shown.
            ''' </summary>
            Public Shared ReadOnly Property AccountExpired() As String
                Get
                    Return "External account with the given User ID exists but it has expired. Hence the account cannot be added."
                End Get
            End Property

        End Class

    End Class

End Class
