' Supplies fixed user-facing text for participant, participant-transfer, pregnancy,
' pregnancy-outcome and price-survey screens as Shared ReadOnly properties grouped in nested
' classes. A caller reaches a string by its full path, such as
' StringTable.Participant.ValidationErrorMessages.LastName.Required. No member holds state or
' takes input; each getter just returns one literal, so lookups need no setup and can happen in
' any order. Strings containing {0}, {1} or {2} are composite format templates: the text fixes the
' meaning and order of each argument, and the caller's formatting call must supply them in that
' order. The same leaf class or property name is reused under different parents, so the enclosing
' path, not the leaf name, decides which text comes back.
Partial Public Class StringTable

#Region "Participant"
    Partial Public Class Participant
        Partial Public Class ValidationErrorMessages
            Partial Public Class ConsentDate

                ''' <summary>
                ''' The wording asks for a date strictly less than today, so a check that matches it
                ''' rejects a consent date equal to today as well as any future date.
                ''' </summary>
                Public Shared ReadOnly Property NotValidWithTodayDate() As String
                    Get
                        Return "Please enter Consent Date less than today's date."
                    End Get
                End Property

            End Class
            ''' <summary>
            ''' Holds only a required-field message. Code that checks this field should use it
            ''' rather than a generic required-field text, so the field name appears in the message.
            ''' </summary>
            Public Class ConsentingEntity

                Public Shared ReadOnly Property Required() As String
                    Get
                        Return "Consenting Entity is a required field."
                    End Get
                End Property

            End Class

            ''' <summary>
            ''' The messages here describe a two-sided window for the entry date. The lower bound is
            ''' the date of birth, inclusive; the upper bound is today, exclusive. A child may enter
            ''' foster care on the day of birth, but not on the current day.
            ''' </summary>
            Public Class FosterCareEntryDate

                Public Shared ReadOnly Property Required() As String
                    Get
                        Return "Foster care date is a required field."
                    End Get
                End Property

                ''' <summary>
                ''' Phrased as "equal to or greater than", so an entry date equal to the date of
                ''' birth satisfies this message's rule.
                ''' </summary>
                Public Shared ReadOnly Property NotValidWithBirthDate() As String
                    Get
                        Return "Please enter a Foster Care Entry Date equal to or greater than Date of Birth."
                    End Get
                End Property

                ''' <summary>
                ''' Uses "less than today's date", the same strict bound as the consent date
                ''' message, so today itself is outside the allowed range.
                ''' </summary>
                Public Shared ReadOnly Property NotValidWithTodayDate() As String
                    Get
                        Return "Please enter a Foster care Entry Date less than today's date."
                    End Get
                End Property

            End Class

            ''' <summary>
            ''' Required and Invalid cover two distinct failures: no proof selected, and a proof
            ''' selected that the text limits to temporary certification.
            ''' </summary>
            Public Class ProofOfIdentification
                Public Shared ReadOnly Property Required() As String
                    Get
                        Return "Proof of Identification is a required field."
                    End Get
                End Property

                ''' <summary>
                ''' The text does not say which proof was refused. The surrounding screen must make
                ''' the rejected selection clear to the user.
                ''' </summary>
                Public Shared ReadOnly Property Invalid() As String
                    Get
                        Return "The selected Proof of Identification is only allowed for the temporary certification."
                    End Get
                End Property
            End Class

            ''' <summary>
            ''' The text does not name the field, so it only reads clearly when it is shown beside
            ''' the foster-care proof control.
            ''' </summary>
            Public Class ProofOfFosterCareEntry
                Public Shared ReadOnly Property Required() As String
                    Get
                        Return "Please select a proof."
                    End Get
                End Property
            End Class

            ''' <summary>
            ''' Required-selection message for the exception reason. Like the proof message above,
            ''' it relies on placement next to its control for context.
            ''' </summary>
            Public Class PhysicalPresenceExReason
                Public Shared ReadOnly Property Required() As String
                    Get
                        Return "Please Select an Exception Reason."
                    End Get
                End Property
            End Class
            ''' <summary>
            ''' This class sits under ValidationErrorMessages. It is a separate type from the
            ''' tooltip class Participant.LastName further down, and the two are told apart only by
            ''' their enclosing path.
            ''' </summary>
            Public Class LastName
                Public Shared ReadOnly Property Required() As String
                    Get
                        Return "Last Name is a required field."
                    End Get
                End Property

                ''' <summary>
                ''' The wording promises alphabetic characters only. If the format check is changed
                ''' to allow other characters, this text needs to change with it.
                ''' </summary>
                Public Shared ReadOnly Property InvalidFormat() As String
                    Get
                        Return "Please enter a Last Name with alphabetic characters only."
                    End Get
                End Property

                ''' <summary>
                ''' The text counts the 40-character limit without special characters. By that
                ''' wording, a 42-character entry containing 3 special characters counts as 39 and
                ''' fits. Changing the limit means editing this literal, because it has no
                ''' placeholder.
                ''' </summary>
                Public Shared ReadOnly Property ExceedsMaxLength() As String
                    Get
                        Return "Last Name cannot be great than 40 characters, excluding special characters."
                    End Get
                End Property

            End Class

            ''' <summary>
            ''' The class is named Category, while its only property is named WicCategory and
            ''' carries the category required-field text.
            ''' </summary>
            Public Class Category
                Public Shared ReadOnly Property WicCategory() As String
                    Get
                        Return "WIC Category is a required field."
                    End Get
                End Property

            End Class

            ''' <summary>
            ''' A separate class from Category above. References to WomanExists must use the class
            ''' name exactly as it stands here.
            ''' </summary>
            Public Class WicCategroy
                Public Shared ReadOnly Property WomanExists() As String
                    Get
                        ' The message asks for a valid date of birth, so it is worded for the case
                        ' where the entered birth date is what places a second member in the woman
                        ' category.
                        Return "Only one Woman participant is allowed per family. Please enter a valid Date of Birth."
                    End Get
                End Property
            End Class

            Public Class DateOfBirth

                Public Shared ReadOnly Property Required() As String
                    Get
                        Return "Date of Birth is a required field."
                    End Get
                End Property


                Public Shared ReadOnly Property NotValidWithTodayDate() As String
                    Get
                        Return "Please enter Date of Birth less than today's date."
                    End Get
                End Property

                ''' <summary>
                ''' A template with two age bounds in {0} and {1}, worded as a caution ("outside
                ''' normal range"). Formatting it with 10 and 20 yields "...(Age is outside normal
                ''' range of 10 and 20)." The closing parenthesis and period come from the literal.
                ''' </summary>
                Public Shared ReadOnly Property WomanInvalidDOB_Implausable() As String
                    Get
                        Return "Please enter valid Date of Birth for Woman (Age is outside normal range of {0} and {1})."
                    End Get
                End Property

                ''' <summary>
                ''' The hard-limit sibling of the message above ("must be between"). It takes the
                ''' same two bound arguments in the same order.
                ''' </summary>
                Public Shared ReadOnly Property WomanInvalidDOB_impossible() As String
                    Get
                        Return "Please enter valid Date of Birth for Woman (Age must be between {0} and {1})."
                    End Get
                End Property

                ''' <summary>
                ''' The five-year limit is written into the text and has no placeholder. A change to
                ''' the child age rule needs a matching edit here.
                ''' </summary>
                Public Shared ReadOnly Property ChildInvalidDOB() As String
                    Get
                        Return "Please enter valid Date of Birth for Child (less than 5 years)."
                    End Get
                End Property

            End Class

            Public Class LanguageSpoken

                Public Shared ReadOnly Property Required() As String
                    Get
                        Return "Language Spoken is a required field."
                    End Get
                End Property

            End Class

            Public Class LanguageRead

                Public Shared ReadOnly Property Required() As String
                    Get
                        Return "Language Read is a required field."
                    End Get
                End Property

            End Class

            ''' <summary>
            ''' Groups the texts for the peer-counseling history flow: required contact fields
            ''' before save, a selection check before delete, a delete confirmation, and the save
            ''' result messages.
            ''' </summary>
            Public Class BreastFeedingPeerCounseling

                Public Shared ReadOnly Property ContactLocationRequired() As String
                    Get
                        Return "Contact location is a required field."
                    End Get
                End Property

                Public Shared ReadOnly Property ContactTypeRequired() As String
                    Get
                        Return "Contact Type is a required field."
                    End Get
                End Property

                Public Shared ReadOnly Property ContactDateRequired() As String
                    Get
                        Return "Contact Date is a required field."
                    End Get
                End Property

                ''' <summary>
                ''' Meant for an attempted delete while no history row is selected, so it names the
                ''' history record rather than a field.
                ''' </summary>
                Public Shared ReadOnly Property SelectedHistoryRequired() As String
                    Get
                        Return "Please select the history record to delete."
                    End Get
                End Property

                ''' <summary>
                ''' Phrased as a question, so the dialog that shows it needs affirmative and
                ''' negative choices. Use the property name exactly as spelled when referencing it.
                ''' </summary>
                Public Shared ReadOnly Property DeleteComfirmation() As String
                    Get
                        Return "Do you want to delete this record?"
                    End Get
                End Property
                ''' <summary>
                ''' Save failure and save success, below, form the pair of outcomes for one
                ''' peer-counseling save.
                ''' </summary>
                Public Shared ReadOnly Property ErrorOnSave() As String
                    Get
                        Return "Error occurred attempting to save Peer Counseling information."
                    End Get
                End Property
                Public Shared ReadOnly Property SaveSuccess() As String
                    Get
                        Return "Peer Counseling information was saved successfully."
                    End Get
                End Property

            End Class

        End Class

