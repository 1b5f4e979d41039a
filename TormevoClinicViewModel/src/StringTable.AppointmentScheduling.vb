' Holds the fixed user-facing text of the clinic screens as Shared ReadOnly String properties,
' grouped in nested classes by screen and then by kind of message: validation errors, information,
' prompts, status text and labels. A caller reads a message by its full path, such as
' StringTable.Appointment.Scheduling.CancelAppointments.InformationMessages.SaveSuccess, without
' creating any object. Each getter only returns a string literal, so there is no shared state and
' no required call order. The nesting is the only thing that keeps the many same-named members
' apart. Names like ValidationErrorMessages, SaveSuccess, AtleastSelectOne, IndividualRequired and
' ClassEnded recur under different parents with different text. Texts containing {0}-style
' placeholders are .NET composite format strings and need matching arguments before display; the
' rest are complete sentences or short labels.
Partial Public Class StringTable
    Partial Public Class Appointment
        Partial Public Class Scheduling
            Partial Public Class AppointmentAvailabilitySearch
                Partial Public Class InformationalMessages
                    ''' <summary>
                    ''' The returned sentence ends with the exact wording of NoAppointmentsNeeded
                    ''' below. If one of these two texts is edited, check the other so the shared
                    ''' part still reads the same.
                    ''' </summary>
                    Public Shared ReadOnly Property FamilySelectedSuccessfullyButNoAppointmentsNeeded As String
                        Get
                            Return "Family has been selected successfully. No appointments are needed at this time."
                        End Get
                    End Property

                    ''' <summary>
                    ''' Plain form of the message above, without the family confirmation. Both
                    ''' return complete sentences with no placeholders, so they can be shown without
                    ''' formatting.
                    ''' </summary>
                    Public Shared ReadOnly Property NoAppointmentsNeeded As String
                        Get
                            Return "No appointments are needed at this time."
                        End Get
                    End Property
                End Class
                ''' <summary>
                ''' This ValidationErrorMessages belongs to the availability search form. Classes
                ''' with the same name sit under AppointmentTypeSearchFilter,
                ''' QuickAppointmentScheduling, Scheduling and many other groups. If code imports
                ''' two of these parent classes, the short name becomes ambiguous and must be
                ''' qualified.
                ''' </summary>
                Public Class ValidationErrorMessages
                    Public Shared ReadOnly Property DaysOfWeekRequired As String
                        Get
                            ' The wording asks for at least one weekday, so the failing case it
                            ' describes is an empty weekday selection.
                            Return "At least one week day (Day of Week) should be selected."
                        End Get
                    End Property
                    Public Shared ReadOnly Property ClinicRequired As String
                        Get
                            Return "Clinic is required."
                        End Get
                    End Property
                    ''' <summary>
                    ''' Like DaysOfWeekRequired, this text describes a rule of at least one. It
                    ''' differs from the singular AppointmentTypeRequired in the filter group below,
                    ''' which concerns a single entry.
                    ''' </summary>
                    Public Shared ReadOnly Property AppointmentTypesRequired As String
                        Get
                            Return "At least one Appointment Type is required."
                        End Get
                    End Property
                End Class

                ''' <summary>
                ''' Has no text of its own at this level. It only wraps a deeper
                ''' ValidationErrorMessages whose texts concern one pairing of an Individual with an
                ''' Appointment Type: its duration, its count and duplicates.
                ''' </summary>
                Public Class AppointmentTypeSearchFilter
                    Public Class ValidationErrorMessages
                        ''' <summary>
                        ''' The returned text is "Individual is required." The Scheduling-level
                        ''' IndividualRequired returns the longer "Individual is required for an
                        ''' appointment." Choosing the wrong path still compiles, but it changes
                        ''' what the user sees.
                        ''' </summary>
                        Public Shared ReadOnly Property IndividualRequired As String
                            Get
                                Return "Individual is required."
                            End Get
                        End Property
                        Public Shared ReadOnly Property AppointmentTypeRequired As String
                            Get
                                Return "Appointment Type is required."
                            End Get
                        End Property
                        ''' <summary>
                        ''' The text names the field Appointment Duration, although the property
                        ''' name says Time. Search by the text, not the name, when tracing which
                        ''' screen field this refers to.
                        ''' </summary>
                        Public Shared ReadOnly Property AppointmentTimeRequired As String
                            Get
                                Return "Appointment Duration is required."
                            End Get
                        End Property
                        Public Shared ReadOnly Property NumberOfAppointmentTypesZeroCheck As String
                            Get
                                Return "Number of Appointments should be greater than one."
                            End Get
                        End Property
                        ''' <summary>
                        ''' Its meaning is close to the Scheduling-level
                        ''' DuplicateAppointmentTypeAndIndividualRequired, but the wording differs:
                        ''' "was selected" here, "found" there. The two are separate literals and do
                        ''' not change together.
                        ''' </summary>
                        Public Shared ReadOnly Property DuplicateAppointmentTypeCheck As String
                            Get
                                Return "Multiple Individual and Appointment Type combination was selected."
                            End Get
                        End Property
                    End Class

                End Class

                ''' <summary>
                ''' Splits its texts into booking outcomes (InformationMessages) and scheduling rule
                ''' messages (ValidationErrorMessages). Most of the rule messages carry a {0}
                ''' placeholder for whoever the appointment is for.
                ''' </summary>
                Public Class QuickAppointmentScheduling
                    Public Class InformationMessages

                        ''' <summary>
                        ''' Tells the user that none of the appointments were booked and invites a
                        ''' retry. UnexpectedBookFailure below gives the same outcome without naming
                        ''' a time clash as the cause.
                        ''' </summary>
                        Public Shared ReadOnly Property ConcurrencyBookFailure As String
                            Get
                                Return "Appointment time has already been used. No appointments are booked, please try again."
                            End Get
                        End Property

                        Public Shared ReadOnly Property UnexpectedBookFailure As String
                            Get
                                Return "No appointments are booked due to unexpected error, please try again."
                            End Get
                        End Property
                        ''' <summary>
                        ''' Points the user to another screen by its name inside the text. The
                        ''' literal has no placeholder, so it can be shown as it stands.
                        ''' </summary>
                        Public Shared ReadOnly Property NoAvailabilityFound As String
                            Get
                                Return "No availability found, please try using the Clinic Master Calendar."
                            End Get
                        End Property

                    End Class
                    Public Class ValidationErrorMessages

                        ''' <summary>
                        ''' Composite format string with one placeholder. For example,
                        ''' String.Format(SubsequentCertificationRule, "Participant 1") gives
                        ''' "Cannot schedule subsequent certification appointment for Participant 1.
                        ''' Participant needs to be certified at least once." Shown unformatted, the
                        ''' literal braces "{0}" appear in the message.
                        ''' </summary>
                        Public Shared ReadOnly Property SubsequentCertificationRule As String
                            Get
                                Return "Cannot schedule subsequent certification appointment for {0}. Participant needs to be certified at least once."
                            End Get
                        End Property
                        ''' <summary>
                        ''' Same single-placeholder shape as SubsequentCertificationRule. It covers
                        ''' the opposite case, where the participant already has a certification,
                        ''' and its second sentence asks for a different appointment type.
                        ''' </summary>
                        Public Shared ReadOnly Property InitialCertificationRule As String
                            Get
                                Return "Cannot schedule initial certification appointment for {0}. Particpant is already certified, please select a different appointment type."
                            End Get
                        End Property
                        ''' <summary>
                        ''' One placeholder, filled with who the food issuance appointment is for.
                        ''' The second sentence gives the reason as a pending certification need.
                        ''' </summary>
                        Public Shared ReadOnly Property FoodBenefitsRule As String
                            Get
                                Return "Cannot schedule food issuance appointment for {0}. Participant currently needs to be certified."
                            End Get
                        End Property
                        ''' <summary>
                        ''' Has two placeholders. Formatting with ("Participant 1", "Nutrition
                        ''' Education") gives "...for Participant 1. Participant currently has a
                        ''' conflicting Nutrition Education appointment." Passing only one argument
                        ''' makes String.Format throw a FormatException, because index 1 has no
                        ''' matching argument.
                        ''' </summary>
                        Public Shared ReadOnly Property AppointmentConflict As String
                            Get
                                Return "Cannot schedule appointment for {0}. Participant currently has a conflicting {1} appointment."
                            End Get
                        End Property

                        ''' <summary>
                        ''' This ClassEnded takes a {0} placeholder. The ClassEnded under
                        ''' NutritionEducationClassSchedule has none. If the wrong one is formatted
                        ''' with an argument, String.Format ignores the extra argument instead of
                        ''' failing, so the mix-up passes without error.
                        ''' </summary>
                        Public Shared ReadOnly Property ClassEnded As String
                            Get
                                Return "Cannot schedule Nutrition Education appointment for {0}. The class has ended or is already in progress."
                            End Get
                        End Property
                    End Class
                End Class

            End Class
            ''' <summary>
            ''' Holds a single validation text for the class search. Unlike the other groups, it has
            ''' no information messages.
            ''' </summary>
            Public Class NutritionEducationClassSearch
                Public Class ValidationErrorMessages
                    Public Shared ReadOnly Property EducationTopicRequired As String
                        Get
                            Return "Please select Education Topic."
                        End Get
                    End Property
                End Class
            End Class
            Public Class PendingList
                Public Class ValidationErrorMessages
                    ''' <summary>
                    ''' The text allows either field to satisfy the rule, so the failing case it
                    ''' describes is when both Reason and Comment are empty.
                    ''' </summary>
                    Public Shared ReadOnly Property ReasonorCommentRequired As String
                        Get
                            Return "Either Reason or Comment is required."
                        End Get
                    End Property
                End Class
                ''' <summary>
                ''' Save, remove and clear outcomes come in success/failure pairs. Only Remove and
                ''' RemoveFail take a placeholder.
                ''' </summary>
                Public Class InformationMessages
                    Public Shared ReadOnly Property SaveSuccess As String
                        Get
                            Return "Out of Order Pending List was saved successfully."
                        End Get
                    End Property
                    Public Shared ReadOnly Property SaveFail As String
                        Get
                            Return "Error while saving Out of Order Pending List."
                        End Get
                    End Property
                    ''' <summary>
                    ''' One placeholder at the start. For example, formatting with "Participant 1"
                    ''' gives "Participant 1 was removed successfully from Pending List."
                    ''' </summary>
                    Public Shared ReadOnly Property Remove As String
                        Get
                            Return "{0} was removed successfully from Pending List."
                        End Get
                    End Property
                    ''' <summary>
                    ''' Failure counterpart of Remove with the same single placeholder. A caller can
                    ''' pass the same argument to whichever of the two applies.
                    ''' </summary>
                    Public Shared ReadOnly Property RemoveFail As String
                        Get
                            Return "Error while removing {0} from Pending List."
                        End Get
                    End Property
                    ''' <summary>
                    ''' Despite the property name Deleted, the text speaks of clearing the whole
                    ''' list. No placeholder, since it names no single entry.
                    ''' </summary>
                    Public Shared ReadOnly Property Deleted As String
                        Get
                            Return "Pending List was cleared successfully."
                        End Get
                    End Property
                    Public Shared ReadOnly Property DeleteFail As String
                        Get
                            Return "Error while Clearing Pending List."
                        End Get
                    End Property
                End Class
            End Class

            ''' <summary>
            ''' Holds the texts for cancelling appointments. Its AtleastSelectOne shares a name with
            ''' the one under ExportAndImport.Importing, but the text is different.
            ''' </summary>
            Public Class CancelAppointments
                Public Class ValidationErrorMessages
                    ''' <summary>
                    ''' Short field-level text. The Scheduling-level
                    ''' AppointmentCancellationReasonRequired gives a different, fuller wording for
                    ''' the same missing reason.
                    ''' </summary>
                    Public Shared ReadOnly Property AppointmentCancelReason As String
                        Get
                            Return "Cancel Reason is required."
                        End Get
                    End Property
                    Public Shared ReadOnly Property AtleastSelectOne As String
                        Get
                            Return "Please select at least one appointment to cancel."
                        End Get
                    End Property
                End Class
                Public Class InformationMessages
                    Public Shared ReadOnly Property SaveSuccess As String
                        Get
                            Return "Selected appointment(s) was cancelled successfully."
                        End Get
                    End Property
                    ''' <summary>
                    ''' A staff event success message kept in the appointment cancellation group,
                    ''' not in the StaffEvent class further down. Look here when changing staff
                    ''' event cancel texts.
                    ''' </summary>
                    Public Shared ReadOnly Property SaveSuccessStaffEvent As String
                        Get
                            Return "Staff Event was cancelled successfully."
                        End Get
                    End Property
                    Public Shared ReadOnly Property CancelConfirmation As String
                        Get
                            Return "Are you sure you want to cancel the selected appointment(s)?"
                        End Get
                    End Property
                    ''' <summary>
                    ''' Repeats CancelConfirmation word for word and adds a second sentence asking
                    ''' for a reason. Keep the two in step if the shared question is reworded.
                    ''' </summary>
                    Public Shared ReadOnly Property CancelConfirmationWithReason As String
                        Get
                            Return "Are you sure you want to cancel the selected appointment(s)? If yes, please select a reason and proceed."
                        End Get
                    End Property
                End Class
            End Class

            ''' <summary>
            ''' The largest group. Besides attendee and class texts, its InformationMessages also
            ''' hold rules for rescheduling or cancelling appointments, classes and staff events, so
            ''' some messages about other screens live here.
            ''' </summary>
            Public Class NutritionEducationClassSchedule
                Public Class ValidationErrorMessages
                    ''' <summary>
                    ''' Each of these four validation texts is a complete sentence with no
                    ''' placeholder.
                    ''' </summary>
                    Public Shared ReadOnly Property FamilyExists As String
                        Get
                            Return "Selected Family was already in Attendees List."
                        End Get
                    End Property
                    Public Shared ReadOnly Property CategoryEligible As String
                        Get
                            Return "Selected family is categorically ineligible to attend this class."
                        End Get
                    End Property
                    Public Shared ReadOnly Property ClassEligible As String
                        Get
                            Return "Selected family is ineligible to attend this class."
                        End Get
                    End Property
                    Public Shared ReadOnly Property ClassEnded As String
                        Get
                            Return "This Nutrition Education class has ended or is already in progress."
                        End Get
                    End Property
                End Class

                ''' <summary>
                ''' Mixes outcome messages, yes/no confirmations and rule messages in one class.
                ''' Several of these take a class or family name as {0}.
                ''' </summary>
                Public Class InformationMessages
                    Public Shared ReadOnly Property SaveSuccess As String
                        Get
                            Return "Attendee(s) was saved successfully."
                        End Get
                    End Property
                    Public Shared ReadOnly Property SaveFail As String
                        Get
                            Return "Error while saving Attendee(s)."
                        End Get
                    End Property
                    Public Shared ReadOnly Property ClassScheduleSuccess As String
                        Get
                            Return "Nutrition Education Class was scheduled successfully."
                        End Get
                    End Property
                    Public Shared ReadOnly Property ClassScheduleFail As String
                        Get
                            Return "Error while scheduling Nutrition Education Class."
                        End Get
                    End Property
                    ''' <summary>
                    ''' One placeholder, filled with the class name. For example, "Morning Class"
                    ''' gives "Attendee(s) was scheduled/completed successfully for Morning Class
                    ''' class." The literal already ends with the word "class".
                    ''' </summary>
                    Public Shared ReadOnly Property SaveCompleteSuccess As String
                        Get
                            Return "Attendee(s) was scheduled/completed successfully for {0} class."
                        End Get
                    End Property
                    ''' <summary>
                    ''' Combines the IssueSuccess sentence and the SaveCompleteSuccess sentence in
                    ''' one literal with a single {0}. Edits to either of those texts need the same
                    ''' edit here to stay consistent.
                    ''' </summary>
                    Public Shared ReadOnly Property SaveAndIssueSuccess As String
                        Get
                            Return "Food Instruments were sent to printer successfully and Attendee(s) was scheduled/completed successfully for {0} class."
                        End Get
                    End Property
                    Public Shared ReadOnly Property IssueSuccess As String
                        Get
                            Return "Food Instruments were sent to printer successfully."
                        End Get
                    End Property
                    ''' <summary>
                    ''' Both this and FormulaInventoryIssueFailed refer to "at least one family"
                    ''' without a placeholder, so they never name which families were affected.
                    ''' </summary>
                    Public Shared ReadOnly Property ConcurrentIssueFailed As String
                        Get
                            Return "Another user has already issued benefits to at least one family."
                        End Get
                    End Property
                    Public Shared ReadOnly Property FormulaInventoryIssueFailed As String
                        Get
                            Return "Formula inventory was not sufficient for the issuance to at least one family. Please try again later."
                        End Get
                    End Property
                    ''' <summary>
                    ''' Reads as a follow-on sentence, since "the affected families" refers back to
                    ''' families mentioned in an earlier message.
                    ''' </summary>
                    Public Shared ReadOnly Property SaveAborted As String
                        Get
                            Return "The save operation for the affected families was aborted and this screen will be refreshed."
                        End Get
                    End Property
                    Public Shared ReadOnly Property RemoveFamilyAttendeesConfirmation As String
                        Get
                            Return "Are you sure you want to remove selected Family from the class?"
                        End Get
                    End Property
                    ''' <summary>
                    ''' A confirmation for cancelling one family's class. Do not confuse it with
                    ''' CancelClassConfirmation below, which cancels the whole class and names it
                    ''' through {0}.
                    ''' </summary>
                    Public Shared ReadOnly Property CancelAllFamilyAttendeesConfirmation As String
                        Get
                            Return "Are you sure you want to cancel selected class for the family?"
                        End Get
                    End Property
                    Public Shared ReadOnly Property CloseClassConfirmation As String
                        Get
                            Return "Are you sure you want to Close the class?"
                        End Get
                    End Property
                    ''' <summary>
                    ''' The placeholder comes first. Formatting with "Morning" gives "Morning Class
                    ''' was closed successfully."
                    ''' </summary>
                    Public Shared ReadOnly Property SaveCloseSuccess As String
                        Get
                            Return "{0} Class was closed successfully."
                        End Get
                    End Property
                    Public Shared ReadOnly Property SaveCloseFail As String
                        Get
                            Return "Error while closing the Class."
                        End Get
                    End Property
                    ''' <summary>
                    ''' The {0} sits inside parentheses. Formatting with "Family 12" gives
                    ''' "...selected family (Family 12) was removed from class successfully."
                    ''' </summary>
                    Public Shared ReadOnly Property RemoveAttendeesSuccess As String
                        Get
                            Return "All the attendees of selected family ({0}) was removed from class successfully."
                        End Get
                    End Property
                    Public Shared ReadOnly Property RemoveAttendeesFail As String
                        Get
                            Return "Error while removing attendees of selected Family ({0}) from class."
                        End Get
                    End Property
                    Public Shared ReadOnly Property ClassFull As String
                        Get
                            Return "Selected Class has reached Maximum Capacity."
                        End Get
                    End Property
                    ''' <summary>
                    ''' One placeholder inside parentheses for the class. It is the prompt for
                    ''' cancelling a whole class, not one family's attendance.
                    ''' </summary>
                    Public Shared ReadOnly Property CancelClassConfirmation As String
                        Get
                            Return "Are you sure you want to cancel selected Class ({0})?"
                        End Get
                    End Property
                    ''' <summary>
                    ''' The literal ends with a colon and no list. It reads as complete only when
                    ''' the family names are shown after it.
                    ''' </summary>
                    Public Shared ReadOnly Property AlreadyClassHasFamilys As String
                        Get
                            Return "Selected class ({0}) cannot be cancelled because the following family(s) are already associated:"
                        End Get
                    End Property
                    ''' <summary>
                    ''' Its {0} is also the class, in parentheses. It covers a class that cannot be
                    ''' cancelled because it is already closed.
                    ''' </summary>
                    Public Shared ReadOnly Property CloseClassNotification As String
                        Get
                            Return "You cannot cancel selected class ({0}) as this was already closed."
                        End Get
                    End Property
                    Public Shared ReadOnly Property AtLeastOneAppointmentRequiredToReschedule As String
                        Get
                            Return "Please select at least one Appointment to reschedule."
                        End Get
                    End Property
                    Public Shared ReadOnly Property AtLeastOneAppointmentRequiredToCancel As String
                        Get
                            Return "Please select at least one Appointment to cancel."
                        End Get
                    End Property
                    ''' <summary>
                    ''' This and MixedEventsAppointmentCancelAction reject classes or meetings in
                    ''' the same action. They differ only in the verb, reschedule or cancel.
                    ''' </summary>
                    Public Shared ReadOnly Property MixedEventsAppointmentRescheduleAction As String
                        Get
                            Return "You cannot reschedule a Class or Meeting using this Functionality."
                        End Get
                    End Property
                    Public Shared ReadOnly Property MixedEventsAppointmentCancelAction As String
                        Get
                            Return "You cannot cancel a Class or Meeting using this Functionality."
                        End Get
                    End Property

                    Public Shared ReadOnly Property AtLeastOneClassRequiredToCancel As String
                        Get
                            Return "Please select at least one Nutrition Education Class to cancel."
                        End Get
                    End Property

                    ''' <summary>
                    ''' The three staff event cancel texts from here down sit in the class schedule
                    ''' group. Related staff event texts also appear under CancelAppointments and
                    ''' StaffEvent.
                    ''' </summary>
                    Public Shared ReadOnly Property StaffEventCancelActionConfirmation As String
                        Get
                            Return "Are you sure you want to cancel selected Staff Event(s)?"
                        End Get
                    End Property
                    Public Shared ReadOnly Property AtLeastOneStaffEventRequiredToCancel As String
                        Get
                            Return "Please select at least one Staff Event to cancel."
                        End Get
                    End Property
                    Public Shared ReadOnly Property StaffEventCancelActionUnExpectedError As String
                        Get
                            Return "Unknown error occurred while cancelling the Staff Events."
                        End Get
                    End Property

                End Class
            End Class

            ''' <summary>
            ''' Sits directly under Scheduling rather than under a screen group. Its
            ''' IndividualRequired and duplicate-combination texts are worded differently from the
            ''' same-purpose ones in AppointmentTypeSearchFilter.
            ''' </summary>
            Public Class ValidationErrorMessages
                Public Shared ReadOnly Property AppointmentCancellationReasonRequired As String
                    Get
                        Return "Please select an appropriate cancellation reason."
                    End Get
                End Property
                Public Shared ReadOnly Property ContactMethodRequired As String
                    Get
                        Return "Contact Method is a required field."
                    End Get
                End Property
                ''' <summary>
                ''' Sister text of AppointmentCancellationReasonRequired, with reschedule in place
                ''' of cancellation.
                ''' </summary>
                Public Shared ReadOnly Property AppointmentRescheduleReasonRequired As String
                    Get
                        Return "Please select an appropriate reschedule reason."
                    End Get
                End Property
                Public Shared ReadOnly Property IndividualRequired As String
                    Get
                        Return "Individual is required for an appointment."
                    End Get
                End Property
                Public Shared ReadOnly Property DuplicateAppointmentTypeAndIndividualRequired As String
                    Get
                        Return "More than one Individual and Appointment Type combination found."
                    End Get
                End Property
            End Class

            ''' <summary>
            ''' The property names in this class are mostly bare field names such as Clinic, Subject
            ''' and Location, not ...Required names. The name alone does not tell whether a text is
            ''' about a missing value or an invalid one.
            ''' </summary>
            Public Class StaffEvent
                Public Class ValidationErrorMessages
                    Public Shared ReadOnly Property Clinic As String
                        Get
                            Return "Clinic is a required field."
                        End Get
                    End Property

                    ''' <summary>
                    ''' The property is named Subject, but the text calls the field Title. The user
                    ''' sees "Title".
                    ''' </summary>
                    Public Shared ReadOnly Property Subject As String
                        Get
                            Return "Title is a required field."
                        End Get
                    End Property

                    Public Shared ReadOnly Property EventDate As String
                        Get
                            Return "Event Date is a required field."
                        End Get
                    End Property

                    Public Shared ReadOnly Property TrainingType As String
                        Get
                            Return "Training Type is a required field."
                        End Get
                    End Property

                    ''' <summary>
                    ''' The text rejects only dates earlier than today, so by this wording an event
                    ''' on today's date is acceptable.
                    ''' </summary>
                    Public Shared ReadOnly Property InvalidEventDate As String
                        Get
                            Return "Event Date cannot be earlier than today."
                        End Get
                    End Property

                    Public Shared ReadOnly Property Capacity As String
                        Get
                            Return "Capacity is a required field."
                        End Get
                    End Property

                    Public Shared ReadOnly Property MaximumCapacity As String
                        Get
                            Return "Maximum Capacity is a required field."
                        End Get
                    End Property

                    ''' <summary>
                    ''' By this wording, equality passes: a capacity of 10 with a maximum of 10 is
                    ''' allowed, while a maximum of 9 is not.
                    ''' </summary>
                    Public Shared ReadOnly Property InvalidMaximumCapacity As String
                        Get
                            Return "Maximum Capacity should be greater than or equal to the capacity."
                        End Get
                    End Property

                    ''' <summary>
                    ''' "Less than" in this text rejects a staff count equal to the maximum
                    ''' capacity. SelectedStaffCountExceedsMaxCapacity below says "cannot exceed",
                    ''' which allows equality. For 10 staff and a maximum of 10, the two wordings
                    ''' give different answers.
                    ''' </summary>
                    Public Shared ReadOnly Property InvalidStaffCount As String
                        Get
                            Return "Selected staff count should be less than the maximum capacity."
                        End Get
                    End Property

                    Public Shared ReadOnly Property Staff As String
                        Get
                            Return "Please assign at least one staff."
                        End Get
                    End Property

                    Public Shared ReadOnly Property Location As String
                        Get
                            Return "Location is a required field."
                        End Get
                    End Property

                    Public Shared ReadOnly Property OtherLocation As String
                        Get
                            Return "Other Location is a required field."
                        End Get
                    End Property

                    ''' <summary>
                    ''' Takes four placeholders, for example ("Room A", "9:00", "10:00", "Monday")
                    ''' giving "Room A is not available from 9:00 to 10:00 on Monday." Fewer than
                    ''' four arguments makes String.Format throw a FormatException.
                    ''' </summary>
                    Public Shared ReadOnly Property ResourceNotAvailable As String
                        Get
                            Return "{0} is not available from {1} to {2} on {3}."
                        End Get
                    End Property

                    ''' <summary>
                    ''' Takes six placeholders: the first four match ResourceNotAvailable, then {4}
                    ''' is the kind of conflicting item and {5} its name in parentheses. For
                    ''' example, a trailing ("class", "Intro") yields "Conflicts with existing class
                    ''' (Intro)." Every index up to 5 needs an argument.
                    ''' </summary>
                    Public Shared ReadOnly Property StaffNotAvailable As String
                        Get
                            Return "{0} is not available from {1} to {2} on {3}. Conflicts with existing {4} ({5})."
                        End Get
                    End Property

                    ''' <summary>
                    ''' The vendor version below uses the same "cannot exceed" wording, so equality
                    ''' is allowed for both counts.
                    ''' </summary>
                    Public Shared ReadOnly Property SelectedStaffCountExceedsMaxCapacity As String
                        Get
                            Return "Selected staff count cannot exceed maximum capacity."
                        End Get
                    End Property

                    Public Shared ReadOnly Property LocalAgency As String
                        Get
                            Return "Local Agency is a required field."
                        End Get
                    End Property

                    Public Shared ReadOnly Property SelectedVendorCountExceedsMaxCapacity As String
                        Get
                            Return "Selected vendor count cannot exceed maximum capacity."
                        End Get
                    End Property

                    Public Shared ReadOnly Property EventTrainer As String
                        Get
                            Return "Event Trainer is a required field."
                        End Get
                    End Property

                    Public Shared ReadOnly Property EventOwner As String
                        Get
                            Return "Event Owner is a required field."
                        End Get
                    End Property

                    ''' <summary>
                    ''' Unlike the "required field" texts around it, this states that the chosen
                    ''' criteria produced no vendors. It has no placeholder for the criteria.
                    ''' </summary>
                    Public Shared ReadOnly Property VendorInvitees As String
                        Get
                            Return "No vendors can be scheduled based on the criteria specified."
                        End Get
                    End Property
                End Class

                Public Class InformationMessages
                    Public Shared ReadOnly Property StaffEventSaveSuccess As String
                        Get
                            Return "Staff Event was scheduled successfully."
                        End Get
                    End Property
                End Class
            End Class

            ''' <summary>
            ''' Its ValidationErrorMessages also holds a yes/no confirmation and an error text, not
            ''' only validation failures.
            ''' </summary>
            Public Class StaffTrainingEvent
                Public Class ValidationErrorMessages
                    Public Shared ReadOnly Property UserNotAvailable As String
                        Get
                            Return "The selected User is not available at the this location."
                        End Get
                    End Property

                    Public Shared ReadOnly Property UserAlreadyScheduled As String
                        Get
                            Return "The selected User is already scheduled to attend this class."
                        End Get
                    End Property

                    Public Shared ReadOnly Property TrainingTypeDoesNotMatch As String
                        Get
                            Return "The Training Type does not match with the selected User Training Type to be scheduled."
                        End Get
                    End Property

                    ''' <summary>
                    ''' A confirmation question kept in the validation class. Look here, not in
                    ''' InformationMessages, when changing the cancel prompt.
                    ''' </summary>
                    Public Shared ReadOnly Property CancelStaffTrainingEventsConfirmation As String
                        Get
                            Return "Are you sure you want to cancel the Training Event?"
                        End Get
                    End Property

                    Public Shared ReadOnly Property MinStaffTrainingEventRequired As String
                        Get
                            Return "Please select at least one Training Event."
                        End Get
                    End Property

                    Public Shared ReadOnly Property UnknownError As String
                        Get
                            Return "Unknown error occurred while cancelling the selected Training Event."
                        End Get
                    End Property
                End Class

                Public Class InformationMessages
                    ''' <summary>
                    ''' InformationTitle, ConfirmationTitle and ErrorTitle return single words
                    ''' rather than sentences, unlike the other messages in this group.
                    ''' </summary>
                    Public Shared ReadOnly Property InformationTitle As String
                        Get
                            Return "Information"
                        End Get
                    End Property

                    Public Shared ReadOnly Property ConfirmationTitle As String
                        Get
                            Return "Confirmation"
                        End Get
                    End Property

                    Public Shared ReadOnly Property ErrorTitle As String
                        Get
                            Return "Error"
                        End Get
                    End Property

                    ''' <summary>
                    ''' One placeholder for a count. Formatting with 3 gives "3 Training Event(s)
                    ''' found." The "(s)" wording covers one or many, so no separate singular text
                    ''' exists.
                    ''' </summary>
                    Public Shared ReadOnly Property TrainingEventsFound As String
                        Get
                            Return "{0} Training Event(s) found."
                        End Get
                    End Property

                    Public Shared ReadOnly Property TrainingEventSaved As String
                        Get
                            Return "Training Event saved successfully."
                        End Get
                    End Property

                    Public Shared ReadOnly Property TrainingEventCancelled As String
                        Get
                            Return "Training Event cancelled successfully."
                        End Get
                    End Property
                End Class
            End Class

            ''' <summary>
            ''' Its texts each block turning off a slot setting because existing appointments depend
            ''' on it.
            ''' </summary>
            Public Class EditMasterCalendarSlotDetails
                Public Class ValidationErrorMessages
                    ''' <summary>
                    ''' The {0} sits inside parentheses and is meant to hold a list of languages.
                    ''' For example, "Spanish, French" gives "...language(s) (Spanish, French) can't
                    ''' be removed...".
                    ''' </summary>
                    Public Shared ReadOnly Property LanguageConflict As String
                        Get
                            Return "The following langauge(s) ({0}) can't be removed because of their usage in one or more appointments."
                        End Get
                    End Property
                    ''' <summary>
                    ''' The "set to false" wording refers to a yes/no slot setting.
                    ''' CanHandleHighRiskConflictWithExistingAppointments below follows the same
                    ''' pattern for high risk bookings.
                    ''' </summary>
                    Public Shared ReadOnly Property CanBeBookedOnlineConflictWithExistingAppointments As String
                        Get
                            Return "The value can't be set to false because there are appointments booked online using the same slot."
                        End Get
                    End Property
                    Public Shared ReadOnly Property CanHandleHighRiskConflictWithExistingAppointments As String
                        Get
                            Return "The value can't be set to false because there are high risk appointments booked using the same slot."
                        End Get
                    End Property
                End Class
            End Class

            ''' <summary>
            ''' Its slot rule texts cover clinic hours, overlap with existing slots, overbooking
            ''' without a regular slot, and overbooking combined with open access.
            ''' </summary>
            Public Class AddMasterCalendarSlot
                Public Class ValidationErrorMessages
                    Public Shared ReadOnly Property HoursOfOperationConflict As String
                        Get
                            Return "Slot can not be added outside clinic hours of operation."
                        End Get
                    End Property

                    ''' <summary>
                    ''' One placeholder, and no closing period in the literal, unlike most texts
                    ''' here. Formatting with "Monday" gives "Defined Slot is conflicting with
                    ''' existing slots for Monday".
                    ''' </summary>
                    Public Shared ReadOnly Property ConflictWithExistingSlots As String
                        Get
                            Return "Defined Slot is conflicting with existing slots for {0}"
                        End Get
                    End Property

                    Public Shared ReadOnly Property OverbookingConflictWithExistingSlots As String
                        Get
                            Return "Overbooking slot can not be added when there is no regular slot defined."
                        End Get
                    End Property

                    Public Shared ReadOnly Property OverbookingAndOpenAccessConflict As String
                        Get
                            Return "Both overbooking and open access can not be defined for the same slot."
                        End Get
                    End Property
                End Class
            End Class
        End Class

        ''' <summary>
        ''' Has no texts of its own. It only wraps Importing, which holds the template import
        ''' messages.
        ''' </summary>
        Public Class ExportAndImport
            Public Class Importing
                Public Class ValidationErrorMessages
                    Public Shared ReadOnly Property TemplateType As String
                        Get
                            Return "Template/Appointment Type is required."
                        End Get
                    End Property

                    Public Shared ReadOnly Property SelectDestinationClinic As String
                        Get
                            Return "Destination Clinic is required."
                        End Get
                    End Property

                    Public Shared ReadOnly Property SelectSourceClinic As String
                        Get
                            Return "Source Clinic is required."
                        End Get
                    End Property

                    ''' <summary>
                    ''' Shares its name with
                    ''' CancelAppointments.ValidationErrorMessages.AtleastSelectOne but asks for a
                    ''' template or appointment type instead of an appointment. The full path
                    ''' decides which text appears.
                    ''' </summary>
                    Public Shared ReadOnly Property AtleastSelectOne As String
                        Get
                            Return "Please select at least one template from the List of Templates OR Appointment Type to import."
                        End Get
                    End Property

                    ''' <summary>
                    ''' The rule as worded fails when the source and destination clinics are the
                    ''' same. It sits next to the two "clinic is required" texts.
                    ''' </summary>
                    Public Shared ReadOnly Property SameAsClinic As String
                        Get
                            Return "Destination Clinic should not be same as Source Clinic."
                        End Get
                    End Property

                    Public Shared ReadOnly Property MapAllAppointmentTypes As String
                        Get
                            Return "Please map all Appointment Types."
                        End Get
                    End Property
                End Class
                Public Class InformationMessages
                    Public Shared ReadOnly Property SaveSuccess As String
                        Get
                            Return "Selected template(s) was imported successfully."
                        End Get
                    End Property
                    Public Shared ReadOnly Property SaveFail As String
                        Get
                            Return "Error while importing template(s)."
                        End Get
                    End Property
                End Class
            End Class
        End Class

        ''' <summary>
        ''' Spells its information group InformationalMessages, as AppointmentAvailabilitySearch and
        ''' MarkAsUnavailable do, while most other groups use InformationMessages. References must
        ''' use the spelling found under each parent.
        ''' </summary>
        Public Class ClinicDefaultSettings
            Public Class ValidationErrorMessages
                Public Shared ReadOnly Property RequiredWeekStartsOn As String
                    Get
                        Return "Please select a Week Starts On day."
                    End Get
                End Property
                Public Shared ReadOnly Property RequiredWeekDays As String
                    Get
                        Return "Please select Default Working Days."
                    End Get
                End Property
                Public Shared ReadOnly Property RequiredClinicDefaultHoursOfOperation As String
                    Get
                        Return "Please enter Hours of Operation."
                    End Get
                End Property
                ''' <summary>
                ''' The rule as worded is about two or more holidays sharing one Holiday Date, not
                ''' about holiday names.
                ''' </summary>
                Public Shared ReadOnly Property DuplicateHolidays As String
                    Get
                        Return "One or more Holidays have duplicate Holiday Date."
                    End Get
                End Property
            End Class
            Public Class InformationalMessages
                Public Shared ReadOnly Property SaveSuccess As String
                    Get
                        ' One placeholder followed by an apostrophe-s. Formatting with "North
                        ' Clinic" gives "North Clinic's default settings were saved successfully."
                        Return "{0}'s default settings were saved successfully."
                    End Get
                End Property
            End Class
            Public Class PromptMessages
                ''' <summary>
                ''' A title, not a question. It goes with the DeleteHoliday and DeleteTimeSlot
                ''' prompts that follow.
                ''' </summary>
                Public Shared ReadOnly Property DeleteConfirmationTitle As String
                    Get
                        Return "Delete Confirmation"
                    End Get
                End Property
                Public Shared ReadOnly Property DeleteHoliday As String
                    Get
                        Return "Are you sure you want to delete the selected Holiday?"
                    End Get
                End Property
                Public Shared ReadOnly Property DeleteTimeSlot As String
                    Get
                        Return "Are you sure you want to delete the selected time slot?"
                    End Get
                End Property
            End Class
        End Class

        ''' <summary>
        ''' Splits its texts into validation, a save success and a status text. StatusMessages
        ''' covers the case where nothing was blocked.
        ''' </summary>
        Public Class MarkAsUnavailable
            Public Class ValidationErrorMessages
                Public Shared ReadOnly Property WICStaffRequired As String
                    Get
                        Return "At least one WIC staff should be selected."
                    End Get
                End Property
                ''' <summary>
                ''' Uses "are required" for a single field, unlike the "is a required field" wording
                ''' in StaffEvent. No placeholder.
                ''' </summary>
                Public Shared ReadOnly Property NumberOfConcurrentSlotsRequired As String
                    Get
                        Return "Number of Concurrent Slots are required."
                    End Get
                End Property
                Public Shared ReadOnly Property AppointmentTypeRequired As String
                    Get
                        Return "At least one Appointment Type should be selected."
                    End Get
                End Property

            End Class
            Public Class InformationalMessages
                Public Shared ReadOnly Property SaveSuccess As String
                    Get
                        Return "Appointment slots were blocked successfully."
                    End Get
                End Property
            End Class
            ''' <summary>
            ''' NoSlotsAvailable states that no changes were made. It reports an outcome rather than
            ''' an input error, which is why it sits apart from ValidationErrorMessages.
            ''' </summary>
            Public Class StatusMessages
                Public Shared ReadOnly Property NoSlotsAvailable As String
                    Get
                        Return "No slots available. No changes have been made."
                    End Get
                End Property
            End Class
        End Class
    End Class

    ''' <summary>
    ''' Sits directly under StringTable, not under Appointment, so its path starts
    ''' StringTable.ApplyTemplates even though it concerns scheduling templates.
    ''' </summary>
    Public Class ApplyTemplates
        Public Class ValidationErrorMessages
            Public Shared ReadOnly Property SelectedTemplateType As String
                Get
                    Return "Please select a Template Type."
                End Get
            End Property
            Public Shared ReadOnly Property SelectedTemplate As String
                Get
                    Return "Please select a Template."
                End Get
            End Property
            ''' <summary>
            ''' Contains two spaces after the first sentence, and the text names a separate screen
            ''' for fixing a template that has no staff or role.
            ''' </summary>
            Public Shared ReadOnly Property SelectedTemplateMissingResource As String
                Get
                    Return "Selected template does not have a WIC Staff/Role assigned.  Please navigate to Resource Based Appointment Templates to add the WIC Staff/Role."
                End Get
            End Property
            Public Shared ReadOnly Property SelectedTemplateMissingAsset As String
                Get
                    Return "Selected template does not have any assets.  Please navigate to the Asset templates to add assets."
                End Get
            End Property
            ''' <summary>
            ''' The literal stops at "prior to " with a trailing space. It reads as a complete
            ''' sentence only when further text, such as a time, is joined after it.
            ''' </summary>
            Public Shared ReadOnly Property SelectedTemplateNEClassBeforeCurrentTime As String
                Get
                    Return "A Nutrition Education Class template cannot be applied for today's date if the template contains classes which are defined prior to "
                End Get
            End Property
            Public Shared ReadOnly Property SelectedApplyOption As String
                Get
                    Return "Please select an Apply Option."
                End Get
            End Property
            Public Shared ReadOnly Property SelectedExceptionOptionNonWorkingDays As String
                Get
                    Return "Please select an Exception Option for non working days."
                End Get
            End Property
            Public Shared ReadOnly Property SelectedExceptionOptionHolidays As String
                Get
                    Return "Please select an Exception Option for Holidays."
                End Get
            End Property
            ''' <summary>
            ''' This and the Weeks and Months texts that follow share one pattern, with only the
            ''' unit changed. Keep them in step when rewording.
            ''' </summary>
            Public Shared ReadOnly Property SelectedNumberOfDays As String
                Get
                    Return "Please enter Selected Number of Days."
                End Get
            End Property
            Public Shared ReadOnly Property SelectedNumberOfWeeks As String
                Get
                    Return "Please enter Selected Number of Weeks."
                End Get
            End Property
            Public Shared ReadOnly Property SelectedNumberOfMonths As String
                Get
                    Return "Please enter Selected Number of Months."
                End Get
            End Property
            ''' <summary>
            ''' The Dates, Months, Weeks and Days texts share the "(at Least One)" wording, so the
            ''' failing case for each is an empty selection.
            ''' </summary>
            Public Shared ReadOnly Property SelectedDate As String
                Get
                    Return "Please Select Dates (at Least One)."
                End Get
            End Property
            Public Shared ReadOnly Property SelectedMonths As String
                Get
                    Return "Please Select Months (at Least One)."
                End Get
            End Property
            Public Shared ReadOnly Property SelectedWeeks As String
                Get
                    Return "Please Select Weeks (at Least One)."
                End Get
            End Property
            Public Shared ReadOnly Property SelectedDays As String
                Get
                    Return "Please Select Days (at Least One)."
                End Get
            End Property
            ''' <summary>
            ''' Describes apply options that were chosen but give no dates. That differs from
            ''' SelectedDate, which is about no dates being picked.
            ''' </summary>
            Public Shared ReadOnly Property ListOfSelectedDates As String
                Get
                    Return "Selected Apply options returns no selected Dates."
                End Get
            End Property
            ''' <summary>
            ''' A complete sentence with no placeholder, so the conflicting items are not listed in
            ''' it.
            ''' </summary>
            Public Shared ReadOnly Property Conflicts As String
                Get
                    Return "Conflicts exist. You cannot apply the selected template. Please reschedule/cancel conflicted items in order to apply this template successfully."
                End Get
            End Property
        End Class
        Public Class StatusMessages
            Public Shared ReadOnly Property SelectedTemplateAppliedSuccessfully As String
                Get
                    ' Placeholders appear out of index order, and the literal starts with a space.
                    ' Formatting with ("T1", "Asset", "first day", "last day") gives " Asset
                    ' Template (T1) was applied successfully (first day to last day)." The leading
                    ' space stays unless the caller trims it, and all four arguments are needed to
                    ' avoid a FormatException.
                    Return " {1} Template ({0}) was applied successfully ({2} to {3})."
                End Get
            End Property
        End Class
    End Class

    ''' <summary>
    ''' Another group directly under StringTable. Its validation texts together describe a date
    ''' range check, and its status text covers an empty result.
    ''' </summary>
    Public Class AppointmentsExport
        Public Class ValidationErrorMessages
            Public Shared ReadOnly Property SelectAppointmentType As String
                Get
                    Return "Select appointment export type."
                End Get
            End Property
            ''' <summary>
            ''' Read with EndDateBeforeCurrentDate and EndDateBeforeStartDate, the wording allows a
            ''' range that starts and ends on the current date, since each rule forbids only
            ''' "before".
            ''' </summary>
            Public Shared ReadOnly Property StartDateBeforeCurrentDate As String
                Get
                    Return "'Start Date' cannot be before current date."
                End Get
            End Property
            Public Shared ReadOnly Property EndDateBeforeCurrentDate As String
                Get
                    Return "'End Date' cannot be before current date."
                End Get
            End Property
            ''' <summary>
            ''' One message covers both a missing and an unparseable start date. EndDateEmpty does
            ''' the same for the end date.
            ''' </summary>
            Public Shared ReadOnly Property StartDateEmpty As String
                Get
                    Return "'Start Date' is empty or invalid."
                End Get
            End Property
            Public Shared ReadOnly Property EndDateEmpty As String
                Get
                    Return "'End Date' is empty or invalid."
                End Get
            End Property
            Public Shared ReadOnly Property EndDateBeforeStartDate As String
                Get
                    Return "'End Date' cannot be before 'Start Date'."
                End Get
            End Property
        End Class
        Public Class StatusMessages
            Public Shared ReadOnly Property NoAppointmentsToExport As String
                Get
                    Return "Nothing found to export for selected criteria."
                End Get
            End Property
        End Class
    End Class

    ''' <summary>
    ''' The group name is used as it stands. It holds the device prompts, scanning captions,
    ''' validation texts and a device read error for bloodwork and lead test contacts.
    ''' </summary>
    Public Class BioChemicalContact
        Public Class PromptMessages
            ''' <summary>
            ''' The first of two consecutive device instructions. HemoCueMessage2 begins with
            ''' "Then", so it reads correctly only after this one.
            ''' </summary>
            Public Shared ReadOnly Property HemoCueMessage1 As String
                Get
                    Return "Please open the HemoCue HB 201+ tray and wait until three dashes appear."
                End Get
            End Property

            Public Shared ReadOnly Property HemoCueMessage2 As String
                Get
                    Return "Then insert the Microcuvette, close the tray, wait for the beep signal and press OK Button."
                End Get
            End Property

            Public Shared ReadOnly Property SavePrompt As String
                Get
                    Return "Do you want to proceed with data saving?"
                End Get
            End Property
            Public Shared ReadOnly Property CancelPrompt As String
                Get
                    Return "Do you want to cancel and lose changes made?"
                End Get
            End Property
            Public Shared ReadOnly Property BloodWorkDeleteConfirmation As String
                Get
                    Return "Do you want to delete the Selected Blood Work Record?"
                End Get
            End Property
            Public Shared ReadOnly Property LeadTestDetailsDeleteConfirmation As String
                Get
                    Return "Do you want to delete the Selected Lead Test Record?"
                End Get
            End Property
            Public Shared ReadOnly Property BloodworkAlertTitle As String
                Get
                    Return "Bloodwork Due"
                End Get
            End Property
            Public Shared ReadOnly Property BloodworkAlertText As String
                Get
                    ' One placeholder for when bloodwork is next due. It pairs with
                    ' BloodworkAlertTitle above as title and body.
                    Return "Bloodwork is low. Updated bloodwork is due: {0}"
                End Get
            End Property
        End Class

        Public Class Scanning
            ''' <summary>
            ''' The four texts here are captions. Each "ForBloodwork" text has a "ForLeadTest" twin
            ''' that differs only in the named contact.
            ''' </summary>
            Public Shared ReadOnly Property ScannerDialogTitleForBloodwork As String
                Get
                    Return "Scan Document for Bloodwork"
                End Get
            End Property
            Public Shared ReadOnly Property ScannerDialogTitleForLeadTest As String
                Get
                    Return "Scan Document for Lead Test"
                End Get
            End Property
            Public Shared ReadOnly Property ScannedDocumentListDialogTitleForBloodwork As String
                Get
                    Return "Scanned Document List for Bloodwork contact"
                End Get
            End Property
            Public Shared ReadOnly Property ScannedDocumentListDialogTitleForLeadTest As String
                Get
                    Return "Scanned Document List for Lead Test contact"
                End Get
            End Property
            ''' <summary>
            ''' The limit of 150 is part of the literal, not a parameter. A different limit needs
            ''' this text edited as well, and likewise the 75 in MaximumTitleCharacters.
            ''' </summary>
            Public Shared ReadOnly Property MaximumCommentCharacters As String
                Get
                    Return "Maximum of 150 Characters are allowed."
                End Get
            End Property
            Public Shared ReadOnly Property MaximumTitleCharacters As String
                Get
                    Return "Maximum of 75 Characters are allowed."
                End Get
            End Property
        End Class

        Public Class ValidationErrorMessages
            ''' <summary>
            ''' Despite "BeforeToday" in the name, the text rejects dates later than today. Go by
            ''' the text when checking what rule it announces.
            ''' </summary>
            Public Shared ReadOnly Property BloodworkDateBeforeToday As String
                Get
                    Return "Bloodwork Date cannot be greater than today's date."
                End Get
            End Property
            Public Shared ReadOnly Property BloodworkDateRequired As String
                Get
                    Return "Bloodwork Date is a required field."
                End Get
            End Property
            Public Shared ReadOnly Property HgbHctRequired As String
                Get
                    Return "Hemoglobin or Hematocrit value is required."
                End Get
            End Property
            ''' <summary>
            ''' Each measure has an Impossible text ("must be between") and an Implausible text
            ''' ("outside normal range"), each with two placeholders for the low and high bounds.
            ''' For example, ("5", "20") gives "Hemoglobin value must be between 5 and 20."
            ''' </summary>
            Public Shared ReadOnly Property HemoglobinInvalid_Impossible As String
                Get
                    Return "Hemoglobin value must be between {0} and {1}."
                End Get
            End Property
            Public Shared ReadOnly Property HemoglobinInvalid_Implausible As String
                Get
                    Return "Hemoglobin value is outside normal range of {0} and {1}."
                End Get
            End Property
            ''' <summary>
            ''' HemoglobinLow and HematocritLow take no placeholders, unlike the range texts next to
            ''' them, so no value or threshold appears in the message.
            ''' </summary>
            Public Shared ReadOnly Property HemoglobinLow As String
                Get
                    Return "Low Hemoglobin value."
                End Get
            End Property
            Public Shared ReadOnly Property HematocritInvalid_Impossible As String
                Get
                    Return "Hematocrit value must be between {0} and {1}."
                End Get
            End Property
            Public Shared ReadOnly Property HematocritInvalid_Implausible As String
                Get
                    Return "Hematocrit value is outside normal range of {0} and {1}."
                End Get
            End Property
            Public Shared ReadOnly Property HematocritLow As String
                Get
                    Return "Low Hematocrit value."
                End Get
            End Property
            Public Shared ReadOnly Property BloodworkSixMonths As String
                Get
                    Return "Obtain bloodwork at six-month intervals."
                End Get
            End Property
            Public Shared ReadOnly Property LeadTestDateBeforeToday As String
                Get
                    Return "Lead Test Date cannot be greater than today's date."
                End Get
            End Property
            ''' <summary>
            ''' Lead follows the same Impossible/Implausible pair with {0} and {1} as the low and
            ''' high bounds. Both arguments are needed.
            ''' </summary>
            Public Shared ReadOnly Property LeadInvalid_Impossible As String
                Get
                    Return "Lead value must be between {0} and {1}."
                End Get
            End Property
            Public Shared ReadOnly Property LeadInvalid_Implausible As String
                Get
                    Return "Lead value is outside normal range of {0} and {1}."
                End Get
            End Property
            Public Shared ReadOnly Property LeadTestDateRequired As String
                Get
                    Return "Lead Test Date is a required field."
                End Get
            End Property
            ''' <summary>
            ''' The {0} sits between "the" and "'s". For example, "child" gives "Lead Test Date must
            ''' be on or after the child's Date of Birth."
            ''' </summary>
            Public Shared ReadOnly Property LeadTestDateBeforeDOB As String
                Get
                    Return "Lead Test Date must be on or after the {0}'s Date of Birth."
                End Get
            End Property

            ''' <summary>
            ''' DeferredBloodwork and DeferredAnthro share one pattern: a measure is due and cannot
            ''' be deferred, then review the history. No placeholders.
            ''' </summary>
            Public Shared ReadOnly Property DeferredBloodwork As String
                Get
                    Return "Bloodwork is due and cannot be deferred. Review bloodwork history."
                End Get
            End Property
            Public Shared ReadOnly Property DeferredAnthro As String
                Get
                    Return "Height and Weight is  due and cannot be deferred. Review height weight history."
                End Get
            End Property
        End Class

        Public Class ErrorMessages
            Public Shared ReadOnly Property HemoCueErrorSettings As String
                Get
                    Return "Error reading sample. Did you follow the instructions? Please try again."
                End Get
            End Property
        End Class
    End Class

    ''' <summary>
    ''' Holds the breastfeeding contact validation texts and a FeedingTypes set of display labels.
    ''' </summary>
    Public Class BreastFeedingContact
        Public Class ValidationErrorMessages

            ''' <summary>
            ''' The numbered pair splits one field's rules: DataCollectionDate1 is for a missing
            ''' date, DataCollectionDate2 for a date later than today.
            ''' </summary>
            Public Shared ReadOnly Property DataCollectionDate1 As String
                Get
                    Return "Data Collection Date is a required field."
                End Get
            End Property
            Public Shared ReadOnly Property DataCollectionDate2 As String
                Get
                    Return "Data Collection Date cannot be later than today."
                End Get
            End Property
            Public Shared ReadOnly Property DataCollectionDateBeforeDOB As String
                Get
                    Return "Data Collection Date must be on or after child's Date of Birth."
                End Get
            End Property
            Public Shared ReadOnly Property DataCollectionDateBeforeDeliveryDate As String
                Get
                    Return "Data Collection Date must be on or after woman's Date of Delivery."
                End Get
            End Property
            Public Shared ReadOnly Property SupplementGivenAge As String
                Get
                    Return "Age Supplement Was Given cannot be greater than infant's age."
                End Get
            End Property
            ''' <summary>
            ''' The text embeds the question being validated and the range 1 to 200 ounces. The
            ''' numbers are literal text and do not change with any setting.
            ''' </summary>
            Public Shared ReadOnly Property FormulaAmmountInOunces As String
                Get
                    Return "How much formula do you give your infant in a 24-hour period? should be between 1 and 200 ounces."
                End Get
            End Property
            Public Shared ReadOnly Property Frequency As String
                Get
                    Return "Please select a Breastfeeding Frequency."
                End Get
            End Property
            ''' <summary>
            ''' Same numbered pattern as the date texts: BreastFeedingStoppedAge1 is for no
            ''' selection, BreastFeedingStoppedAge2 for an age greater than the infant's age.
            ''' </summary>
            Public Shared ReadOnly Property BreastFeedingStoppedAge1 As String
                Get
                    Return "Please select Age Infant Stopped Breastfeeding."
                End Get
            End Property
            Public Shared ReadOnly Property BreastFeedingStoppedAge2 As String
                Get
                    Return "Age Infant Stopped Breastfeeding cannot be greater than infant's age."
                End Get
            End Property
            Public Shared ReadOnly Property StoppedReason As String
                Get
                    Return "Please select a Reason Infant Stopped Breastfeeding."
                End Get
            End Property
            Public Shared ReadOnly Property IsBreastFeeding As String
                Get
                    Return "You must answer: 'Are you breastfeeding?'"
                End Get
            End Property
        End Class

        ''' <summary>
        ''' Returns labels rather than messages. Three name feeding types, and InvalidFeedingType
        ''' gives a label for a value that is none of those three.
        ''' </summary>
        Public Class FeedingTypes
            Public Shared ReadOnly Property FullyBreastFed As String
                Get
                    Return "Fully Breastfed"
                End Get
            End Property
            Public Shared ReadOnly Property FullyFormulaFed As String
                Get
                    Return "Fully Formula fed"
                End Get
            End Property
            Public Shared ReadOnly Property PartiallyBreastFed As String
                Get
                    Return "Partially Breastfed"
                End Get
            End Property
            Public Shared ReadOnly Property InvalidFeedingType As String
                Get
                    Return "Invalid Feeding Type"
                End Get
            End Property
        End Class
    End Class

    Partial Public Class BreastPumpIssuance

        ''' <summary>
        ''' A single space-separated list of status words, not a sentence. "Issued (Reserved)"
        ''' itself contains a space and parentheses, so splitting this string on spaces would yield
        ''' "Issued" and "(Reserved)" as separate tokens.
        ''' </summary>
        Public Shared ReadOnly Property MultiUsePumpStatusFilter As String
            Get
                Return "Issue_Debit Available Reserved Issued (Reserved)"
            End Get
        End Property
        Public Shared ReadOnly Property NoDataChange As String
            Get
                Return "No changes were made since last save operation."
            End Get
        End Property

        ''' <summary>
        ''' Holds one status word, where MultiUsePumpStatusFilter holds several. Both are read
        ''' through properties of the same shape.
        ''' </summary>
        Public Shared ReadOnly Property SingleUsePumpStatusFilter As String
            Get
                Return "Available"
            End Get
        End Property

        ''' <summary>
        ''' This and MustReturnPumpToReserveNew differ only in "issue" versus "reserve". Keep them
        ''' worded alike when editing.
        ''' </summary>
        Public Shared ReadOnly Property MustReturnPumpToIssueNew As String
            Get
                Return "Please return the issued multi-user Breast Pump to issue a new pump."
            End Get
        End Property

        Public Shared ReadOnly Property MustReturnPumpToReserveNew As String
            Get
                Return "Please return the issued multi-user Breast Pump to reserve a new pump."
            End Get
        End Property

        Public Shared ReadOnly Property CancelPrompt As String
            Get
                Return "All entered Data will be lost. Are you sure you want to cancel?"
            End Get
        End Property

        Public Shared ReadOnly Property CertificationRequiredMessage As String
            Get
                Return "Participant needs to be certified to issue Breast Pump."
            End Get
        End Property

        ''' <summary>
        ''' The name reads like a yes/no check, but the property returns the eligibility message
        ''' text, not a Boolean.
        ''' </summary>
        Public Shared ReadOnly Property IsIndividualEligible As String
            Get
                Return "Breast Pump can be issued to only a Pregnant or Breastfeeding Woman."
            End Get
        End Property
        Public Shared ReadOnly Property BreastPumpStatusRequired As String
            Get
                Return "Breast Pump Status is required."
            End Get
        End Property
    End Class

End Class
