Partial Public Class StringTable

    Partial Public Class UserProfile
        Partial Public Class ErrorMessages
            ''' <summary>
            ''' Each property in this table is read-only and builds its value from literals and
            ''' constants only. Reading one has no side effect, and the same property always returns
            ''' the same text.
            ''' </summary>
            Public Shared ReadOnly Property IgnoreExternalConnectionMessage() As String
                Get
                    ' vbCrLf splits this into four lines in a message box. The text tells the user
                    ' to pick OK or IGNORE, so it reads correctly only in a dialog that offers
                    ' those two choices. Renaming either choice means rewording here.
                    Return "Error connecting to external system." + vbCrLf + "Do you want to continue searching for matching external account during the creation of an internal account?" + vbCrLf + "Select OK to continue searching." + vbCrLf + "Select IGNORE to bypass external connection. You need to logout and login back to reset this value."
                End Get
            End Property

        End Class
    End Class

    Partial Class OutreachOrganization
        Partial Class ValidationErrorMessages
            ''' <summary>
            ''' Only the emptiness check for the organization name. DuplicateName covers a name
            ''' already in use and MatchingOutreach covers an organization already at the address,
            ''' so these are three distinct conditions. None of the three names the organization.
            ''' </summary>
            Public Shared ReadOnly Property Name() As String
                Get
                    Return "Outreach Organization name is required."
                End Get
            End Property
            ''' <summary>
            ''' Uses the same "... is required." form as Name and has no placeholder, so it is
            ''' returned ready to show without String.Format.
            ''' </summary>
            Public Shared ReadOnly Property OutreachType() As String
                Get
                    Return "Outreach Type is required."
                End Get
            End Property
            ''' <summary>
            ''' Has no {0}, unlike CalculationManager.Information.DuplicateName, so it goes to the
            ''' user as it stands. The two share a property name, so each is reached only through
            ''' its own full nested path.
            ''' </summary>
            Public Shared ReadOnly Property DuplicateName() As String
                Get
                    Return "The Outreach Organization name already exists."
                End Get
            End Property
            ''' <summary>
            ''' Keyed to the address, not the name. By this text, an organization with a new name
            ''' can still be refused when its address matches an existing one.
            ''' </summary>
            Public Shared ReadOnly Property MatchingOutreach() As String
                Get
                    Return "The Outreach Organization already exists for this address."
                End Get
            End Property
        End Class
        Partial Class InformationMessages
            ''' <summary>
            ''' SaveSuccess and SaveFail are the two outcomes of one save. The same pair of names
            ''' recurs in the site and individual classes below, each with its own subject in the
            ''' text, so the outer class in the call decides which wording appears.
            ''' </summary>
            Public Shared ReadOnly Property SaveSuccess() As String
                Get
                    Return "Outreach Organization was saved successfully."
                End Get
            End Property
            ''' <summary>
            ''' Gives no cause, so any detail about what went wrong has to reach the user by some
            ''' other route.
            ''' </summary>
            Public Shared ReadOnly Property SaveFail() As String
                Get
                    Return "Error while saving Outreach Organization."
                End Get
            End Property
            ''' <summary>
            ''' A question. Its answer decides whether the delete goes ahead. DeleteSuccess and
            ''' DeleteFail report the two outcomes afterwards.
            ''' </summary>
            Public Shared ReadOnly Property DeleteConfirmation() As String
                Get
                    Return "Do you want to delete the selected outreach organization?"
                End Get
            End Property
            ''' <summary>
            ''' The contact counterpart of DeleteConfirmation. Its success text is
            ''' DeleteContactSuccess, and the subject is an organization contact rather than the
            ''' organization.
            ''' </summary>
            Public Shared ReadOnly Property DeleteContactConfirmation() As String
                Get
                    Return "Do you want to delete the selected organization contact?"
                End Get
            End Property
            ''' <summary>
            ''' Follows a confirmed DeleteConfirmation once the organization has been removed.
            ''' </summary>
            Public Shared ReadOnly Property DeleteSuccess() As String
                Get
                    Return "Outreach Organization was deleted successfully."
                End Get
            End Property
            ''' <summary>
            ''' The outcome text for DeleteContactConfirmation.
            ''' </summary>
            Public Shared ReadOnly Property DeleteContactSuccess() As String
                Get
                    Return "Organization contact was deleted successfully."
                End Get
            End Property
            ''' <summary>
            ''' The failure half of the organization delete. Like SaveFail, it names no cause.
            ''' </summary>
            Public Shared ReadOnly Property DeleteFail() As String
                Get
                    Return "Error while deleting Outreach Organization."
                End Get
            End Property
        End Class
    End Class


    Partial Class OutreachOrganizationSite
        Partial Class ValidationErrorMessages
            ''' <summary>
            ''' The site version of OutreachOrganization.ValidationErrorMessages.Name. The text
            ''' differs only by the word "site", and the class path tells the two apart.
            ''' </summary>
            Public Shared ReadOnly Property Name() As String
                Get
                    Return "Outreach Organization site name is required."
                End Get
            End Property
            ''' <summary>
            ''' Kept apart from OutreachOrganization.ValidationErrorMessages.OutreachType, so the
            ''' site and organization type messages can be worded differently.
            ''' </summary>
            Public Shared ReadOnly Property OutreachSiteType() As String
                Get
                    Return "Outreach site Type is required."
                End Get
            End Property
        End Class

        Partial Class InformationMessages
            ''' <summary>
            ''' The same SaveSuccess and SaveFail pairing as the organization class, worded for a
            ''' site.
            ''' </summary>
            Public Shared ReadOnly Property SaveSuccess() As String
                Get
                    Return "Outreach Organization site was saved successfully."
                End Get
            End Property
            Public Shared ReadOnly Property SaveFail() As String
                Get
                    Return "Error while saving Outreach Organization site."
                End Get
            End Property
            ''' <summary>
            ''' A yes/no question like the organization's DeleteConfirmation, with the site as its
            ''' subject. DeleteSuccess and DeleteFail below are its two outcomes.
            ''' </summary>
            Public Shared ReadOnly Property DeleteConfirmation() As String
                Get
                    Return "Do you want to delete the selected outreach organization site?"
                End Get
            End Property
            Public Shared ReadOnly Property DeleteSuccess() As String
                Get
                    Return "Outreach Organization site was deleted successfully."
                End Get
            End Property
            ''' <summary>
            ''' The failure text for a site delete. Like the other failure texts in these outreach
            ''' classes, it gives no reason.
            ''' </summary>
            Public Shared ReadOnly Property DeleteFail() As String
                Get
                    Return "Error while deleting Outreach Organization site."
                End Get
            End Property
            ''' <summary>
            ''' Reports a contact person being added, although it sits in the site class. VB
            ''' identifiers ignore case, so a caller may write OutReach or Outreach in the property
            ''' name and reach the same member.
            ''' </summary>
            Public Shared ReadOnly Property OutReachOrganizationContactAdded() As String
                Get
                    Return "Outreach Organization Contact Person added successfully."
                End Get
            End Property
            ''' <summary>
            ''' Differs from SaveSuccess in the same class. This one says a site was added, while
            ''' SaveSuccess says a site was saved, so a caller picks between them by which event
            ''' occurred.
            ''' </summary>
            Public Shared ReadOnly Property OutReachOrganizationSiteAdded() As String
                Get
                    Return "Outreach Organization Site added successfully."
                End Get
            End Property
        End Class
    End Class

    Partial Class OutreachOrganizationIndividual

        Partial Class ValidationErrorMessages
            ''' <summary>
            ''' First and last name each have their own text, so a form missing both can show two
            ''' separate messages, one beside each field.
            ''' </summary>
            Public Shared ReadOnly Property FirstName() As String
                Get
                    Return "Outreach Organization Individual first name is required."
                End Get
            End Property
            ''' <summary>
            ''' The last-name half of the pair. Its wording matches FirstName apart from the field
            ''' named.
            ''' </summary>
            Public Shared ReadOnly Property LastName() As String
                Get
                    Return "Outreach Organization Individual last name is required."
                End Get
            End Property
        End Class

        Partial Class InformationMessages
            ''' <summary>
            ''' The individual's outcome texts follow the organization class's pattern of save
            ''' success and failure, delete question, and delete success and failure, minus the
            ''' contact texts.
            ''' </summary>
            Public Shared ReadOnly Property SaveSuccess() As String
                Get
                    Return "Outreach Organization Individual was saved successfully."
                End Get
            End Property
            Public Shared ReadOnly Property SaveFail() As String
                Get
                    Return "Error while saving Outreach Organization Individual."
                End Get
            End Property
            ''' <summary>
            ''' A yes/no question. Only a yes is followed by DeleteSuccess or DeleteFail.
            ''' </summary>
            Public Shared ReadOnly Property DeleteConfirmation() As String
                Get
                    Return "Do you want to delete the selected outreach organization individual?"
                End Get
            End Property
            Public Shared ReadOnly Property DeleteSuccess() As String
                Get
                    Return "Outreach Organization Individual was deleted successfully."
                End Get
            End Property
            Public Shared ReadOnly Property DeleteFail() As String
                Get
                    Return "Error while deleting Outreach Organization Individual."
                End Get
            End Property
        End Class
    End Class

    Partial Class OutreachOrganizationContactperson

        Partial Class ValidationErrorMessages
            ''' <summary>
            ''' Uses the "is a required field." form instead of the "is required." form of the
            ''' outreach organization classes. Both forms appear in this table, and each text keeps
            ''' the form it has.
            ''' </summary>
            Public Shared ReadOnly Property Title() As String
                Get
                    Return "Title is a required field."
                End Get
            End Property
            ''' <summary>
            ''' The text speaks of the Name field even though this class also validates Title, so it
            ''' fits a length check on a name only.
            ''' </summary>
            Public Shared ReadOnly Property LengthMax() As String
                Get
                    ' No number appears in the text, so the maximum length can change without
                    ' editing this message.
                    Return "Name field exceeds the max length."
                End Get
            End Property
        End Class

        Partial Class InformationalMessages
            ''' <summary>
            ''' This class nests InformationalMessages, not InformationMessages as the organization
            ''' classes do. A reference has to name the exact nested class, or it will not compile.
            ''' </summary>
            Public Shared ReadOnly Property SaveSuccess() As String
                Get
                    Return "Outreach Organization Contact was saved successfully."
                End Get
            End Property
            ''' <summary>
            ''' Uses the "Error occurred attempting to save" form, where the organization classes
            ''' use "Error while saving".
            ''' </summary>
            Public Shared ReadOnly Property SaveFail() As String
                Get
                    Return "Error occurred attempting to save Outreach Organization Contact."
                End Get
            End Property
        End Class
    End Class

    Partial Class PrintLabels
        Partial Class ValidationErrorMessages
            ''' <summary>
            ''' The three validation texts of PrintLabels cover the inputs a label run needs: the
            ''' label type, and the position of the next label across and down the sheet.
            ''' </summary>
            Public Shared ReadOnly Property PrintLabelType() As String
                Get
                    Return "Print label type is required."
                End Get
            End Property
            ''' <summary>
            ''' Across is the column position of the next label on the sheet.
            ''' </summary>
            Public Shared ReadOnly Property NextAcross() As String
                Get
                    Return "Next label across is required."
                End Get
            End Property
            ''' <summary>
            ''' The property is called NextTop, while the text says "down". Both refer to the row
            ''' position, and only the text reaches the user.
            ''' </summary>
            Public Shared ReadOnly Property NextTop() As String
                Get
                    Return "Next label down is required."
                End Get
            End Property
        End Class

        Partial Class InformationalMessages
            ''' <summary>
            ''' For a run that has nothing to print. The texts after it report how a print or export
            ''' run ended.
            ''' </summary>
            Public Shared ReadOnly Property NoPrintLabels() As String
                Get
                    Return "No mailing labels to print."
                End Get
            End Property
            ''' <summary>
            ''' The success text speaks of a PDF file being saved, not of printing on paper.
            ''' </summary>
            Public Shared ReadOnly Property PrintLabelsSuccess() As String
                Get
                    Return "Mailing labels were saved to PDF file successfully."
                End Get
            End Property
            ''' <summary>
            ''' Print and export each have a success, a failure and a cancelled text. The export
            ''' ones put "Export" in place of "Print".
            ''' </summary>
            Public Shared ReadOnly Property PrintLabelsFailure() As String
                Get
                    Return "Print mailing labels failed."
                End Get
            End Property
            ''' <summary>
            ''' Kept separate from PrintLabelsFailure, so a run the user stops is reported
            ''' differently from one that goes wrong.
            ''' </summary>
            Public Shared ReadOnly Property PrintLabelsCancelled() As String
                Get
                    Return "Print mailing labels cancelled."
                End Get
            End Property
            Public Shared ReadOnly Property ExportLabelsSuccess() As String
                Get
                    ' The export success text, which names no file type, unlike
                    ' PrintLabelsSuccess.
                    Return "Export mailing labels succeeded."
                End Get
            End Property
            Public Shared ReadOnly Property ExportLabelsFailure() As String
                Get
                    Return "Export mailing labels failed."
                End Get
            End Property
            Public Shared ReadOnly Property ExportLabelsCancelled() As String
                Get
                    Return "Export mailing labels cancelled."
                End Get
            End Property

        End Class
    End Class

    Partial Class ManageStaffTraining

        Partial Class ValidationErrorMessages
            Public Shared ReadOnly Property DueDate() As String
                Get
                    ' The text states two rules at once: the date may not be empty, and it may not
                    ' be before today. Today itself is allowed.
                    Return "Due Date can not be empty and should be greater than or equal to Today."
                End Get
            End Property

            Public Shared ReadOnly Property InValidDateOfCompletion() As String
                Get
                    ' Both bounds are inclusive. For example, with a due date of tomorrow, a
                    ' completion date of today passes, while tomorrow fails because it is after
                    ' today.
                    Return "Date of Completion should be less than or equal to Due Date and Today."
                End Get
            End Property
        End Class

        Partial Class InformationalMessages
            ''' <summary>
            ''' Update and create get separate success texts. The create text begins with "New", so
            ''' the user can tell which kind of save happened.
            ''' </summary>
            Public Shared ReadOnly Property TrainingHistoryUpdate() As String
                Get
                    Return "Training information was updated successfully."
                End Get
            End Property

            Public Shared ReadOnly Property TrainingHistoryCreate() As String
                Get
                    Return "New Training information was saved successfully"
                End Get
            End Property

            ''' <summary>
            ''' A single failure text serves both the update and the create save.
            ''' </summary>
            Public Shared ReadOnly Property ErrorSaving() As String
                Get
                    Return "Error occurred attempting to save Training information."
                End Get
            End Property
            ''' <summary>
            ''' For a save asked for when nothing was edited. It says no change was made, rather
            ''' than reporting an error.
            ''' </summary>
            Public Shared ReadOnly Property NoDataChange() As String
                Get
                    Return "No changes were made since last save operation."
                End Get
            End Property
        End Class
    End Class


    Partial Class StaffEducation

        Partial Class ValidationErrorMessages

            ''' <summary>
            ''' The property name says Description, while the text says Education Name. Callers find
            ''' it by the property name, and the user sees only the text.
            ''' </summary>
            Public Shared ReadOnly Property DescriptionEmpty() As String
                Get
                    Return "Education Name is a required field."
                End Get
            End Property
            ''' <summary>
            ''' A required-field text for the status, in the same "is a required field." form as its
            ''' neighbours.
            ''' </summary>
            Public Shared ReadOnly Property Status() As String
                Get
                    Return "Education Status is a required field."
                End Get
            End Property
            ''' <summary>
            ''' Start date is required. InValidComletionDate then checks the completion date against
            ''' it.
            ''' </summary>
            Public Shared ReadOnly Property StartDate() As String
                Get
                    Return "Start Date is a required field."
                End Get
            End Property
            Public Shared ReadOnly Property InValidComletionDate() As String
                Get
                    ' Equal start and completion dates are allowed by this wording.
                    Return "Completion Date should be greater than or equal to Start Date."
                End Get
            End Property
        End Class

        Partial Class InformationalMessages

            ''' <summary>
            ''' A question. DeleteSuccess and DeleteFail below are its two outcomes after a yes.
            ''' </summary>
            Public Shared ReadOnly Property EducationDeleteConfirmation() As String
                Get
                    Return "Are you sure you want to delete the selected Education Details?"
                End Get
            End Property
            ''' <summary>
            ''' Update and create are reported separately, as in ManageStaffTraining.
            ''' </summary>
            Public Shared ReadOnly Property EducationUpdate() As String
                Get
                    Return "Staff Education information was updated successfully."
                End Get
            End Property

            Public Shared ReadOnly Property EducationCreate() As String
                Get
                    Return "New Staff Education information was saved successfully"
                End Get
            End Property

            ''' <summary>
            ''' One failure text for either kind of save.
            ''' </summary>
            Public Shared ReadOnly Property ErrorSaving() As String
                Get
                    Return "Error occurred attempting to save Staff Education information."
                End Get
            End Property

            Public Shared ReadOnly Property DeleteSuccess() As String
                Get
                    Return "Staff Education was deleted successfully."
                End Get
            End Property

            ''' <summary>
            ''' The delete failure text, in the "Error occurred attempting to" form used by
            ''' ErrorSaving.
            ''' </summary>
            Public Shared ReadOnly Property DeleteFail() As String
                Get
                    Return "Error occurred attempting to delete Staff Education."
                End Get
            End Property
        End Class
    End Class

    Partial Class ManageVendorTraining

        Partial Class InformationalMessages

            ''' <summary>
            ''' Names two steps in order: a training event first, then its vendors.
            ''' </summary>
            Public Shared ReadOnly Property VendorTrainingWithVendorsRequired As String
                Get
                    Return "Please enter a training event and add vendors first."
                End Get
            End Property
            ''' <summary>
            ''' In this class the date checks sit under InformationalMessages, not
            ''' ValidationErrorMessages, so their full path goes through InformationalMessages.
            ''' </summary>
            Public Shared ReadOnly Property TrainingEventStartDateExceed As String
                Get
                    ' "Should not exceed" allows the start and end dates to be equal.
                    Return "Training Event Start Date should not exceed Training End Date."
                End Get
            End Property
            ''' <summary>
            ''' Start and end each have an emptiness text. TrainingEventStartDateExceed covers the
            ''' order of the two once both are filled in.
            ''' </summary>
            Public Shared ReadOnly Property TrainingEventStartDateEmpty As String
                Get
                    Return "Training Event Start Date should not be empty."
                End Get
            End Property
            ''' <summary>
            ''' The end-date half of the emptiness pair.
            ''' </summary>
            Public Shared ReadOnly Property TrainingEventEndDateEmpty As String
                Get
                    Return "Training Event End Date should not be empty."
                End Get
            End Property

        End Class

        Partial Class ValidationErrorMessages

            ''' <summary>
            ''' Worded for the whole list ("all attendees"), so one message serves however many
            ''' attendees lack a first name, and it names none of them.
            ''' </summary>
            Public Shared ReadOnly Property FirstName As String
                Get
                    Return "Please ensure all attendees have a first name."
                End Get
            End Property
            ''' <summary>
            ''' The same list-wide wording as FirstName, for the last name.
            ''' </summary>
            Public Shared ReadOnly Property LastName As String
                Get
                    Return "Please ensure all attendees have a last name."
                End Get
            End Property
            ''' <summary>
            ''' The list-wide check for a telephone number.
            ''' </summary>
            Public Shared ReadOnly Property Phone As String
                Get
                    Return "Please ensure all attendees have a telephone number."
                End Get
            End Property
            Public Shared ReadOnly Property AttendeesOverFlow As String
                Get
                    ' The capacity figure is not in the text, so this stays correct whatever
                    ' capacity the event has.
                    Return "The number of attendees is greater than the maximum capacity for the training event."
                End Get
            End Property
        End Class
    End Class


    Partial Class FamilySubsequentCertification

        Partial Class InformationMessages

            ''' <summary>
            ''' For a family with no participant to list. It has no placeholder, so it names no one.
            ''' </summary>
            Public Shared ReadOnly Property ParticipantListEmpty() As String
                Get
                    Return "None of the participants in the family are ready for subsequent certification"
                End Get
            End Property


        End Class
    End Class


    Partial Class AutomatedProcessingTaskScheduling
        Partial Class ValidationErrorMessages
            Public Shared ReadOnly Property InValidEndDate() As String
                Get
                    ' "After" is strict, so by this wording an end time equal to the start time is
                    ' not accepted.
                    Return "End time  should be after the start time."
                End Get
            End Property
            Public Shared ReadOnly Property MissingDayOfMonth() As String
                Get
                    ' The accepted range of 1 to 31 is written into the text. InvalidDayOfMonth
                    ' repeats it, so a change to the allowed days must be made in both texts.
                    Return "Enter the day of month.Day should be between 1 and 31."
                End Get
            End Property
            Public Shared ReadOnly Property InvalidDayOfMonth() As String
                Get
                    ' Must state the same range as MissingDayOfMonth.
                    Return "Day should be between 1 and 31."
                End Get
            End Property
            Public Shared ReadOnly Property InValidStartDate() As String
                Get
                    ' The mirror of InValidEndDate, and also strict. Equal times fail under either
                    ' message.
                    Return "Start time should be before the end time."
                End Get
            End Property
            ''' <summary>
            ''' The start time has a missing text here and an order text, InValidStartDate. The end
            ''' time has the same pair.
            ''' </summary>
            Public Shared ReadOnly Property MissingStartDate() As String
                Get
                    Return "Please select a start time."
                End Get
            End Property
            ''' <summary>
            ''' The missing end-time text. InValidEndDate covers its order once it is chosen.
            ''' </summary>
            Public Shared ReadOnly Property MissingEndDate() As String
                Get
                    Return "Please select a end time."
                End Get
            End Property

        End Class
        Partial Class InformationalMessages
            ''' <summary>
            ''' The class has two success texts, one for a schedule and one for a task
            ''' (SaveSuccessfull). TaskNotConfigured is the refusal when a process cannot be
            ''' scheduled.
            ''' </summary>
            Public Shared ReadOnly Property ScheduleSaveMessage() As String
                Get
                    Return "Automated task schedule was saved successfully."
                End Get
            End Property
            ''' <summary>
            ''' A refusal rather than a validation error. It refers to the chosen process, not to
            ''' any field the user filled in.
            ''' </summary>
            Public Shared ReadOnly Property TaskNotConfigured() As String
                Get
                    Return "Selected process is not configured to allow scheduling."
                End Get
            End Property
            Public Shared ReadOnly Property SaveSuccessfull As String
                Get
                    Return "Automated processing task was saved successfully"

                End Get
            End Property
        End Class
    End Class

    Partial Class Nte
        Partial Class Messages
            ''' <summary>
            ''' The property says Approved, while the text says the results were saved.
            ''' NteBatchDenied says all results were deleted. As far as these texts go, approving
            ''' keeps a batch's results and denying removes them.
            ''' </summary>
            Public Shared ReadOnly Property NteBatchApproved() As String
                Get
                    Return "NTE results were saved successfully."
                End Get
            End Property
            Public Shared ReadOnly Property NteCancelled() As String
                Get
                    ' Worded as a question, so it needs a dialog that lets the user answer yes or
                    ' no.
                    Return "Are you sure you want to lose all changes?"
                End Get
            End Property
            ''' <summary>
            ''' The denied outcome. It covers every result of the batch, not a selection.
            ''' </summary>
            Public Shared ReadOnly Property NteBatchDenied() As String
                Get
                    Return "All NTE results for the batch were deleted."
                End Get
            End Property
            ''' <summary>
            ''' About the calculation rules, not a batch's results, so it is separate from
            ''' NteBatchApproved.
            ''' </summary>
            Public Shared ReadOnly Property NteRulesSave() As String
                Get
                    Return "NTE calculation rules were saved successfully."
                End Get
            End Property
        End Class

        Partial Class Errors
            ''' <summary>
            ''' The general form, with no placeholder. NoDefaultRuleOrDefaultValueFIType names the
            ''' type through {0}.
            ''' </summary>
            Public Shared ReadOnly Property NoDefaultRuleFIType() As String
                Get
                    Return "A default calculation rule and default NTE is required for food instrument types."
                End Get
            End Property
            ''' <summary>
            ''' The UPC counterpart of NoDefaultRuleFIType. Its per-item form is
            ''' NoDefaultRuleOrDefaultValueUpc.
            ''' </summary>
            Public Shared ReadOnly Property NoDefaultRuleUpc() As String
                Get
                    Return "A default calculation rule and default NTE is required for UPCs."
                End Get
            End Property
            ''' <summary>
            ''' For example, String.Format(NoDefaultRuleOrDefaultValueFIType, 12) gives "Both
            ''' calculation rule and default NTE are required for food instrument type 12."
            ''' </summary>
            Public Shared ReadOnly Property NoDefaultRuleOrDefaultValueFIType() As String
                Get
                    ' {0} receives the food instrument type being reported. Texts with
                    ' placeholders must go through String.Format; shown raw, the braces appear
                    ' literally. Any literal brace added to such a text has to be doubled, as "{{"
                    ' or "}}".
                    Return "Both calculation rule and default NTE are required for food instrument type {0}."
                End Get
            End Property
            Public Shared ReadOnly Property NoDefaultRuleOrDefaultValueFoodCategory() As String
                Get
                    ' {0} receives the food category. For example, "Dairy" gives "Both calculation
                    ' rule and default NTE are required for food category Dairy."
                    Return "Both calculation rule and default NTE are required for food category {0}."
                End Get
            End Property
            Public Shared ReadOnly Property NoDefaultRuleOrDefaultValueFoodSubcategory() As String
                Get
                    ' {0} receives the food subcategory, in the same pattern as the category
                    ' message above.
                    Return "Both calculation rule and default NTE are required for food subcategory {0}."
                End Get
            End Property
            Public Shared ReadOnly Property NoDefaultRuleOrDefaultValueUpc() As String
                Get
                    ' {0} receives the UPC. It is the only argument, so String.Format needs
                    ' exactly one value here.
                    Return "Both calculation rule and default NTE are required for UPC {0}."
                End Get
            End Property
            Public Shared ReadOnly Property NoBatchApprovedDeniedFlag() As String
                Get
                    ' One of the two options must be chosen; the text names both.
                    Return "Please select Batch Approved or Denied."
                End Get
            End Property
            Public Shared ReadOnly Property ZeroValueNTE() As String
                Get
                    ' The text speaks of zero only.
                    Return "Default NTE values cannot be zero."
                End Get
            End Property
        End Class
    End Class


    Partial Class CalculationManager
        Partial Class Errors
            ''' <summary>
            ''' Limits the total digit count. OperandDecimalTooLong limits the digits after the
            ''' point, so one operand can fail either check or both.
            ''' </summary>
            Public Shared ReadOnly Property OperandTooLong() As String
                Get
                    ' The digit limit is fixed in the text. "Less than 10 digits" means at most 9,
                    ' so a changed limit on input has to be repeated here.
                    Return "Constant operand must be less than 10 digits."
                End Get
            End Property
            Public Shared ReadOnly Property OperandDecimalTooLong() As String
                Get
                    ' The limit of 9 decimal places is fixed in the text and must match whatever
                    ' the input accepts.
                    Return "Operand cannot have more than 9 places after the decimal."
                End Get
            End Property
        End Class

        Partial Class Questions
            Public Shared ReadOnly Property ChangeCalculationLoseChanges() As String
                Get
                    ' A question whose "yes" means discarding edits. The dialog must let the user
                    ' decline.
                    Return "Are you sure you want to change calculation and lose current changes?"
                End Get
            End Property
            Public Shared ReadOnly Property ChangeCalculationTypeLoseChanges() As String
                Get
                    ' The same pattern as ChangeCalculationLoseChanges, with calculation type in
                    ' place of calculation.
                    Return "Are you sure you want to change calculation type and lose current changes?"
                End Get
            End Property
            Public Shared ReadOnly Property DeleteCalculation() As String
                Get
                    ' {0} receives the calculation name inside a question, so the text needs a
                    ' dialog with a yes/no answer. For example, "Monthly Total" gives "Are you
                    ' sure you want to delete calculation Monthly Total?"
                    Return "Are you sure you want to delete calculation {0}?"
                End Get
            End Property
        End Class

        Partial Class Information
            Public Shared ReadOnly Property DuplicateName() As String
                Get
                    ' {0} opens the sentence, so the argument must be the clashing name itself.
                    ' For example, "Monthly Total" gives "Monthly Total already exists. Please
                    ' specify a different calculation name."
                    Return "{0} already exists. Please specify a different calculation name."
                End Get
            End Property
            ''' <summary>
            ''' Names no calculation, unlike DuplicateName and DeleteCalculation, which take {0}. It
            ''' can be shown without String.Format.
            ''' </summary>
            Public Shared ReadOnly Property SavedSuccess() As String
                Get
                    Return "Calculation saved successfully."
                End Get
            End Property
        End Class
    End Class

    Partial Class ExternalFactor
        Partial Class Message
            ''' <summary>
            ''' For saving a correlation. DataPointsSaveSuccess is for saving a data set, so the two
            ''' report different saves.
            ''' </summary>
            Public Shared ReadOnly Property SaveSuccess() As String
                Get
                    Return "External factor correlation saved successfully."
                End Get
            End Property
            Public Shared ReadOnly Property DataPointsSaveSuccess() As String
                Get
                    Return "Data points saved successfully."
                End Get
            End Property
            ''' <summary>
            ''' Upload has three failure texts: this one for bad data, NoDataError for an empty file
            ''' and InvalidFormat for an unusable file type. UploadSuccess reports the good case.
            ''' </summary>
            Public Shared ReadOnly Property UploadError() As String
                Get
                    Return "Error uploading the file.Please make sure file has valid data and try again."
                End Get
            End Property
            ''' <summary>
            ''' For a file that holds no rows at all, as opposed to one whose rows are invalid,
            ''' which UploadError covers.
            ''' </summary>
            Public Shared ReadOnly Property NoDataError() As String
                Get
                    Return "File does not contain any data.Please upload other file."
                End Get
            End Property
            Public Shared ReadOnly Property UploadSuccess() As String
                Get
                    Return "File has been uploaded successfully."
                End Get
            End Property

            ''' <summary>
            ''' The format failure, separate from UploadError's invalid data.
            ''' </summary>
            Public Shared ReadOnly Property InvalidFormat() As String
                Get
                    Return "File format is invalid.Please select a valid file."
                End Get
            End Property
            ''' <summary>
            ''' States that no correlation exists. PoorCorrelation in Questions covers a weak
            ''' coefficient and still lets the user choose to save.
            ''' </summary>
            Public Shared ReadOnly Property NoCorrelationExists() As String
                Get
                    Return "No correlation between the data points exist."
                End Get
            End Property
        End Class

        Partial Class Questions
            Public Shared ReadOnly Property NotEnoughPoints() As String
                Get
                    ' {0} receives the count of matching data points. For example, 4 gives "You
                    ' only have 4 matching data points. ..." The text ends in a question, so the
                    ' dialog must allow a yes/no answer.
                    Return "You only have {0} matching data points. This is not enough data to ensure proper correlation. Are you sure you want to save?"
                End Get
            End Property
            Public Shared ReadOnly Property PoorCorrelation() As String
                Get
                    ' {0} shows the coefficient exactly as the argument formats, so rounding is up
                    ' to the caller. For example, a string "0.35" gives "...with a coefficient of
                    ' 0.35. Are you sure...".
                    Return "The data is not well correlated with a coefficient of {0}. Are you sure you want to save this correlation?"
                End Get
            End Property
        End Class

        Partial Class ErrorMessage
            ''' <summary>
            ''' Data sets and correlations each need a name, so there are two naming texts, one for
            ''' each kind of record.
            ''' </summary>
            Public Shared ReadOnly Property NoDataPointsName() As String
                Get
                    Return "A name must be given to this data set."
                End Get
            End Property
            Public Shared ReadOnly Property NoCorrelationName() As String
                Get
                    Return "This correlation must be given a name."
                End Get
            End Property
            ''' <summary>
            ''' By this text, a metric counts only when it has data points, so choosing a metric
            ''' with none is the same error as choosing none.
            ''' </summary>
            Public Shared ReadOnly Property NoSelectedMetricID() As String
                Get
                    Return "A valid WIC metric, which contains data points, must be selected for the correlation."
                End Get
            End Property
            ''' <summary>
            ''' The external-factor side of the correlation. It and NoSelectedMetricID are checked
            ''' as two separate selections.
            ''' </summary>
            Public Shared ReadOnly Property NoSelectedExternalFactorID() As String
                Get
                    Return "A valid external factor must be selected for the correlation."
                End Get
            End Property
        End Class
    End Class

    Partial Class InitialObligation
        Partial Class Message
            ''' <summary>
            ''' Speaks of percentages in the plural, so it reports the save of the whole set at
            ''' once.
            ''' </summary>
            Public Shared ReadOnly Property SavedSuccessfully() As String
                Get
                    Return "Initial obligation percentages saved successfully."
                End Get
            End Property
        End Class
    End Class

    Partial Class Healthometer
        Partial Class ErrorMessages
            Public Shared ReadOnly Property NoScaleInstalled() As String
                Get
                    ' Two vbCrLf in a row leave a blank line between the failure and the
                    ' instruction.
                    Return "Healthometer could not be initialized." + vbCrLf + vbCrLf +
                         "Please make sure that the Healthometer software is correctly installed on your machine."
                End Get
            End Property
            Public Shared ReadOnly Property ScaleOffNoReading() As String
                Get
                    ' As in NoScaleInstalled, the double vbCrLf puts the last sentence on its own
                    ' line after a blank line.
                    Return "Healthometer reading cannot be detected.Please make sure that the USB cable is connected to your machine and drivers are properly installed." + vbCrLf + vbCrLf +
                         "Make sure to weigh something."
                End Get
            End Property
            ''' <summary>
            ''' This and the texts after it are single lines with no vbCrLf, unlike NoScaleInstalled
            ''' and ScaleOffNoReading.
            ''' </summary>
            Public Shared ReadOnly Property Overload() As String
                Get
                    Return "Error reading values due to overload."
                End Get
            End Property

            ''' <summary>
            ''' The property name refers to zero counts, while the text speaks of readings.
            ''' </summary>
            Public Shared ReadOnly Property ZeroCountsTooLow() As String
                Get
                    Return "Reading are too low."
                End Get
            End Property
            Public Shared ReadOnly Property LowBattery() As String
                Get
                    Return "Battery is too low.Please recharge and try again."
                End Get
            End Property
            ''' <summary>
            ''' For a weight below zero. HeightTooLow is the matching height text.
            ''' </summary>
            Public Shared ReadOnly Property MinusWeightUnderZero() As String
                Get
                    Return "Weight is too low.Values cannot be read."
                End Get
            End Property
            Public Shared ReadOnly Property HeightTooLow() As String
                Get
                    Return "Height is too low to read."
                End Get
            End Property

        End Class
    End Class

    Partial Class DocumentAssessment
        Partial Class ValidationErrorMessages
        End Class
        Partial Class InformationalMessages
            Public Shared ReadOnly Property BloodworkDue() As String
                Get
                    ' A short label with no closing punctuation, unlike the sentence-style
                    ' messages elsewhere in this table.
                    Return "Bloodwork Due"
                End Get
            End Property
            Public Shared ReadOnly Property IncomeDue() As String
                Get
                    ' A short label like BloodworkDue, without closing punctuation.
                    Return "Income Proof"
                End Get
            End Property
        End Class
    End Class

    Partial Class ReferenceTable
        Public Shared ReadOnly Property SaveSuccessful() As String
            Get
                ' {0} receives the name of whatever set of records was saved, for example "The
                ' records for Counties were saved successfully."
                Return "The records for {0} were saved successfully."
            End Get
        End Property
    End Class

    Partial Class FoodInstrumentReconciliationException

        Partial Class InformationalMessages

            ''' <summary>
            ''' Three update texts, one for each field named: serial number, vendor ID and food
            ''' instrument type ID.
            ''' </summary>
            Public Shared ReadOnly Property SerialNumberUpdateSuccess() As String
                Get
                    Return "Serial Number was updated successfully."
                End Get
            End Property

            Public Shared ReadOnly Property VendorIDUpdateSuccess() As String
                Get
                    Return "Vendor ID was updated successfully."
                End Get
            End Property

            Public Shared ReadOnly Property FItypeIDUpdateSuccess() As String
                Get
                    Return "Food Instrument Type ID was updated successfully."
                End Get
            End Property

            ''' <summary>
            ''' Shares its name and text with DocumentAssessment.InformationalMessages.IncomeDue.
            ''' They are separate properties, so changing one leaves the other as it is.
            ''' </summary>
            Public Shared ReadOnly Property IncomeDue() As String
                Get
                    ' A short label with no closing punctuation. The other members of this class
                    ' are full sentences.
                    Return "Income Proof"
                End Get
            End Property

            ''' <summary>
            ''' Reports a dismissal, not an update. It is the one text here that does not refer to a
            ''' single field.
            ''' </summary>
            Public Shared ReadOnly Property ExceptionDismissed() As String
                Get
                    Return "Food Instrument reconciliation exception dismissed successfully."
                End Get
            End Property

        End Class
    End Class

    Partial Class ClinicSearch
        Partial Class ValidationErrorMessages
            Public Shared ReadOnly Property InValidMiles() As String
                Get
                    ' The text points the user to a list, so it fits only a control offering fixed
                    ' choices.
                    Return "Please select a valid number from the list."
                End Get
            End Property
        End Class
        Partial Class InformationalMessages
        End Class
    End Class


    Partial Class SF425

        Partial Class ValidationErrorMessages

            ''' <summary>
            ''' The SF425 checks are three selections, each worded "Please select": report type,
            ''' reporting period end date and fund.
            ''' </summary>
            Public Shared ReadOnly Property SelectedReportType() As String
                Get
                    Return "Please select a report type."
                End Get
            End Property

            Public Shared ReadOnly Property SelectedRPEndDate() As String
                Get
                    Return "Please select a reporting period end date."
                End Get
            End Property

            Public Shared ReadOnly Property SelectedFund() As String
                Get
                    Return "Please select a fund."
                End Get
            End Property

        End Class

        Partial Class InformationalMessages

        End Class
    End Class

    Partial Class CheckImage


        Partial Class InformationalMessages

            ''' <summary>
            ''' Tied to the selected food instrument. It has no placeholder, so the instrument is
            ''' not named.
            ''' </summary>
            Public Shared ReadOnly Property ImagenotAvailable() As String
                Get
                    Return "Check Image is not available for the selected food instrument"
                End Get
            End Property

        End Class
    End Class

    Partial Class DataSync
        Partial Class InformationalMessages
            Public Shared ReadOnly Property HubMachineInvalidConfiguration() As String
                Get
                    ' A single long line with no vbCrLf, so wrapping is left to whatever displays
                    ' it.
                    Return "This machine has been configured to act as an Offline Server Hub, however, the configuration data is no longer valid. To configure this machine as an Offline Server Hub please enter the information below."
                End Get
            End Property

            Public Shared ReadOnly Property HubMachineNotConfigured() As String
                Get
                    ' A single line with no vbCrLf, like HubMachineInvalidConfiguration.
                    Return "This machine has not been configured to act as an Offline Server Hub.  To configure this machine as an Offline Server Hub please enter the information below."
                End Get
            End Property

        End Class
    End Class

    Partial Class IndividualDuplicateLink
        ''' <summary>
        ''' For an individual with no duplicates. The link and unlink texts follow.
        ''' </summary>
        Public Shared ReadOnly Property IndividualHasNoDuplicates As String
            Get
                Return "Selected individual has no duplicates in the system."
            End Get
        End Property
        ''' <summary>
        ''' A question, shown with UnlinkConfirmationTitle as its caption. A no leaves the link in
        ''' place.
        ''' </summary>
        Public Shared ReadOnly Property UnlinkConfirmationMessage As String
            Get
                Return "Are you sure you want to unlink this record?"
            End Get
        End Property
        Public Shared ReadOnly Property UnlinkConfirmationTitle As String
            Get
                ' A caption-length text, separate from UnlinkConfirmationMessage so each can
                ' change without the other.
                Return "Unlink Confirmation"
            End Get
        End Property
        ''' <summary>
        ''' The link counterpart. Link speaks of "these records" and unlink of "this record", so the
        ''' wording assumes several records for a link and one for an unlink.
        ''' </summary>
        Public Shared ReadOnly Property LinkConfirmationMessage As String
            Get
                Return "Are you sure you want to link these records?"
            End Get
        End Property
        Public Shared ReadOnly Property LinkConfirmationTitle As String
            Get
                ' A caption-length text, separate from LinkConfirmationMessage.
                Return "Link Confirmation"
            End Get
        End Property
        ''' <summary>
        ''' For example, String.Format(DuplicateIndividualExistedAsPrimary, "Record 12") gives
        ''' "Record 12 is already linked as primary individual."
        ''' </summary>
        Public Shared ReadOnly Property DuplicateIndividualExistedAsPrimary As String
            Get
                ' {0} receives the text that identifies the individual; the rest of the sentence
                ' is fixed.
                Return "{0} is already linked as primary individual."
            End Get
        End Property
        Public Shared ReadOnly Property PrimaryIndividualExistedAsDuplicate As String
            Get
                ' {0} works as in DuplicateIndividualExistedAsPrimary; only the role word differs.
                Return "{0} is already linked as duplicate individual."
            End Get
        End Property
        ''' <summary>
        ''' A caption-length title like the two confirmation titles, suited to the dialog that
        ''' reports a refused link.
        ''' </summary>
        Public Shared ReadOnly Property InvalidLinkTitle As String
            Get
                ' A caption-length text with no closing punctuation.
                Return "Invalid Link"
            End Get
        End Property
        ''' <summary>
        ''' The success text for a link. It names no individual.
        ''' </summary>
        Public Shared ReadOnly Property SuccessfullLinkMessage As String
            Get
                Return "Successfully linked selected participant combination."
            End Get
        End Property
    End Class

    Partial Class UnhandledExceptions
        ''' <summary>
        ''' Every text in this class starts with the data service's name. This one and
        ''' DatabaseNotAvailable differ in where the failure lies: in the service itself or in its
        ''' database.
        ''' </summary>
        Public Shared ReadOnly Property DataServiceNotAvailable As String
            Get
                Return "Tormevo Data Service is not available at this moment."
            End Get
        End Property
        Public Shared ReadOnly Property DatabaseNotAvailable As String
            Get
                Return "Tormevo Data Service is not able to access the database at this moment."
            End Get
        End Property
        Public Shared ReadOnly Property DataServiceCredentialInvalid As String
            Get
                ' The text names restarting the application as the remedy, so it fits only
                ' failures that a restart can clear.
                Return "Tormevo Data Service Client credential invalid. Please exit then restart the application to try again"
            End Get
        End Property
        ''' <summary>
        ''' Offers no remedy, unlike DataServiceCredentialInvalid.
        ''' </summary>
        Public Shared ReadOnly Property DataServiceCommunicationFaulted As String
            Get
                Return "Tormevo Data Service Communication is faulted"
            End Get
        End Property
        ''' <summary>
        ''' Points the user to details, so it fits a display that can show more than the message
        ''' itself.
        ''' </summary>
        Public Shared ReadOnly Property DataServiceException As String
            Get
                Return "Tormevo Data Service Error, See details for information"
            End Get
        End Property
    End Class

    Partial Class VendorFolder

        Partial Class DataElements
            Public Shared ReadOnly Property Title As String
                Get
                    ' A plain heading with no closing punctuation.
                    Return "Vendor Folder"
                End Get
            End Property
        End Class

        Partial Class Questions
            Public Shared ReadOnly Property ContactTerminatedVendor As String
                Get
                    ' The inner quotes are single quotes, which a VB string literal takes as they
                    ' are. A double quote inside the literal would have to be written twice, as
                    ' "".
                    Return "Do you wish to send a notification even though the terminated vendor has been flagged as 'Do Not Contact'?"
                End Get
            End Property
        End Class
    End Class

    Partial Class BatchFileProcessConfig
        ''' <summary>
        ''' Every text in this class except PortRequired is a fixed "is a required field." sentence
        ''' with no placeholder.
        ''' </summary>
        Public Shared ReadOnly Property FTPHostURLRequired As String
            Get
                Return "FTP Host URL is a required field."
            End Get
        End Property

        Public Shared ReadOnly Property PortRequired As String
            Get
                ' Despite the name, this is a range message with two format arguments: {0} is the
                ' lower bound and {1} the upper. The text fixes no range of its own. For example,
                ' arguments 1 and 100 give "Port must be between 1 and 100." With only one
                ' argument, String.Format throws FormatException.
                Return "Port must be between {0} and {1}."
            End Get
        End Property

        Public Shared ReadOnly Property UserIDRequired As String
            Get
                Return "User ID is a required field."
            End Get
        End Property

        ''' <summary>
        ''' A required-field text only. It says nothing of the password's content.
        ''' </summary>
        Public Shared ReadOnly Property PasswordRequired As String
            Get
                Return "Password is a required field."
            End Get
        End Property

        ''' <summary>
        ''' Incoming and outgoing directories are separate checks, each with its own text.
        ''' </summary>
        Public Shared ReadOnly Property IncomingDirectoryRequired As String
            Get
                Return "Incoming FTP Directory is a required field."
            End Get
        End Property

        Public Shared ReadOnly Property OutgoingDirectoryRequired As String
            Get
                Return "Outgoing FTP Directory is a required field."
            End Get
        End Property
    End Class

    Partial Class SearchException
        'Out of Memory Error
        Public Shared ReadOnly Property SearchOutOfMemory As String
            Get
                ' Like SearchTimeout, this tells the user to narrow the criteria.
                ' SearchLostConnection asks only for a retry.
                Return "There is insufficient memory to complete the search.  Please refine your search criteria and try again."
            End Get
        End Property

        'Timeout Error
        Public Shared ReadOnly Property SearchTimeout As String
            Get
                ' Like SearchOutOfMemory, this asks for narrower criteria.
                Return "The system timed out during the search.  Please refine your search criteria and try again."
            End Get
        End Property

        'Connectivity Error
        Public Shared ReadOnly Property SearchLostConnection As String
            Get
                ' Asks for a retry only, with no change to the criteria.
                Return "The connection was lost during the search.  Please try again."
            End Get
        End Property

        'Count is Too High
        Public Shared ReadOnly Property SearchHasTooManyRecords() As String
            Get
                ' Takes two format arguments. {0} fills the "more than" count and {1} fills the
                ' count displayed. Fewer than two arguments makes String.Format throw
                ' FormatException. For example, String.Format(SearchHasTooManyRecords, 500, 500)
                ' gives "The search returned more than 500 record(s).  The first 500 record(s)
                ' will be displayed."
                Return "The search returned more than {0} record(s).  The first {1} record(s) will be displayed."
            End Get
        End Property

        'Missing Web Method Exception
        Public Shared ReadOnly Property CommunicationWebMethodMissing As String
            Get
                ' This and every other Communication text in this class end by pointing to the
                ' Help Desk if the problem persists.
                Return "The web service is not accessible.  If the problem persists, please contact the Help Desk."
            End Get
        End Property

        'Web Method Not Supported Exception
        Public Shared ReadOnly Property CommunicationWebMethodNotSupported() As String
            Get
                ' {0} receives the web method name. With no argument, String.Format throws
                ' FormatException.
                Return "Web method {0} is not supported by the web service.  If the problem persists, please contact the Help Desk."
            End Get
        End Property

        'General Communication Error
        Public Shared ReadOnly Property CommunicationError As String
            Get
                ' The general communication failure. CommunicationTimeout and
                ' CommunicationLostConnection below narrow it down to two specific causes.
                Return "A communication error occurred during a query execution.  If the problem persists, please contact the Help Desk."
            End Get
        End Property

        'Communication Timeout
        Public Shared ReadOnly Property CommunicationTimeout As String
            Get
                ' Speaks of a query execution, while SearchTimeout speaks of a search.
                Return "A timeout error occurred during a query execution.  If the problem persists, please contact the Help Desk."
            End Get
        End Property

        'Communication Lost Connection
        Public Shared ReadOnly Property CommunicationLostConnection As String
            Get
                ' The query-execution counterpart of SearchLostConnection. It points to the Help
                ' Desk instead of only asking for a retry.
                Return "Connectivity was lost during a query execution.  If the problem persists, please contact the Help Desk."
            End Get
        End Property

    End Class

    Partial Class VendorToVendorRiskAnalysisPopup
        Public Shared ReadOnly Property RiskCodeFormat As String
            Get
                ' {0} is appended after "TIP " with a single space. For example, 7 gives "TIP 7".
                Return "TIP {0}"
            End Get
        End Property

        Public Shared ReadOnly Property StartDateName As String
            Get
                ' The label form carries the trailing colon, so a view using it should not add
                ' another. StartDateToolTip is the same words without it.
                Return "Start Date:"
            End Get
        End Property

        ''' <summary>
        ''' The tooltip form, without the colon of StartDateName.
        ''' </summary>
        Public Shared ReadOnly Property StartDateToolTip As String
            Get
                Return "Start Date"
            End Get
        End Property

        Public Shared ReadOnly Property EndDateName As String
            Get
                ' Has the trailing colon, like StartDateName. EndDateToolTip is the same words
                ' without it.
                Return "End Date:"
            End Get
        End Property

        ''' <summary>
        ''' The tooltip form of EndDateName, without the colon.
        ''' </summary>
        Public Shared ReadOnly Property EndDateToolTip As String
            Get
                Return "End Date"
            End Get
        End Property

        ''' <summary>
        ''' HighRiskToolTip and UnderInvestigationToolTip both describe the vendor's state during
        ''' the analysis, each marking a different status.
        ''' </summary>
        Public Shared ReadOnly Property HighRiskToolTip As String
            Get
                Return "The vendor was high risk during the analysis."
            End Get
        End Property

        Public Shared ReadOnly Property UnderInvestigationToolTip As String
            Get
                Return "The vendor was under investigation during the analysis."
            End Get
        End Property

        Public Shared ReadOnly Property DataGridPopupName As String
            Get
                ' DataGridPopupName and DataGridNonPopupName are two headings for the same grid.
                ' Editing one leaves the other unchanged.
                Return "Details"
            End Get
        End Property

        ''' <summary>
        ''' The other heading for the grid. DataGridPopupName is used in its place where the grid
        ''' sits in a popup, per the names.
        ''' </summary>
        Public Shared ReadOnly Property DataGridNonPopupName As String
            Get
                Return "High Risk Details"
            End Get
        End Property

        ''' <summary>
        ''' The column texts come in name and tooltip pairs: TIP indicator, calculation name and
        ''' calculation result.
        ''' </summary>
        Public Shared ReadOnly Property TipCodeColumnName As String
            Get
                Return "TIP Indicator"
            End Get
        End Property

        Public Shared ReadOnly Property TipCodeColumnToolTip As String
            Get
                Return "The TIP indicator processed during the analysis."
            End Get
        End Property

        Public Shared ReadOnly Property TipNameColumnName As String
            Get
                Return "Calculation Name"
            End Get
        End Property

        Public Shared ReadOnly Property TipNameColumnToolTip As String
            Get
                Return "The name of the calculation processed during the analysis."
            End Get
        End Property

        Public Shared ReadOnly Property ResultColumnName As String
            Get
                Return "Calculation Result"
            End Get
        End Property

        Public Shared ReadOnly Property ResultColumnToolTip As String
            Get
                Return "The result processed during the analysis."
            End Get
        End Property

        ''' <summary>
        ''' The same text as ComplianceBuyAddItemsPopup.CancelButtonLabel, but a separate property
        ''' in a different class.
        ''' </summary>
        Public Shared ReadOnly Property CancelButtonContent As String
            Get
                Return "Cancel"
            End Get
        End Property
    End Class
    Partial Class ComplianceBuyAddItemsPopup

        Public Shared ReadOnly Property FITitle As String
            Get
                ' FI and EBT texts in this class come in pairs. A wording change for one mode
                ' usually needs the matching change in its partner.
                Return "Add Paper FIs"
            End Get
        End Property

        ''' <summary>
        ''' The EBT partner of FITitle.
        ''' </summary>
        Public Shared ReadOnly Property EBTTitle As String
            Get
                Return "Add EBT Purchases"
            End Get
        End Property

        Public Shared ReadOnly Property SearchTitle As String
            Get
                Return "Search Criteria"
            End Get
        End Property

        Public Shared ReadOnly Property FictionalParticipantLabel As String
            Get
                ' The same words as FictionalParticipantColumnLabel, but a separate property, so
                ' the field label and the column header can differ.
                Return "Fictional Participant"
            End Get
        End Property

        ''' <summary>
        ''' The FI tooltip speaks of food instruments. FictionalParticipantEBTToolTip speaks of food
        ''' items.
        ''' </summary>
        Public Shared ReadOnly Property FictionalParticipantFIToolTip As String
            Get
                Return "Select a fictional participant that has redeemed food instruments at the store under investigation."
            End Get
        End Property

        Public Shared ReadOnly Property FictionalParticipantEBTToolTip As String
            Get
                Return "Select a fictional participant that has redeemed food items at the store under investigation."
            End Get
        End Property

        Public Shared ReadOnly Property RedeemedDateLabel As String
            Get
                ' The same words as RedeemedDateColumnLabel, kept apart so the search label and
                ' the grid header can change separately.
                Return "Redeemed Date"
            End Get
        End Property

        Public Shared ReadOnly Property RedeemedDateFIToolTip As String
            Get
                Return "The date range used to search for food instruments redeemed by a fictional participant. "
            End Get
        End Property

        Public Shared ReadOnly Property RedeemedDateEBTToolTip As String
            Get
                Return "The date range used to search for EBT transactions redeemed by a fictional participant. "
            End Get
        End Property

        ''' <summary>
        ''' The same words as VendorToVendorRiskAnalysisPopup.StartDateToolTip, but a separate
        ''' property, so each popup's wording can change on its own.
        ''' </summary>
        Public Shared ReadOnly Property RedeemedStartDateLabel As String
            Get
                Return "Start Date"
            End Get
        End Property

        Public Shared ReadOnly Property RedeemedStartDateFIToolTip As String
            Get
                Return "The start date used to search for food instruments redeemed by a fictional participant. "
            End Get
        End Property

        Public Shared ReadOnly Property RedeemedStartDateEBTToolTip As String
            Get
                Return "The start date used to search for EBT transactions redeemed by a fictional participant."
            End Get
        End Property

        ''' <summary>
        ''' The end-date label, paired with RedeemedStartDateLabel for the two ends of the redeemed
        ''' date range.
        ''' </summary>
        Public Shared ReadOnly Property RedeemedEndDateLabel As String
            Get
                Return "End Date"
            End Get
        End Property

        Public Shared ReadOnly Property RedeemedEndDateFIToolTip As String
            Get
                Return "The end date used to search for food instruments redeemed by a fictional participant. "
            End Get
        End Property

        Public Shared ReadOnly Property RedeemedEndDateEBTToolTip As String
            Get
                Return "The end date used to search for EBT transactions redeemed by a fictional participant."
            End Get
        End Property

        ''' <summary>
        ''' One button label serves both modes, while the tooltips below come in FI and EBT forms.
        ''' </summary>
        Public Shared ReadOnly Property SearchButtonLabel() As String
            Get
                Return "Search"
            End Get
        End Property

        Public Shared ReadOnly Property SearchButtonFIToolTip() As String
            Get
                Return "Execute the search for food instruments redeemed by the fictional participant."
            End Get
        End Property

        Public Shared ReadOnly Property SearchButtonEBTToolTip() As String
            Get
                Return "Execute the search for food items redeemed by the fictional participant."
            End Get
        End Property

        ''' <summary>
        ''' One label serves both modes. The two tooltips that follow happen to share one text.
        ''' </summary>
        Public Shared ReadOnly Property ClearButtonLabel() As String
            Get
                Return "Clear Fields"
            End Get
        End Property

        Public Shared ReadOnly Property ClearButtonFIToolTip() As String
            Get
                Return "Clear the search criteria."
            End Get
        End Property

        Public Shared ReadOnly Property ClearButtonEBTToolTip() As String
            Get
                ' The same text as ClearButtonFIToolTip. Separate properties let the wording for
                ' each mode change on its own.
                Return "Clear the search criteria."
            End Get
        End Property

        ''' <summary>
        ''' FI and EBT each have their own grid label and tooltip.
        ''' </summary>
        Public Shared ReadOnly Property FIGridLabel() As String
            Get
                Return "Food Instruments"
            End Get
        End Property

        Public Shared ReadOnly Property FIGridToolTip() As String
            Get
                Return "List of food instruments that are available to record on the compliance buy."
            End Get
        End Property

        Public Shared ReadOnly Property EBTGridLabel() As String
            Get
                Return "EBT Transactions"
            End Get
        End Property

        Public Shared ReadOnly Property EBTGridToolTip() As String
            Get
                Return "List of EBT transactions that are available to record on the compliance buy."
            End Get
        End Property

        Public Shared ReadOnly Property IsSelectedFIColumnToolTip() As String
            Get
                ' The column header text talks of adding all rows. The per-row text,
                ' IsSelectedFIToolTip, talks of adding one.
                Return "Selecting this checkbox will add all the redeemed food instruments to the compliance buy."
            End Get
        End Property

        Public Shared ReadOnly Property IsSelectedEBTColumnToolTip() As String
            Get
                ' The EBT counterpart of IsSelectedFIColumnToolTip; header means all rows,
                ' IsSelectedEBTToolTip means one.
                Return "Selecting this checkbox will add all the EBT Transactions to the compliance buy."
            End Get
        End Property

        ''' <summary>
        ''' The per-row text. It adds one food instrument, where the column header adds all of them.
        ''' </summary>
        Public Shared ReadOnly Property IsSelectedFIToolTip() As String
            Get
                Return "Selecting this checkbox will add the redeemed food instrument to the compliance buy."
            End Get
        End Property

        ''' <summary>
        ''' The per-row EBT text, adding a single transaction.
        ''' </summary>
        Public Shared ReadOnly Property IsSelectedEBTToolTip() As String
            Get
                Return "Selecting this checkbox will add the EBT Transaction to the compliance buy."
            End Get
        End Property

        Public Shared ReadOnly Property FictionalParticipantColumnLabel() As String
            Get
                Return "Fictional Participant"
            End Get
        End Property

        ''' <summary>
        ''' A single tooltip for both modes, since "the item" covers a food instrument and an EBT
        ''' transaction alike.
        ''' </summary>
        Public Shared ReadOnly Property FictionalParticipantColumnToolTip() As String
            Get
                Return "The name of the fictional participant that redeemed the item."
            End Get
        End Property

        Public Shared ReadOnly Property RedeemedDateColumnLabel() As String
            Get
                Return "Redeemed Date"
            End Get
        End Property

        ''' <summary>
        ''' The FI form. RedeemedDateColumnEBTToolTip speaks of the items in a transaction instead.
        ''' </summary>
        Public Shared ReadOnly Property RedeemedDateColumnFIToolTip() As String
            Get
                Return "The date the food instrument was redeemed."
            End Get
        End Property

        Public Shared ReadOnly Property RedeemedDateColumnEBTToolTip() As String
            Get
                Return "The date the items in the EBT transaction were redeemed. "
            End Get
        End Property

        Public Shared ReadOnly Property RedeemedAmountColumnLabel() As String
            Get
                Return "Redeemed Amount"
            End Get
        End Property

        ''' <summary>
        ''' The FI and EBT amount tooltips share one text. Only the property names differ.
        ''' </summary>
        Public Shared ReadOnly Property RedeemedAmountColumnFIToolTip() As String
            Get
                Return "The amount the banking provider paid the vendor."
            End Get
        End Property

        Public Shared ReadOnly Property RedeemedAmountColumnEBTToolTip() As String
            Get
                ' The same text as RedeemedAmountColumnFIToolTip, kept as its own property so each
                ' mode can be reworded alone.
                Return "The amount the banking provider paid the vendor."
            End Get
        End Property

        ''' <summary>
        ''' Serial number and printed-by are food-instrument columns with no EBT version in this
        ''' class.
        ''' </summary>
        Public Shared ReadOnly Property SerialNumberColumnLabel() As String
            Get
                Return "Serial #"
            End Get
        End Property

        Public Shared ReadOnly Property SerialNumberColumnToolTip() As String
            Get
                Return "The serial number of the food instrument."
            End Get
        End Property

        Public Shared ReadOnly Property PrintedByColumnLabel() As String
            Get
                Return "Printed By"
            End Get
        End Property

        ''' <summary>
        ''' The name shown in this column is of the user who printed the food instrument.
        ''' </summary>
        Public Shared ReadOnly Property PrintedByColumnToolTip() As String
            Get
                Return "The name of the user who printed the compliance buy food instrument."
            End Get
        End Property

        ''' <summary>
        ''' One label for both modes. The FI and EBT tooltips name what gets saved.
        ''' </summary>
        Public Shared ReadOnly Property SaveButtonLabel() As String
            Get
                Return "Save"
            End Get
        End Property

        Public Shared ReadOnly Property SaveButtonFIToolTip() As String
            Get
                Return "Saves the selected food instruments and displays the food instruments on the Compliance Buy screen."
            End Get
        End Property

        Public Shared ReadOnly Property SaveButtonEBTToolTip() As String
            Get
                Return "Saves the selected EBT transactions and displays the transactions on the Compliance Buy screen."
            End Get
        End Property

        ''' <summary>
        ''' One label for both modes. The tooltips below describe discarding unsaved changes.
        ''' </summary>
        Public Shared ReadOnly Property CancelButtonLabel() As String
            Get
                Return "Cancel"
            End Get
        End Property

        Public Shared ReadOnly Property CancelButtonFIToolTip() As String
            Get
                Return "Discards any changes that have not been saved and closes the screen."
            End Get
        End Property

        Public Shared ReadOnly Property CancelButtonEBTToolTip() As String
            Get
                ' The same text as CancelButtonFIToolTip; the two can be changed independently.
                Return "Discards any changes that have not been saved and closes the screen."
            End Get
        End Property

        ''' <summary>
        ''' The only required-field text in this class. The two texts after it check the order of
        ''' the dates.
        ''' </summary>
        Public Shared ReadOnly Property FictionalParticipantRequired As String
            Get
                Return "Fictional Participant is a required field."
            End Get
        End Property

        Public Shared ReadOnly Property RedeemedStartDateBeforeRedeemedEndDate As String
            Get
                ' Inclusive, like RedeemedEndDateAfterRedeemedStartDate. Keeping both inclusive
                ' means either message is true for the same pair of dates.
                Return "Start Date must be less than or equal to End Date."
            End Get
        End Property

        Public Shared ReadOnly Property RedeemedEndDateAfterRedeemedStartDate As String
            Get
                ' The mirror of RedeemedStartDateBeforeRedeemedEndDate. Equal dates satisfy both.
                Return "End Date must be greater than or equal to Start Date."
            End Get
        End Property

    End Class

End Class