#Region "ToolTips"


        ''' <summary>
        ''' Tooltip text for the last name field. This type lives directly under Participant, so it
        ''' does not clash with ValidationErrorMessages.LastName.
        ''' </summary>
        Public Class LastName
            Public Shared ReadOnly Property Tooltip() As String
                Get
                    Return "Please enter a last name."
                End Get
            End Property
        End Class
        Public Class Child
            Public Shared ReadOnly Property TestToolTip() As String
                Get
                    Return "Jordan"
                End Get
            End Property
        End Class
        ''' <summary>
        ''' Tooltip texts for the woman demographics screen. The race tooltip tells the user that
        ''' more than one race may be selected.
        ''' </summary>
        Public Class Woman
            Public Shared ReadOnly Property IdentityDocumentsToolTip() As String
                Get
                    Return "Documents to verify the participants legal identity"
                End Get
            End Property

            Public Shared ReadOnly Property WomanCategoryToolTip() As String
                Get
                    Return "The participant category"
                End Get
            End Property

            Public Shared ReadOnly Property RaceSelectionToolTip() As String
                Get
                    Return "Indicate all races that apply"
                End Get
            End Property
        End Class

        ''' <summary>
        ''' Tooltip texts for name fields. Each property returns a short description shown on hover.
        ''' </summary>
        Public Class Name
            Public Shared ReadOnly Property AliasToolTip() As String
                Get
                    Return "Alias or commonly used name"
                End Get
            End Property

            Public Shared ReadOnly Property MaidenNameToolTip() As String
                Get
                    Return "Participants Maiden name"
                End Get
            End Property

            Public Shared ReadOnly Property FullNameToolTip() As String
                Get
                    Return "The full legal name of the participant"
                End Get
            End Property

            Public Shared ReadOnly Property FirstNameToolTip() As String
                Get
                    Return "Participants first name"
                End Get
            End Property

            ''' <summary>
            ''' Despite the alias in its name, the returned text describes the plain last name.
            ''' </summary>
            Public Shared ReadOnly Property LastNameAliasToolTip() As String
                Get
                    Return "Participants last name"
                End Get
            End Property

            Public Shared ReadOnly Property MiddleNameToolTip() As String
                Get
                    ' The text says middle initial, so the tooltip describes a single-letter entry
                    ' even though the property refers to the middle name.
                    Return "Participants middle initial"
                End Get
            End Property

        End Class

        Public Class Identity
            Public Shared ReadOnly Property SSNToolTip() As String
                Get
                    Return "Participants social security number"
                End Get
            End Property

            Public Shared ReadOnly Property DateOfBirthToolTip() As String
                Get
                    Return "Participants Date of Birth"
                End Get
            End Property
        End Class


        ''' <summary>
        ''' Texts for the outcome of a demographics save, including the cases tied to linking with
        ''' CNDS.
        ''' </summary>
        Public Class OnSave
            Public Shared ReadOnly Property ErrorOnSaving() As String
                Get
                    Return "Error occurred attempting to save Participant Demographics."
                End Get
            End Property
            ''' <summary>
            ''' {0} takes whatever identifies the participant to the user. For example, formatting
            ''' with "P1" yields "Participant P1 was saved successfully."
            ''' </summary>
            Public Shared ReadOnly Property StatusMessage() As String
                Get
                    Return "Participant {0} was saved successfully."
                End Get
            End Property
            ''' <summary>
            ''' Has the same text as Cnds.UpdateCnds.ErrorOnSaving_CndsNotLinked. The two are
            ''' separate literals, so changing one does not change the other. There are two spaces
            ''' after the first sentence.
            ''' </summary>
            Public Shared ReadOnly Property ErrorOnSaving_CndsNotLinked() As String
                Get
                    Return "Participant {0} is not yet linked to CNDS.  Record not saved."
                End Get
            End Property

            Public Shared ReadOnly Property CndsLinkSuccessful() As String
                Get
                    ' {1} follows "values" with no space, so the second argument must bring its
                    ' own leading space. Formatting with "P1" and " except address" yields "...All
                    ' demographic values except address were replaced with CNDS values."
                    Return "Participant {0} is linked to CNDS successfully. All demographic values{1} were replaced with CNDS values."
                End Get
            End Property
        End Class

        Public Class AddParticipantPopup
            Public Shared ReadOnly Property DeleteMessage() As String
                Get
                    Return "Do you want to delete the Participant '{0}'?"
                End Get
            End Property

            Public Shared ReadOnly Property DeleteMessageTitle() As String
                Get
                    Return "Delete Confirmation"
                End Get
            End Property
        End Class

        ''' <summary>
        ''' Groups CNDS-related texts by operation: updating, refreshing, replacing an ID, and
        ''' merging.
        ''' </summary>
        Public Class Cnds
            Public Class UpdateCnds
                Public Shared ReadOnly Property UpdateNameInCndsFailed() As String
                    Get
                        ' The text reports a partial result: the update went through, but name and
                        ' date of birth were not kept and will be reverted on screen.
                        Return "Update to Cnds was successful, however the Name and/or Date Of Birth fields were not saved and will be reverted back."
                    End Get
                End Property

                Public Shared ReadOnly Property UpdateInCndsFailed() As String
                    Get
                        ' Ends with a colon and a space and has no placeholder. The caller appends
                        ' the CNDS-returned message directly after it.
                        Return "Update to Cnds was unsuccessful. The changes were not saved in WIC. The following message was returned from CNDS: "
                    End Get
                End Property

                ''' <summary>
                ''' Identical in text to OnSave.ErrorOnSaving_CndsNotLinked, including the double
                ''' space, and takes the same {0} participant argument.
                ''' </summary>
                Public Shared ReadOnly Property ErrorOnSaving_CndsNotLinked() As String
                    Get
                        Return "Participant {0} is not yet linked to CNDS.  Record not saved."
                    End Get
                End Property

            End Class

            Public Class RefreshFromCnds
                Public Shared ReadOnly Property RefreshFromCndsFailed() As String
                    Get
                        ' Like UpdateInCndsFailed, it ends with ": " so the CNDS message can be
                        ' concatenated onto it.
                        Return "Refresh from Cnds was unsuccessful, the following message was received from CNDS: "
                    End Get
                End Property

                Public Shared ReadOnly Property DOBGenderNotInSync() As String
                    Get
                        ' {0} is the CNDS date of birth and {1} the CNDS gender. If a DateTime is
                        ' passed straight to String.Format, the literal has no format specifier,
                        ' so the culture's general format, including the time, is used unless the
                        ' caller formats the date first. The literal holds three spaces before
                        ' "Gender".
                        Return "CNDS Date of Birth and/or Gender do not match Tormevo data.  CNDS DOB: {0}   Gender: {1}"
                    End Get
                End Property

                ''' <summary>
                ''' Confirms a completed copy of CNDS data into the local record. It takes no
                ''' arguments.
                ''' </summary>
                Public Shared ReadOnly Property CndsInfoReplicated() As String
                    Get
                        Return "CNDS information was copied successfully."
                    End Get
                End Property
            End Class


            Public Class ReplaceCnds


                ''' <summary>
                ''' {0} is the existing participant ID being replaced and {1} the new one; swapping
                ''' the arguments reverses the meaning of the question. There is a space before the
                ''' question mark.
                ''' </summary>
                Public Shared ReadOnly Property ReplaceCndsId() As String
                    Get

                        Return "Are you sure you want to replace existing Partcipant Id {0} with {1} ?"

                    End Get
                End Property
            End Class

            ''' <summary>
            ''' Texts for the CNDS merge and link decisions. The first two and the last differ only
            ''' by link role and by "assign" versus "reassign a different" CNDS ID.
            ''' </summary>
            Public Class MergeFunction
                Public Shared ReadOnly Property DuplicateIndividual() As String
                    Get
                        ' Covers a participant linked as a secondary who already has an ID; its
                        ' text ends with reassigning a different CNDS ID.
                        Return "The current participant is linked as a secondary. No CNDS Merge transaction will be sent. Select Continue to proceed to CNDS Search or Cancel to abort the search and first Disassociate this participant in Dual Participation before returning to reassign a different CNDS ID."
                    End Get
                End Property
                ''' <summary>
                ''' Same text as DuplicateIndividual except that it ends with "assign a CNDS ID",
                ''' fitting a secondary participant without one.
                ''' </summary>
                Public Shared ReadOnly Property DuplicateIndividualHasNoCndsId() As String
                    Get
                        Return "The current participant is linked as a secondary. No CNDS Merge transaction will be sent. Select Continue to proceed to CNDS Search or Cancel to abort the search and first Disassociate this participant in Dual Participation before returning to assign a CNDS ID."
                    End Get
                End Property
                Public Shared ReadOnly Property DuplicateCndsId() As String
                    Get
                        ' Points the user to the Dual Participation Link process instead of
                        ' reusing a CNDS ID that another participant already holds.
                        Return "The selected CNDS ID is already in use by another participant. Please select another CNDS ID or use the Dual Participation Link process to associate this user."
                    End Get
                End Property
                Public Shared ReadOnly Property MergePerson() As String
                    Get
                        ' A yes/no question, so the dialog showing it needs two choices. It takes
                        ' no arguments.
                        Return "Do you wish to merge the existing person with the new selection?"
                    End Get
                End Property
                Public Shared ReadOnly Property MergeCannotOccur() As String
                    Get
                        ' {0} is the CNDS ID being merged and {1} the ID it would be merged into,
                        ' in that order.
                        Return "CNDS validation rules prevent CNDS ID {0} from being merged into CNDS ID {1}"
                    End Get
                End Property

                Public Shared ReadOnly Property ReverseMerge() As String
                    Get
                        ' {0} is the participant's name or label and {1} that participant's ID.
                        ' The text asks the user to pick the other participant as the duplicate.
                        Return "The participant {0}, ID {1} cannot be made the primary. Select the other participant as the duplicate and try the link operation again."
                    End Get
                End Property
                Public Shared ReadOnly Property DuplicateIndividualHasCndsId() As String
                    Get
                        ' Despite the property name, the text says the current participant is
                        ' linked as a primary and ends with "assign a CNDS ID".
                        Return "The current participant is linked as a primary. No CNDS Merge transaction will be sent. Select Continue to proceed to CNDS Search or Cancel to abort the search and first Disassociate this participant in Dual Participation before returning to assign a CNDS ID."
                    End Get
                End Property

            End Class

        End Class

        ''' <summary>
        ''' Holds a single connection failure text for HIS. It takes no arguments.
        ''' </summary>
        Public Class His
            Public Shared ReadOnly Property HisConnectionFail() As String
                Get
                    Return "Error while connecting to HIS. Please contact system administrator."
                End Get
            End Property
        End Class

#End Region

    End Class

#End Region

#Region "Participant Transfer"
    ''' <summary>
    ''' Texts for moving participants between families or clinics, split into validation errors,
    ''' information messages and prompts.
    ''' </summary>
    Public Class ParticipantTransfer
        Public Class ValidationErrorMessages
            Public Shared ReadOnly Property ParticipantSelectionRequired() As String
                Get
                    Return "Participant selection is required."
                End Get
            End Property

            Public Shared ReadOnly Property FamilySelectionRequired() As String
                Get
                    Return "Family selection is required."
                End Get
            End Property

            ''' <summary>
            ''' The text describes the check that the target family differs from the family already
            ''' open. Choosing the same family triggers this message.
            ''' </summary>
            Public Shared ReadOnly Property FamilySelectionInValid() As String
                Get
                    Return "Selected family and Opened family should not be same."
                End Get
            End Property

            ''' <summary>
            ''' Covers EBT-enabled clinics only. The text states that a foster child may be
            ''' transferred only alone, not with any other child.
            ''' </summary>
            Public Shared ReadOnly Property InvalidFosterChildTransferForEBT() As String
                Get
                    Return "Foster child cannot be combined with another foster child or non foster child for EBT enabled clinic."
                End Get
            End Property

            ''' <summary>
            ''' {0} is the participant who is not certified. For example, formatting with "P1"
            ''' yields "Transfer is not possible as P1 is not certified". There is no trailing
            ''' period.
            ''' </summary>
            Public Shared ReadOnly Property NonCertifiedTransfer() As String
                Get
                    Return "Transfer is not possible as {0} is not certified"
                End Get
            End Property

            Public Shared ReadOnly Property TransferToFamilyWithDeceasedParentGuardian1() As String
                Get
                    Return "Parent/Guardian1 of the receiving family is deceased. The participant cannot be transferred to this family."
                End Get
            End Property

            ''' <summary>
            ''' Visual Basic string literals have no escape sequences, so each backslash-n here
            ''' reaches the caller as two literal characters. Any line break depends on the code
            ''' that displays the text.
            ''' </summary>
            Public Shared ReadOnly Property SendingFamilyCurrentBenefits As String
                Get
                    Return "Transfer Cannot Be Completed! \n\nThe individual(s) selected for transfer do not have current benefits issued.  Prior to the transfer, benefits must be issued in the current family for the current month.  Contact the appropriate staff to issue current benefits in the current family and then complete the transfer."
                End Get
            End Property
        End Class

        ''' <summary>
        ''' Outcome texts for clinic, family and benefit transfers, plus EBT balance retrieval
        ''' messages.
        ''' </summary>
        Public Class InformationMessages
            ''' <summary>
            ''' Has no placeholders. ClinicTransferSuccessful below is the template version that
            ''' names the participant and both clinics.
            ''' </summary>
            Public Shared ReadOnly Property ClinicTransferSuccess() As String
                Get
                    Return "Clinic/Agency transfer was successful."
                End Get
            End Property
            Public Shared ReadOnly Property ClinicTransferFail() As String
                Get
                    Return "Clinic/Agency transfer failed."
                End Get
            End Property
            Public Shared ReadOnly Property FamilyTransferSuccess() As String
                Get
                    Return "Family transfer was successful."
                End Get
            End Property
            Public Shared ReadOnly Property FamilyTransferFail() As String
                Get
                    Return "Family transfer failed."
                End Get
            End Property
            ''' <summary>
            ''' Tells the user that the target of a transfer must be the working location clinic. It
            ''' takes no arguments.
            ''' </summary>
            Public Shared ReadOnly Property FamilyPushFail() As String
                Get
                    Return "You can only transfer into your working location clinic."
                End Get
            End Property
            Public Shared ReadOnly Property BenefitsTransferFail() As String
                Get
                    Return "Benefits Transfer Failed."
                End Get
            End Property
            ''' <summary>
            ''' Takes three arguments: {0} who moved, {1} the source and {2} the destination. For
            ''' example, formatting with "P1", "A" and "B" yields "P1 successfully transferred from
            ''' A to B". There is no trailing period.
            ''' </summary>
            Public Shared ReadOnly Property ClinicTransferSuccessful() As String
                Get
                    Return "{0} successfully transferred from {1} to {2}"
                End Get
            End Property

            ''' <summary>
            ''' Has the same wording and argument order as GapInBenefitsTransferSuccess except that
            ''' this one has no final period.
            ''' </summary>
            Public Shared ReadOnly Property InStateTransferSuccess() As String
                Get
                    Return "{0} successfully transferred from {1} family to {2} family"
                End Get
            End Property

            ''' <summary>
            ''' {0} is the participant, {1} the sending family and {2} the receiving family. The
            ''' literal supplies the word "family" after each of them.
            ''' </summary>
            Public Shared ReadOnly Property GapInBenefitsTransferSuccess() As String
                Get
                    Return "{0} successfully transferred from {1} family to {2} family."
                End Get
            End Property

            ''' <summary>
            ''' {0} names who is blocked. SignaturePendingTransferNotAllowed below is the
            ''' family-wide form with no placeholder.
            ''' </summary>
            Public Shared ReadOnly Property BenefitsIssuedWithSignaturePending() As String
                Get
                    Return "Transfer is not allowed for {0} when signature is pending for the food benefits issued."
                End Get
            End Property

            Public Shared ReadOnly Property SignaturePendingTransferNotAllowed() As String
                Get
                    Return "Transfer is not allowed for the selected family when signature is pending for the benfits issued."
                End Get
            End Property

            Public Shared ReadOnly Property RetrieveCurrentEBTBalance() As String
                Get
                    Return "Retrieve current EBT balance for {0}."
                End Get
            End Property

            Public Shared ReadOnly Property UnableToActivateEBA As String
                Get
                    ' {0} is the label of the control the user should click to retry. It takes one
                    ' argument.
                    Return "EBA not activated in EBT. Please click {0} to try again. If the problem persists, please contact the Help Desk."
                End Get
            End Property

            Public Shared ReadOnly Property UnableToGetBenefitBalancesForEBA As String
                Get
                    ' {0} is whose balance failed and {1} the retry control's label. For example,
                    ' formatting with "P1" and "Retry" yields "...balance for P1. Please click
                    ' Retry to try again..."
                    Return "Unable to retrieve current EBT balance for {0}. Please click {1} to try again. If the problem persists, please contact the Help Desk."
                End Get
            End Property
        End Class

        ''' <summary>
        ''' Confirmation texts shown when future benefits exist during a transfer, in an EBT and a
        ''' paper variant, each with its own title property.
        ''' </summary>
        Public Class PromptMessages

            Public Shared ReadOnly Property TransferIsNotAllowedForEBTStatesWhenFutureBenefitsAreNotVoided As String
                Get
                    ' The text tells the user to cancel and void first. As with the other
                    ' messages, the backslash-n pairs stay literal in Visual Basic.
                    Return "One or more future benefits are currently issued for the individual selected for transfer. \nPlease select Cancel and void all future issuances prior to performing the transfer."
                End Get
            End Property

            Public Shared ReadOnly Property TransferIsNotAllowedForPaperStatesWhenFutureBenefitsAreNotVoided As String
                Get
                    ' Unlike the EBT variant, this text says selecting Transfer proceeds anyway
                    ' and the future benefits stay issued. The caller's dialog must offer both
                    ' Cancel and Transfer choices to match it.
                    Return "One or more future benefits are currently issued for the individual selected for transfer. \nThe participant's current family must return to have their future month's benefits voided and reissued. \nNote that selecting Transfer will proceed with the transfer process regardless of future benefit issuance. \nFuture benefits will remain in an issued status and will not be available for reissuance in the new family."
                End Get
            End Property
            ''' <summary>
            ''' The EBT title pairs with the EBT body text above, and the paper title below pairs
            ''' with the paper body. Mixing them would misstate which rule applies.
            ''' </summary>
            Public Shared ReadOnly Property TransferConfirmationForAvailableEBTFutureBenefitsTitle As String
                Get
                    Return "Future Benefits exist for Transferring Participant (EBT)"
                End Get
            End Property

            Public Shared ReadOnly Property TransferConfirmationForAvailablePaperFutureBenefitsTitle As String
                Get
                    Return "Future Benefits exist for Transferring Participant (Paper)"
                End Get
            End Property

        End Class
    End Class
