Partial Public Class StringTable
    Partial Class VendorAppeal
        ''' <summary>
        ''' Error message for Vendor Appeal Validation
        ''' </summary>
        Partial Class ValidationErrorMessages

            ''' <summary>
            ''' Every member here is a Shared ReadOnly property whose getter returns a fixed
            ''' literal, so reading it needs no instance, has no side effects and gives the same
            ''' text on each call; callers reach it through the nested path
            ''' StringTable.VendorAppeal.ValidationErrorMessages.
            ''' </summary>
            Public Shared ReadOnly Property LastName() As String
                Get
                    Return "Last Name is a required field."
                End Get
            End Property

            Public Shared ReadOnly Property FirstName() As String
                Get
                    Return "First Name is a required field."
                End Get
            End Property

            Public Shared ReadOnly Property AdjudicationOfficerID() As String
                Get
                    Return "Adjudication Officer ID is a required field."
                End Get
            End Property

            Public Shared ReadOnly Property HearingLocation() As String
                Get
                    Return "Hearing Location is a required field."
                End Get
            End Property

            ''' <summary>
            ''' RequestedHearingDate and RequestedHearingDateFuture are a pair: the first text is
            ''' for a missing date, the second for a date that has been entered but lies after the
            ''' present, so a validator can tell the user which of the two rules the value broke.
            ''' </summary>
            Public Shared ReadOnly Property RequestedHearingDate() As String
                Get
                    Return "Requested Hearing Date is a required field."
                End Get
            End Property

            Public Shared ReadOnly Property RequestedHearingDateFuture() As String
                Get
                    Return "Requested Hearing Date must not be in the future."
                End Get
            End Property

            Public Shared ReadOnly Property ScheduledHearingDate() As String
                Get
                    Return "Scheduled Hearing Date is a required field."
                End Get
            End Property

            Public Shared ReadOnly Property SelectedHearingType() As String
                Get
                    Return "Selected Hearing Type is a required field."
                End Get
            End Property

            Public Shared ReadOnly Property SelectedHearingReason() As String
                Get
                    Return "Selected Hearing Reason is a required field."
                End Get
            End Property

            ''' <summary>
            ''' Same pairing as the requested hearing date: this text covers an empty appeal date,
            ''' while AppealRequestedDateFuture covers a date that is filled in but later than the
            ''' present.
            ''' </summary>
            Public Shared ReadOnly Property AppealRequestedDate() As String
                Get
                    Return "Appeal Requested Date is a required field."
                End Get
            End Property

            Public Shared ReadOnly Property AppealRequestedDateFuture() As String
                Get
                    Return "Appeal Requested Date must not be in the future."
                End Get
            End Property

            Public Shared ReadOnly Property SelectedAppealStatus() As String
                Get
                    Return "Selected Appeal status is a required field."
                End Get
            End Property

            ''' <summary>
            ''' Unlike most texts in this class, the selection members from here down are worded as
            ''' prompts to pick an item rather than as "is a required field".
            ''' </summary>
            Public Shared ReadOnly Property VendorRepresentatives() As String
                Get
                    Return "Please select a Vendor Representative."
                End Get
            End Property

            Public Shared ReadOnly Property SelectedVendorInvestigation() As String
                Get
                    Return "Please select a Vendor Investigation."
                End Get
            End Property

            Public Shared ReadOnly Property RequiredVendorViolation() As String
                Get
                    Return "Please select a Vendor Violation."
                End Get
            End Property

            Public Shared ReadOnly Property RequiredAppealOutcome() As String
                Get
                    Return "Appeal Outcome is a required field."
                End Get
            End Property

            Public Shared ReadOnly Property RequiredEmailAddress() As String
                Get
                    Return "Email Address is a required field."
                End Get
            End Property

            ''' <summary>
            ''' NameExists is the text for a representative being added who matches one already
            ''' present.
            ''' </summary>
            Public Shared ReadOnly Property NameExists() As String
                Get
                    Return "Representative already exists."
                End Get
            End Property

            Public Shared ReadOnly Property DuplicateRepresentative() As String
                Get
                    Return "The representative has been added."
                End Get
            End Property

            ''' <summary>
            ''' The outcome date may fall on the hearing date or after it, but not before it.
            ''' </summary>
            Public Shared ReadOnly Property OutcomeDateBeforeHearingDate() As String
                Get
                    Return "Outcome Date cannot before the Hearing Date."
                End Get
            End Property

            ''' <summary>
            ''' Together with OutcomeDateBeforeHearingDate this bounds the outcome date on both
            ''' sides; for example, with a hearing on the 10th and today the 20th, an outcome on the
            ''' 9th calls for the earlier text, one on the 21st calls for this one, and any date
            ''' from the 10th to the 20th calls for neither.
            ''' </summary>
            Public Shared ReadOnly Property OutcomeDateFuture() As String
                Get
                    Return "Outcome Date must not be in the future."
                End Get
            End Property

            ''' <summary>
            ''' An appeal tied to an investigation is refused once the vendor is terminated.
            ''' </summary>
            Public Shared ReadOnly Property NoInvestigationRelatedAppealsOnTerminatedVendors() As String
                Get
                    Return "Terminated Vendors may only have non-investigation related appeals."
                End Get
            End Property

        End Class

        ''' <summary>
        ''' Provides information/success messages for vendor Appeal.
        ''' </summary>
        Partial Class InformationalMessages

            ''' <summary>
            ''' Success message for Saving Vendor Appeal.
            ''' </summary>
            Public Shared ReadOnly Property SaveSuccess() As String
                Get
                    ' SaveSuccess reports the appeal itself being saved, while HearingSaveSuccess
                    ' below reports the hearing details, so the screen can say which part was
                    ' stored.
                    Return "Vendor Appeal was saved successfully."
                End Get
            End Property

            ''' <summary>
            ''' Success message for Saving Vendor Appeal Hearing.
            ''' </summary>
            Public Shared ReadOnly Property HearingSaveSuccess() As String
                Get
                    Return "Vendor Appeal Hearing Information was saved successfully."
                End Get
            End Property

            ''' <summary>
            ''' Error message for Saving Vendor Appeal.
            ''' </summary>
            Public Shared ReadOnly Property SaveFail() As String
                Get
                    ' SaveFail carries no placeholder, so it cannot include any details of the
                    ' error; only this fixed wording reaches the user.
                    Return "Error occurred attempting to save Vendor Appeal."
                End Get
            End Property

            ''' <summary>
            ''' Confirmation message for removing Representative 
            ''' </summary>
            Public Shared ReadOnly Property RemoveRepresentative() As String
                Get
                    ' Phrased as a question, so it suits a yes/no confirmation before a
                    ' representative is taken off the appeal.
                    Return "Do you want to remove this representative?"
                End Get
            End Property
        End Class

    End Class
    Partial Class EducationalBuy

        Partial Class ValidationErrorMessages


            ''' <summary>
            ''' These texts are separate from VendorAppeal's LastName and FirstName, so the wording
            ''' on each screen can differ.
            ''' </summary>
            Public Shared ReadOnly Property LastName() As String
                Get
                    Return "Last Name is required."
                End Get
            End Property

            Public Shared ReadOnly Property FirstName() As String
                Get
                    Return "First Name is required."
                End Get
            End Property

            ''' <summary>
            ''' DateOfBirth covers an empty birth date; an entered date whose age falls outside the
            ''' allowed range uses InvalidFictionalParticipantBirthdate instead.
            ''' </summary>
            Public Shared ReadOnly Property DateOfBirth() As String
                Get
                    Return "Date of Birth is required."
                End Get
            End Property

            Public Shared ReadOnly Property FamilyID() As String
                Get
                    Return "Family ID is required."
                End Get
            End Property

            Public Shared ReadOnly Property SelectedLocalAgency() As String
                Get
                    Return "Local Agency is required."
                End Get
            End Property

            Public Shared ReadOnly Property SelectedClinic() As String
                Get
                    Return "Clinic is required."
                End Get
            End Property

            ''' <summary>
            ''' The text for a participant being created who matches one already on record.
            ''' </summary>
            Public Shared ReadOnly Property ParticipantExist() As String
                Get
                    Return "The Participant already exists."
                End Get
            End Property

            Public Shared ReadOnly Property SelectFictionalParticipant() As String
                Get
                    ' Worded as a prompt to make a choice, unlike the "is required" texts around
                    ' it.
                    Return "Please select Fictional Participant."
                End Get
            End Property

            ''' <summary>
            ''' The first and last dates to spend each have their own empty and out-of-range texts.
            ''' </summary>
            Public Shared ReadOnly Property EmptyLastDateToSpend() As String
                Get
                    Return "Last Date to Spend cannot be empty."
                End Get
            End Property

            Public Shared ReadOnly Property EmptyFirstDateToSpend() As String
                Get
                    Return "First Date to Spend cannot be empty."
                End Get
            End Property

            Public Shared ReadOnly Property LastDateToSpendTooEarly() As String
                Get
                    Return "Last Date to Spend cannot be empty."
                End Get
            End Property

            ''' <summary>
            ''' Neither out-of-range text has a placeholder, so unlike
            ''' InvalidFictionalParticipantBirthdate the message cannot state the allowed dates; any
            ''' bounds must be shown to the user some other way.
            ''' </summary>
            Public Shared ReadOnly Property FirstDateToSpendOutOfRange() As String
                Get
                    Return "First Date to Spend out of range."
                End Get
            End Property

            Public Shared ReadOnly Property LastDateToSpendOutOfRange() As String
                Get
                    Return "Last Date to Spend out of range."
                End Get
            End Property

            Public Shared ReadOnly Property Gender() As String
                Get
                    Return "Gender is required"
                End Get
            End Property

            ''' <summary>
            ''' {0} and {1} are the lowest and highest allowed ages. For example, String.Format with
            ''' 1 and 5 ends in "(Age must be between 1 and 5)."
            ''' </summary>
            Public Shared ReadOnly Property InvalidFictionalParticipantBirthdate() As String
                Get
                    ' The text has two placeholders, so String.Format must get at least two
                    ' arguments or it throws FormatException; shown without String.Format, the
                    ' braces would reach the user as written.
                    Return "Please enter valid Date of Birth for Fictional Participant (Age must be between {0} and {1})."
                End Get
            End Property

        End Class


        ''' <summary>
        ''' Provides information/success messages for Create Fictional Participant.
        ''' </summary>
        Partial Class InformationalMessages

            ''' <summary>
            ''' Success message for Saving Fictional Participant wizard.
            ''' </summary>
            Public Shared ReadOnly Property SaveSuccess() As String
                Get
                    ' These members share names with VendorAppeal.InformationalMessages, so the
                    ' enclosing class in the qualified path decides whether the appeal wording or
                    ' the fictional participant wording appears.
                    Return "Fictional Participant information was saved successfully."
                End Get
            End Property

            ''' <summary>
            ''' Error message for Saving Fictional Participant wizard.
            ''' </summary>
            Public Shared ReadOnly Property SaveFail() As String
                Get
                    Return "Error occurred attempting to save Fictional Participant information."
                End Get
            End Property


        End Class


    End Class
End Class