#End Region

#Region "Pregnancy and Health"
    ''' <summary>
    ''' Texts for the woman's pregnancy and health screen: field validation, confirmation prompts
    ''' and information messages.
    ''' </summary>
    Public Class Pregnancy
        Public Class ValidationErrorMessages
            ''' <summary>
            ''' The first-visit messages describe a set of rules: required, not in the future,
            ''' within nine months of today, not before the last menstrual period, and entered only
            ''' once that period is known.
            ''' </summary>
            Public Shared ReadOnly Property FirstPrenatalHealthcareVisitIsRequired() As String
                Get
                    Return "First Prenatal Healthcare Visit Date is required."
                End Get
            End Property
            Public Shared ReadOnly Property FirstPrenatalHealthcareVisitFutureDate() As String
                Get
                    Return "First Prenatal Healthcare Visit Date cannot be a future date."
                End Get
            End Property
            ''' <summary>
            ''' The text does not name the field, so it relies on being shown next to the first
            ''' prenatal visit date.
            ''' </summary>
            Public Shared ReadOnly Property FirstPrenatalHealthcareVisitOutOfRange() As String
                Get
                    Return "Date must be within nine months from today."
                End Get

            End Property
            Public Shared ReadOnly Property FirstPrenatalHealthcareBeforeLMP() As String
                Get
                    Return "First Prenatal Healthcare Visit Date cannot be before Last Menstrual Period."
                End Get
            End Property
            ''' <summary>
            ''' Meant for the order-of-entry case, where the visit date is given while the last
            ''' menstrual period is still empty. It differs from FirstPrenatalHealthcareBeforeLMP,
            ''' which compares two known dates.
            ''' </summary>
            Public Shared ReadOnly Property FirstPrenatalEnteredBeforeLMP() As String
                Get
                    Return "Last Menstrual Period should be known before entering First Prenatal Healthcare Visit Date."
                End Get
            End Property
            Public Shared ReadOnly Property LastMenstrualPeriodIsRequired() As String
                Get
                    Return "Last Menstrual Period is a required field."
                End Get
            End Property
            Public Shared ReadOnly Property LastMenstrualPeriodIsFutureDate() As String
                Get
                    Return "Last Menstrual Period cannot be a future date."
                End Get
            End Property
            Public Shared ReadOnly Property LastMenstrualPeriodOutOfRange() As String
                Get
                    Return "Last Menstrual Period must be after three years from today."
                End Get
            End Property
            ''' <summary>
            ''' The text sets the bound at 40 weeks, which is 280 days back from today. The limit is
            ''' fixed in the literal, with no placeholder.
            ''' </summary>
            Public Shared ReadOnly Property LastMenstrualPeriodIsWayfromPast() As String
                Get
                    Return "Last Menstrual Period must be less than 40 weeks from today."
                End Get
            End Property
            ''' <summary>
            ''' With EDDIsPastDate, the text bounds the expected delivery date between today and 40
            ''' weeks ahead. "Cannot be in the past" leaves today itself allowed by the wording.
            ''' </summary>
            Public Shared ReadOnly Property EDDIsWayinFuture() As String
                Get
                    Return "Expected Delivery Date cannot be more than 40 weeks from today."
                End Get
            End Property
            Public Shared ReadOnly Property EDDIsPastDate() As String
                Get
                    Return "Expected Delivery Date cannot be in the past."
                End Get
            End Property
            Public Shared ReadOnly Property EDDIsRequired() As String
                Get
                    Return "Expected Delivery Date is a required field."
                End Get
            End Property

            ''' <summary>
            ''' {0} is only the upper fetus-count bound; the lower bound of 1 is fixed in the text.
            ''' For example, formatting with 4 yields "Fetus Count is outside of normal range of 1
            ''' and 4."
            ''' </summary>
            Public Shared ReadOnly Property InfantFetusCountOutOfRange_Implausable() As String
                Get
                    Return "Fetus Count is outside of normal range of 1 and {0}."
                End Get
            End Property

            ''' <summary>
            ''' The hard-limit counterpart. Formatting with 4 yields "Fetus Count must be between 1
            ''' and 4."
            ''' </summary>
            Public Shared ReadOnly Property InfantFetusCountOutOfRange_Impossible() As String
                Get
                    Return "Fetus Count must be between 1 and {0}."
                End Get
            End Property

            ''' <summary>
            ''' The postpartum pair uses the label "Number of Infants this Pregnancy" instead of
            ''' "Fetus Count", with the same single upper-bound argument.
            ''' </summary>
            Public Shared ReadOnly Property PostpartumInfantFetusCountOutOfRange_Implausable() As String
                Get
                    Return "Number of Infants this Pregnancy is outside the normal range of 1 and {0}."
                End Get
            End Property
            Public Shared ReadOnly Property PostpartumInfantFetusCountOutOfRange_Impossible() As String
                Get
                    Return "Number of Infants this Pregnancy must be between 1 and {0}."
                End Get
            End Property
            Public Shared ReadOnly Property InfantFetusCountMandate() As String
                Get
                    Return "Fetus Count is a required field."
                End Get
            End Property

            ''' <summary>
            ''' The text refers to infants sharing the delivery date, so it reports a mismatch
            ''' between the entered count and the infant records with that date. There is no
            ''' trailing period.
            ''' </summary>
            Public Shared ReadOnly Property FetusCountDoesNotMatchPregnancyDate() As String
                Get
                    Return "Infant Count entered does not match the number of infants with same Delivery Date"
                End Get
            End Property

            ''' <summary>
            ''' ParaGravida and GravidaPara state the same inequality, Para ≤ Gravida, each phrased
            ''' from one field's side.
            ''' </summary>
            Public Shared ReadOnly Property ParaGravida() As String
                Get
                    Return "Para must be less than or equal to Gravida."
                End Get
            End Property

            Public Shared ReadOnly Property GravidaPara() As String
                Get
                    Return "Gravida must be greater than or equal to Para."
                End Get
            End Property

            Public Shared ReadOnly Property PregnancyOutcomesRequired() As String
                Get
                    Return "You must enter at least one pregnancy outcome."
                End Get
            End Property

            Public Shared ReadOnly Property PrePregnancyHeight() As String
                Get
                    Return "Pre-Pregnancy Height is a required field."
                End Get
            End Property

            Public Shared ReadOnly Property PrePregnancyWeight() As String
                Get
                    Return "Pre-Pregnancy Weight is a required field."
                End Get
            End Property

            ''' <summary>
            ''' {0} is the lower and {1} the upper weight bound, with no trailing period. Units are
            ''' not in the text, so the arguments must carry them if the user needs them.
            ''' </summary>
            Public Shared ReadOnly Property PrePregnancyWeightOutOfrange() As String
                Get
                    Return "Pre-Pregnancy Weight must be between {0} and {1}"
                End Get
            End Property

            Public Shared ReadOnly Property WeightAtDeliveryWeight() As String
                Get
                    Return "Weight at Delivery is a required field."
                End Get
            End Property

            Public Shared ReadOnly Property WeightAtDeliveryWeightOutOfrange() As String
                Get
                    Return "Weight at Delivery must be between {0} and {1}"
                End Get
            End Property

            ''' <summary>
            ''' The text sets the trigger at a fetus count greater than 1. A count of 2 needs proof
            ''' of multiples; a count of 1 does not.
            ''' </summary>
            Public Shared ReadOnly Property ProofOfMultiplesRequired() As String
                Get
                    Return "When infant fetus count is greater than 1, proof of multiple gestation is required."
                End Get
            End Property

            Public Shared ReadOnly Property ProofOfPregnancyRequired() As String
                Get
                    Return "Proof of Pregnancy is a required field."
                End Get
            End Property

            ''' <summary>
            ''' Has the same temporary-certification wording as Participant
            ''' ProofOfIdentification.Invalid, applied to proof of pregnancy.
            ''' </summary>
            Public Shared ReadOnly Property InvalidProofOfPregnancy() As String
                Get
                    Return "The selected Proof of Pregnancy is only allowed for the temporary certification."
                End Get
            End Property

            Public Shared ReadOnly Property PregnacyDateAleadyExists() As String
                Get
                    Return "Pregnancy with this Delivery Date already exists."
                End Get
            End Property

            ''' <summary>
            ''' NotMostRecentDeliveryDate and NotMostRecentDeliveryDateHistory both concern ordering
            ''' between history and the current pregnancy. The latter also tells the user to move
            ''' the later delivery to the Health screen.
            ''' </summary>
            Public Shared ReadOnly Property NotMostRecentDeliveryDate() As String
                Get
                    Return "The historical pregnancy delivery date must be prior to current pregnancy."
                End Get
            End Property

            ''' <summary>
            ''' The six-week window in the text is 42 days. For example, a delivery entered 30 days
            ''' after an existing one falls inside it.
            ''' </summary>
            Public Shared ReadOnly Property DeliveryDateInSixWeeksWindow() As String
                Get
                    Return "A Delivery already exists which is within 6 weeks of the date entered."
                End Get
            End Property

            Public Shared ReadOnly Property NotMostRecentDeliveryDateHistory() As String
                Get
                    Return "A Delivery already exists which is on a later than the entered Delivery Date; please remove that delivery from History and enter it on Health screen."
                End Get
            End Property

            ''' <summary>
            ''' The 13-month limit is fixed in the literal and applies, per the text, only to the
            ''' most recent pregnancy.
            ''' </summary>
            Public Shared ReadOnly Property PregnacyDateCannotBeThatPast() As String
                Get
                    Return "Delivery Date cannot be more than 13 months old for most recent pregnancy."
                End Get
            End Property

            ''' <summary>
            ''' The wording reports outcomes exceeding the fetus count; for example, 3 outcomes
            ''' against a count of 2. The sibling below covers fewer outcomes, and both say the two
            ''' counts must be equal.
            ''' </summary>
            Public Shared ReadOnly Property InfantFetusCountMoreThanPregnancyOutcome() As String
                Get
                    Return "Number of Pregnancy Outcomes is greater than Fetus Count. They should be equal."
                End Get
            End Property

            Public Shared ReadOnly Property InfantFetusCountLessThanPregnancyOutcome() As String
                Get
                    Return "Number of Pregnancy Outcomes is less than Fetus Count. They should be equal."
                End Get
            End Property

            ''' <summary>
            ''' Ties the number-of-visits field to the first-visit date: once the date is known, the
            ''' count is required.
            ''' </summary>
            Public Shared ReadOnly Property NumberOfPreNatalHealthCareVisits() As String
                Get
                    Return "When Date of First Prenatal Health Care Visit is known, Number of Visits is required."
                End Get
            End Property

            ''' <summary>
            ''' Same rule as PregnancyOutcome.LastSeenByPhysicianDateGreaterThanCurrentDate but
            ''' different wording. Both allow today; this one says "on or before today".
            ''' </summary>
            Public Shared ReadOnly Property LastSeenByPhysicianDateGreaterThanCurrentDate() As String
                Get
                    Return "Last Seen By Physician Date must be on or before today."
                End Get
            End Property

            Public Shared ReadOnly Property LastSeenByPhysicianDatePriorToBirthDate() As String
                Get
                    Return "Last Seen By Physician Date cannot be before Participant Date of Birth."
                End Get
            End Property

            Public Shared ReadOnly Property WomanHealthSaveSuccess() As String
                Get
                    Return "Health Information was saved successfully."
                End Get
            End Property

            Public Shared ReadOnly Property WomanCategorilyIneligible() As String
                Get
                    Return "Participant is categorically ineligible."
                End Get
            End Property

            ''' <summary>
            ''' Save failure text for the health screen, paired with WomanHealthSaveSuccess. It
            ''' takes no arguments.
            ''' </summary>
            Public Shared ReadOnly Property WomanHealthSaveFaliure() As String
                Get
                    Return "Error occurred attempting to save Health Information."

                End Get
            End Property

            ''' <summary>
            ''' {0} is the maximum allowed count of previous pregnancies. There is no trailing
            ''' period.
            ''' </summary>
            Public Shared ReadOnly Property NumberOfPreviousPregnancies() As String
                Get
                    Return "Number of Previous Pregnancies cannot be greater than {0}"
                End Get
            End Property

            ''' <summary>
            ''' The Para and Gravida pairs each take a lower bound {0} and an upper bound {1}. The
            ''' Implausable texts are worded as a caution and the Impossible texts as hard limits.
            ''' </summary>
            Public Shared ReadOnly Property ParaOutOfrange_Implausable() As String
                Get
                    Return "Para is outside normal range of {0} and {1}"
                End Get
            End Property

            Public Shared ReadOnly Property GravidaOutOfrange_Implausable() As String
                Get
                    Return "Gravida is outside normal range of {0} and {1}."
                End Get
            End Property

            Public Shared ReadOnly Property ParaOutOfrange_Impossible() As String
                Get
                    Return "Para must be between {0} and {1}"
                End Get
            End Property

            Public Shared ReadOnly Property GravidaOutOfrange_Impossible() As String
                Get
                    Return "Gravida must be between {0} and {1}"
                End Get
            End Property

            ''' <summary>
            ''' {0} is the earliest allowed delivery date. A DateTime passed without a format
            ''' specifier takes the culture's general format with time, so the caller usually
            ''' formats it first.
            ''' </summary>
            Public Shared ReadOnly Property PregnancyHistoryDeliveryDateInvalid() As String
                Get
                    Return "Please enter valid Delivery Date (Delivery Date must be on or after {0})."
                End Get
            End Property
        End Class

        ''' <summary>
        ''' Confirmation texts on the pregnancy screen. Most are yes/no questions that need a dialog
        ''' with two choices.
        ''' </summary>
        Public Class PromptMessages
            Public Shared ReadOnly Property DeletePregnancyConfirmationTitle() As String
                Get
                    Return "Delete Confirmation"
                End Get
            End Property

            Public Shared ReadOnly Property DeletePregnancyConfirmation() As String
                Get
                    Return "Do you want to delete the selected Pregnancy Record?"
                End Get
            End Property

            Public Shared ReadOnly Property ReapplyForCertification() As String
                Get
                    ' The literal appends "'s" right after {0}, so the argument should be a bare
                    ' name, such as "P1", which yields "P1's current certification...".
                    Return "{0}'s current certification is already ended, Please re-apply for another certification"
                End Get
            End Property

            ''' <summary>
            ''' Warns that saving would change the certified WIC category on the certification day
            ''' itself, which the text says is not allowed. It takes no arguments.
            ''' </summary>
            Public Shared ReadOnly Property CategoryChangeNotAllowedOnTheSameDayAsCertifiedDate() As String
                Get
                    Return "Saving current health information will change the participant's certification WIC category which is not allowed on the same day as certified date."
                End Get
            End Property

            ''' <summary>
            ''' Asks whether to end the current certification. It is a question, not a notice, so
            ''' the caller acts on the user's answer.
            ''' </summary>
            Public Shared ReadOnly Property NBFCertificationIneligible() As String
                Get
                    Return "The paricipant is no longer eligible for non breastfeeding certification.  Do you want to terminate current breastfeeding certification?"
                End Get
            End Property

            ''' <summary>
            ''' The two category-change prompts differ only in the target category named in quotes.
            ''' Each asks for confirmation before saving.
            ''' </summary>
            Public Shared ReadOnly Property WICCategoryChangeToNBF() As String
                Get
                    Return "Saving current health information will change the participant's WIC category to 'Non-Breastfeeding Woman'. Do you want to continue?"
                End Get
            End Property

            Public Shared ReadOnly Property WICCategoryChangeToBF() As String
                Get
                    Return "Saving current health information will change the participant's WIC category to 'Breastfeeding Woman'. Do you want to continue?"
                End Get
            End Property

            ''' <summary>
            ''' Asks for confirmation before an unlink that the text calls irreversible.
            ''' InformationMessages.UnLinkDYAD, which has the same property name, is the success
            ''' notice shown afterward.
            ''' </summary>
            Public Shared ReadOnly Property UnLinkDYAD() As String
                Get
                    Return "Are you sure you want to unlink the dyad for this woman and infant? Once they are unlinked, it is not possible to link them back again. Do you want to continue?"
                End Get
            End Property
        End Class

        Public Class InformationMessages
            Public Shared ReadOnly Property UnLinkDYAD() As String
                Get
                    Return "Infant was unlinked from the woman's dyad successfully."
                End Get
            End Property

            Public Shared ReadOnly Property HistorySaveSuccess() As String
                Get
                    Return "Pregnancy History was saved successfully."
                End Get
            End Property
            ''' <summary>
            ''' Tells the user that the infant count and outcomes will be reset after the automatic
            ''' dyad recomputation. It takes no arguments.
            ''' </summary>
            Public Shared ReadOnly Property AutoDYAD() As String
                Get
                    Return "System recomputed automatic DYAD. 'Number of Infants this Pregnancy' and Pregnancy Outcome(s) will reset now."
                End Get
            End Property
        End Class
    End Class
#End Region

#Region "Pregnancy Outcome"
    ''' <summary>
    ''' Texts for recording each outcome of a pregnancy: infant birth data, discharge and physician
    ''' dates, gestation, breastfeeding answers and infant linking.
    ''' </summary>
    Public Class PregnancyOutcome
        Public Class ValidationErrorMessages
            Public Shared ReadOnly Property BirthDate() As String
                Get
                    Return "Birth Date is a required field."
                End Get
            End Property
            Public Shared ReadOnly Property Weight() As String
                Get
                    Return "Birth Weight is a required field."
                End Get
            End Property
            Public Shared ReadOnly Property Length() As String
                Get
                    Return "Birth Length is a required field."
                End Get
            End Property

            ''' <summary>
            ''' Worded for the delivery date, and "cannot be a future date" leaves today allowed.
            ''' BirthDateGreaterThanCurrentDate below says "before today", which excludes today.
            ''' </summary>
            Public Shared ReadOnly Property DateGreaterThanCurrentDate() As String
                Get
                    Return "Delivery Date cannot be a future date."
                End Get
            End Property
            Public Shared ReadOnly Property HospitalDischargeDateGreaterThanCurrentDate() As String
                Get
                    Return "Hospital Discharge Date cannot be a future date."
                End Get
            End Property
            ''' <summary>
            ''' Sets the upper bound for the discharge date at one year after the date of birth.
            ''' HospitalDischargeDateDateLessThanChildDateOfBirth supplies the lower bound, on or
            ''' after birth.
            ''' </summary>
            Public Shared ReadOnly Property HospitalDischargeDateMoreThanAYearFromDOB() As String
                Get
                    Return "Hospital Discharge Date cannot be more than one year after Date of Birth."
                End Get
            End Property
            Public Shared ReadOnly Property LastSeenByPhysicianDateGreaterThanCurrentDate() As String
                Get
                    Return "Last Seen By Physician Date cannot be a future Date."
                End Get
            End Property
            Public Shared ReadOnly Property LastSeenByPhysicianDatePriorToBirthDate() As String
                Get
                    Return "Last Seen By Physician Date cannot be before Participant Date of Birth."
                End Get
            End Property
            Public Shared ReadOnly Property BirthDateGreaterThanCurrentDate() As String
                Get
                    Return "Birth Date must be before today."
                End Get
            End Property

            Public Shared ReadOnly Property DeliveryDateRequired() As String
                Get
                    Return "Delivery Date is a required field."
                End Get
            End Property

            Public Shared ReadOnly Property DeliveryTypeRequired() As String
                Get
                    Return "Delivery Type is a required field."
                End Get
            End Property
            ''' <summary>
            ''' "On or after" makes a discharge on the birth date itself acceptable by this wording.
            ''' </summary>
            Public Shared ReadOnly Property HospitalDischargeDateDateLessThanChildDateOfBirth() As String
                Get
                    Return "Hospital Discharge Date must be on or after the child's Date of Birth."
                End Get
            End Property

            Public Shared ReadOnly Property LastSeenByPhysicianDateLessThanChildDateOfBirth() As String
                Get
                    Return "Last Seen By Physician date must be on or after the child's Date of Birth."
                End Get
            End Property

            ''' <summary>
            ''' {0} and {1} are the lower and upper weeks-of-gestation bounds. The Impossible
            ''' sibling below takes the same two arguments in the same order.
            ''' </summary>
            Public Shared ReadOnly Property WeeksGestationOutOfRange_Implausable() As String
                Get
                    Return "Weeks Gestation is outside normal range of {0} and {1}."
                End Get
            End Property

            Public Shared ReadOnly Property WeeksGestationOutOfRange_Impossible() As String
                Get
                    Return "Weeks Gestation must be between {0} and {1}."
                End Get
            End Property

            ''' <summary>
            ''' The 30-week limit on the child's age is written into the literal, with no
            ''' placeholder.
            ''' </summary>
            Public Shared ReadOnly Property WeeksSupplementOutOfRange() As String
                Get
                    Return "Age of child when supplements were given must not exceed 30 weeks."
                End Get
            End Property

            ''' <summary>
            ''' Requires a date strictly after today, while Pregnancy.EDDIsPastDate only rules out
            ''' past dates. The two wordings disagree about today itself.
            ''' </summary>
            Public Shared ReadOnly Property EDDDateLessThanCurrentDateException() As String
                Get
                    Return "Expected Delivery Date must be greater than today."
                End Get
            End Property
            Public Shared ReadOnly Property BirthResultMandate() As String
                Get
                    Return "Outcome is a required field."
                End Get
            End Property
            ''' <summary>
            ''' Together with BirthResultMiscarriage, this splits the outcome at 20 weeks: 19 weeks
            ''' fits miscarriage and 20 or more fits fetal death. Exactly 20 falls on the
            ''' fetal-death side.
            ''' </summary>
            Public Shared ReadOnly Property BirthResultFetalDeath() As String
                Get
                    Return "If the selected Outcome is Fetal Death then the weeks gestation must be greater than or equal to 20 weeks."
                End Get
            End Property
            Public Shared ReadOnly Property BirthResultMiscarriage() As String
                Get
                    Return "If the selected Outcome is Miscarriage then the weeks gestation must be less than 20 weeks."
                End Get
            End Property
            ''' <summary>
            ''' Weight and length each have an Implausable and an Impossible template, all taking a
            ''' lower bound {0} and an upper bound {1}.
            ''' </summary>
            Public Shared ReadOnly Property BirthWeightOutOfrange_Implausable() As String
                Get
                    Return "Birth Weight is outside normal range of {0} and {1}."
                End Get
            End Property

            Public Shared ReadOnly Property BirthHeightOutOfrange_Implausable() As String
                Get
                    Return "Birth Length is outside normal range of {0} and {1}."
                End Get
            End Property

            Public Shared ReadOnly Property BirthWeightOutOfrange_Impossible() As String
                Get
                    Return "Birth Weight must be between {0} and {1}."
                End Get
            End Property

            Public Shared ReadOnly Property BirthHeightOutOfrange_Impossible() As String
                Get
                    Return "Birth Length must be between {0} and {1}."
                End Get
            End Property

            ''' <summary>
            ''' Only a hard-range form exists for discharge weight. It takes the same two bounds as
            ''' the birth weight templates.
            ''' </summary>
            Public Shared ReadOnly Property HospitalDischargeWeightOutOfrange() As String
                Get
                    Return "Hospital Discharge Weight must be between {0} and {1}."
                End Get
            End Property
            ''' <summary>
            ''' {0} is a number of days. For example, formatting with 2 yields "...must be within 2
            ''' days of the mother's delivery date."
            ''' </summary>
            Public Shared ReadOnly Property DeliveryDatePregnancyAndPregnancyOutcomeDifference() As String
                Get
                    Return "The delivery date of the pregnancy outcomes must be within {0} days of the mother's delivery date."
                End Get
            End Property

            Public Shared ReadOnly Property SelectedPregnancyOutcome() As String
                Get
                    Return "Pregnancy Outcome is required."
                End Get
            End Property
            ''' <summary>
            ''' The numbered EverBreastfed texts pair the two breastfeeding questions in both
            ''' directions. A "Yes" to currently breastfeeding needs "Yes" to ever breastfed, each
            ''' "No" implies the other, and number 7 asks for a missing answer.
            ''' </summary>
            Public Shared ReadOnly Property EverBreastfed1() As String
                Get
                    Return "If Are You Breastfeeding? is YES, Ever Breastfed? must be YES."
                End Get
            End Property
            Public Shared ReadOnly Property EverBreastfed2() As String
                Get
                    Return "Please Answer Ever Breastfed? as 'No' since Are you Breastfeeding? is answered as 'No'."
                End Get
            End Property
            ''' <summary>
            ''' Numbers 3 and 4 tie the ever-breastfed answer to the child's breastfeeding history
            ''' instead of to the other question.
            ''' </summary>
            Public Shared ReadOnly Property EverBreastfed3() As String
                Get
                    Return "Please Answer Ever Breastfed? as 'Yes' since History of Child as a Breastfed Infant/Child exists."
                End Get
            End Property
            Public Shared ReadOnly Property EverBreastfed4() As String
                Get
                    Return "Please Answer Ever Breastfed? as 'No' since History of Child as never Breastfed Infant/Child exists."
                End Get
            End Property
            Public Shared ReadOnly Property EverBreastfed5() As String
                Get
                    Return "Please Answer Are you Breastfeeding? as 'Yes' since Ever Breastfed? is answered as 'Yes'."
                End Get
            End Property
            Public Shared ReadOnly Property EverBreastfed6() As String
                Get
                    Return "Please Answer Are you Breastfeeding? as 'No' since Ever Breastfed? is answered as 'No'."
                End Get
            End Property
            Public Shared ReadOnly Property EverBreastfed7() As String
                Get
                    Return "Please Answer Are you Breastfeeding?"
                End Get
            End Property

            ''' <summary>
            ''' This is a confirmation question, although it sits in the ValidationErrorMessages
            ''' class. Callers reach it through that path.
            ''' </summary>
            Public Shared ReadOnly Property DeletePregnancyOutcomeConfirmation() As String
                Get
                    Return "Are you sure you want to delete this outcome?"
                End Get
            End Property
            Public Shared ReadOnly Property WeeksGestationMandate() As String
                Get
                    Return "Weeks Gestation is a required field."
                End Get
            End Property

            ''' <summary>
            ''' Asks the user to pick an infant from a list, so it is shown when an outcome has no
            ''' linked infant.
            ''' </summary>
            Public Shared ReadOnly Property LinkedInfantRequired() As String
                Get
                    Return "Please link the infant by selecting an infant from the list."
                End Get
            End Property
        End Class
    End Class

#End Region

#Region "Price Survey"
    Partial Public Class PriceSurvey
        Partial Public Class ValidationErrorMessages
            ''' <summary>
            ''' A generic required-field text that names no field. It suits inline messages placed
            ''' next to the control.
            ''' </summary>
            Public Shared ReadOnly Property RequiredField() As String
                Get
                    Return "This is a required field."
                End Get
            End Property

            ''' <summary>
            ''' The pair bounds the effective date from both sides: not in the past, and not too far
            ''' ahead. The upper limit is not stated in the text.
            ''' </summary>
            Public Shared ReadOnly Property EffectiveDateTooFarInFuture() As String
                Get
                    Return "Effective Date is too far into the future."
                End Get
            End Property

            Public Shared ReadOnly Property EffectiveDateInPastNotAllowed() As String
                Get
                    Return "Effective Date cannot be in the past."
                End Get
            End Property

            Public Shared ReadOnly Property RequirePriceOnMinimumInventoryItems() As String
                Get
                    Return "Please provide a price for all minimum inventory items."
                End Get
            End Property

            ''' <summary>
            ''' Gives no reason for the failure, so the caller shows it alongside the specific
            ''' upload errors.
            ''' </summary>
            Public Shared ReadOnly Property RetryUpload() As String
                Get
                    Return "Please correct the upload file and try again."
                End Get
            End Property
            ''' <summary>
            ''' The SubmissionValidation texts each give one reason a submission is refused:
            ''' resubmission count, resubmission window, minimum wait since denial, future-survey
            ''' cap, or a duplicate effective date.
            ''' </summary>
            Public Shared ReadOnly Property SubmissionValidationMaxResubmissionsExceeded() As String
                Get
                    Return "The price survey cannot be submitted because resubmissions have exceeded the limit during the resubmission period."
                End Get
            End Property
            Public Shared ReadOnly Property SubmissionValidationAfterAllowedResubmissionPeriod() As String
                Get
                    Return "The price survey cannot be submitted because the resubmission period has expired."
                End Get
            End Property
            Public Shared ReadOnly Property SubmissionValidationBeforeMinimumWaitDaysForResubmission() As String
                Get
                    Return "The price survey cannot be submitted because the minimum wait period has not elapsed since the last denial."
                End Get
            End Property
            Public Shared ReadOnly Property SubmissionValidationExceededMaximumFuturePriceSurveys() As String
                Get
                    Return "The price survey cannot be submitted because it would exceed the number of active future price surveys."
                End Get
            End Property
            Public Shared ReadOnly Property SubmissionValidationDuplicateEffectiveDates() As String
                Get
                    Return "The price survey cannot be submitted because a price survey already exists with the same Effective Date."
                End Get
            End Property
            Public Shared ReadOnly Property RequireScannedDocument() As String
                Get
                    Return "A scanned document is required."
                End Get
            End Property
            ''' <summary>
            ''' Covers the case where none of the selected vendors remains valid for a cascade or
            ''' submission. It takes no arguments.
            ''' </summary>
            Public Shared ReadOnly Property NoVendorsToSubmitPriceSurveys() As String
                Get
                    Return "There were no valid vendors selected for price survey cascades/submissions."
                End Get
            End Property

            Public Shared ReadOnly Property PriceSurveyFuture() As String
                Get
                    Return "Price Survey Date cannot be in the future."
                End Get
            End Property

            ''' <summary>
            ''' The text names the configuration setting verbatim, so renaming that setting means
            ''' editing this literal too.
            ''' </summary>
            Public Shared ReadOnly Property ConfigureNewApplicantPriceAcceptanceMethod() As String
                Get
                    Return "Please configure NewApplicantPriceAcceptanceMethod in configuration settings."
                End Get
            End Property
            ''' <summary>
            ''' Reports repeated UPC values within one survey list. It takes no arguments and names
            ''' no UPC.
            ''' </summary>
            Public Shared ReadOnly Property DuplicateUPC() As String
                Get
                    Return "Duplicate UPC's exist in Price Survey list."
                End Get
            End Property
            Public Shared ReadOnly Property SubCatRequired() As String
                Get
                    Return "Survey price is required for SubCategory"
                End Get
            End Property
            Public Shared ReadOnly Property UPCRequired() As String
                Get
                    Return "Please select a UPC"
                End Get
            End Property
            ''' <summary>
            ''' The cascade counterpart of SubmissionValidationExceededMaximumFuturePriceSurveys. It
            ''' reports that some vendors, rather than the submitted survey, would exceed the
            ''' future-survey cap.
            ''' </summary>
            Public Shared ReadOnly Property SomeCascadingVendorsExceededMaximumFuturePriceSurveys() As String
                Get

                    Return "One or more cascading vendors would exceed the number of active future price surveys."
                End Get
            End Property
        End Class
    End Class
#End Region
End Class
