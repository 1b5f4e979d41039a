Partial Public Class StringTable
    Partial Public Class AdjunctContact
        Partial Public Class InformationMessages


            ''' <summary>
            ''' Each property here is Shared and ReadOnly with a constant body. It is read
            ''' through the full nested path without an instance and returns the same text on
            ''' every call.
            ''' </summary>
            Public Shared ReadOnly Property Enrolled() As String
                Get
                    ' Every text in this class ends with its own period, so a caller that adds
                    ' punctuation after it would double the period.
                    Return "Enrolled."
                End Get
            End Property
            ''' <summary>
            ''' Differs from Enrolled only by the leading "Not ". A caller that compares shown text
            ''' against these values must match the whole string. A Contains test for "nrolled"
            ''' would accept both texts.
            ''' </summary>
            Public Shared ReadOnly Property NotEnrolled() As String
                Get
                    Return "Not enrolled."
                End Get
            End Property
            ''' <summary>
            ''' Unknown and CommError are distinct outcomes. Unknown says participation cannot
            ''' be verified; CommError says the external system gave no response because of a
            ''' system error.
            ''' </summary>
            Public Shared ReadOnly Property Unknown() As String
                Get
                    ' The phrase in parentheses is fixed wording, not a placeholder. The text
                    ' holds no braces, so passing it through String.Format leaves it unchanged.
                    Return "Unknown (Cannot verify participation status)."
                End Get
            End Property
            ''' <summary>
            ''' Takes no arguments and does not name the external system. A caller that wants to
            ''' name the system has to join that name to the text itself.
            ''' </summary>
            Public Shared ReadOnly Property CommError() As String
                Get
                    Return "No response received from external system due to system error."
                End Get
            End Property
        End Class
    End Class
    ''' <summary>
    ''' Texts for body measurement entry. Range messages come in _Impossible and _Implausible
    ''' pairs for weight, height, each parent's weight and height, and head circumference. Every
    ''' range message takes the lower bound as {0} and the upper as {1}.
    ''' </summary>
    Public Class AnthropometricContact
        ''' <summary>
        ''' This class holds both required-field texts and range texts. The required texts take no
        ''' arguments and the range texts take two, so a caller that picks a text for a field must
        ''' also pick the matching argument list.
        ''' </summary>
        Public Class ValidationErrorMessages
            ''' <summary>
            ''' Gives no field name and no bounds. HeightOutOfrange_Impossible and
            ''' HeightOutOfrange_Implausible are the texts that report a range for the length
            ''' measure.
            ''' </summary>
            Public Shared ReadOnly Property LengthDimensionError() As String
                Get
                    Return "An invalid length value has been used."
                End Get
            End Property
            ''' <summary>
            ''' Same fixed wording as LengthDimensionError with the measure changed to weight. Like
            ''' that text, it takes no argument.
            ''' </summary>
            Public Shared ReadOnly Property WeightDimensionError() As String
                Get
                    Return "An invalid weight value has been used."
                End Get
            End Property
            ''' <summary>
            ''' Together with InvalidContactDate, this text describes a window for the Measurement
            ''' Date: not after today and not before LMP. Neither wording rules out the boundary
            ''' days themselves. For example, with LMP on day 1 and today as day 20, any date from
            ''' day 1 to day 20 avoids both texts.
            ''' </summary>
            Public Shared ReadOnly Property InvalidDate() As String
                Get
                    Return "Measurement Date cannot be greater than today's date."
                End Get
            End Property
            ''' <summary>
            ''' Weight, Height and MeasurementDateRequired all end in "is a required field.", so
            ''' wording stays consistent if one of them changes.
            ''' </summary>
            Public Shared ReadOnly Property Weight() As String
                Get
                    Return "Weight is a required field."
                End Get
            End Property
            ''' <summary>
            ''' Takes no arguments. String.Format ignores arguments that no placeholder uses, so
            ''' passing bounds to this text changes nothing.
            ''' </summary>
            Public Shared ReadOnly Property Height() As String
                Get
                    Return "Height is a required field."
                End Get
            End Property
            ''' <summary>
            ''' The property name speaks of a contact date, but the user sees the words "Measurement
            ''' Date". A search for the shown wording will not find the property by name.
            ''' </summary>
            Public Shared ReadOnly Property InvalidContactDate() As String
                Get
                    Return "Measurement Date cannot be prior to LMP."
                End Get
            End Property
            Public Shared ReadOnly Property WeightOutOfrange_Impossible() As String
                Get
                    ' {0} is the lower bound and {1} the upper. For example,
                    ' String.Format(text, 1, 20) gives "Weight must be between 1 and 20."
                    ' String.Format throws FormatException when a placeholder index has no
                    ' matching argument, so adding a placeholder means every caller must pass
                    ' one more value. A literal brace would need doubling as {{ or }}.
                    Return "Weight must be between {0} and {1}."
                End Get
            End Property
            ''' <summary>
            ''' Same shape as the weight text, with the lower bound first. Swapped arguments still
            ''' format without error but read "between 20 and 1", so the order has to be checked by
            ''' eye.
            ''' </summary>
            Public Shared ReadOnly Property HeightOutOfrange_Impossible() As String
                Get
                    Return "Height must be between {0} and {1}."
                End Get
            End Property
            ''' <summary>
            ''' The six parent texts differ only in the digit after "Parent" and in Weight or
            ''' Height. "Parent1" is written without a space, just as in the property name.
            ''' </summary>
            Public Shared ReadOnly Property Parent1WeightOutOfrange_Impossible() As String
                Get
                    Return "Parent1 Weight must be between {0} and {1}."
                End Get
            End Property
            ''' <summary>
            ''' Matches Parent1HeightOutOfrange_Implausible in its arguments, so one pair of bounds
            ''' can fill either text.
            ''' </summary>
            Public Shared ReadOnly Property Parent1HeightOutOfrange_Impossible() As String
                Get
                    Return "Parent1 Height must be between {0} and {1}."
                End Get
            End Property
            ''' <summary>
            ''' The Parent1 wording with the digit changed, kept as its own literal, so an edit to
            ''' one parent text does not reach the other.
            ''' </summary>
            Public Shared ReadOnly Property Parent2WeightOutOfrange_Impossible() As String
                Get
                    Return "Parent2 Weight must be between {0} and {1}."
                End Get
            End Property
            ''' <summary>
            ''' Takes the same lower and upper bounds as the Parent1 height text.
            ''' </summary>
            Public Shared ReadOnly Property Parent2HeightOutOfrange_Impossible() As String
                Get
                    Return "Parent2 Height must be between {0} and {1}."
                End Get
            End Property
            ''' <summary>
            ''' The field label here is two words long, so this message runs longer than the others.
            ''' The bounds still go into the same {0} and {1} slots.
            ''' </summary>
            Public Shared ReadOnly Property HCOutOfrange_Impossible() As String
                Get
                    Return "Head Circumference must be between {0} and {1}."
                End Get
            End Property
            ''' <summary>
            ''' The _Implausible texts speak of a "normal range", while the matching _Impossible
            ''' texts say a value "must be" in range. Both take the same two bound arguments, so
            ''' a caller can switch between a pair without changing its argument list.
            ''' </summary>
            Public Shared ReadOnly Property WeightOutOfrange_Implausible() As String
                Get
                    ' "of {0} and {1}" reads as a range only with the lower bound first. For
                    ' example, String.Format(text, 2, 15) gives "Weight is outside normal range of
                    ' 2 and 15." Numeric bounds are formatted with the current culture, so 2.5 can
                    ' appear as 2,5.
                    Return "Weight is outside normal range of {0} and {1}."
                End Get
            End Property
            ''' <summary>
            ''' Takes the same argument pair as HeightOutOfrange_Impossible. A caller can fill both
            ''' texts from one pair of bounds and show whichever one applies.
            ''' </summary>
            Public Shared ReadOnly Property HeightOutOfrange_Implausible() As String
                Get
                    Return "Height is outside normal range of {0} and {1}."
                End Get
            End Property
            ''' <summary>
            ''' The "normal range" wording for the first parent's weight. Its arguments match
            ''' Parent1WeightOutOfrange_Impossible.
            ''' </summary>
            Public Shared ReadOnly Property Parent1WeightOutOfrange_Implausible() As String
                Get
                    Return "Parent1 Weight is outside normal range of {0} and {1}."
                End Get
            End Property
            ''' <summary>
            ''' Same as the Parent1 weight text apart from the measure named.
            ''' </summary>
            Public Shared ReadOnly Property Parent1HeightOutOfrange_Implausible() As String
                Get
                    Return "Parent1 Height is outside normal range of {0} and {1}."
                End Get
            End Property
            ''' <summary>
            ''' Repeats the Parent1 wording with the digit changed. Each copy is a separate literal.
            ''' </summary>
            Public Shared ReadOnly Property Parent2WeightOutOfrange_Implausible() As String
                Get
                    Return "Parent2 Weight is outside normal range of {0} and {1}."
                End Get
            End Property
            ''' <summary>
            ''' The last of the parent texts. Like the others, it takes the lower bound first.
            ''' </summary>
            Public Shared ReadOnly Property Parent2HeightOutOfrange_Implausible() As String
                Get
                    Return "Parent2 Height is outside normal range of {0} and {1}."
                End Get
            End Property
            ''' <summary>
            ''' "normal range" counterpart of HCOutOfrange_Impossible, with the same two arguments.
            ''' </summary>
            Public Shared ReadOnly Property HCOutOfrange_Implausible() As String
                Get
                    Return "Head Circumference is outside normal range of {0} and {1}."
                End Get
            End Property
            ''' <summary>
            ''' Covers a missing date. InvalidDate and InvalidContactDate cover a date that was
            ''' entered but falls outside the allowed window.
            ''' </summary>
            Public Shared ReadOnly Property MeasurementDateRequired() As String
                Get
                    Return "Measurement Date is a required field."
                End Get
            End Property
            ''' <summary>
            ''' Takes no argument, so the clashing date is not shown. The wording treats the
            ''' measurement date as one that can appear only once.
            ''' </summary>
            Public Shared ReadOnly Property MeasurementWithThisDateAlreadyExists() As String
                Get
                    Return "Measurement with this date already exists."
                End Get
            End Property
            ''' <summary>
            ''' A yes/no question kept under ValidationErrorMessages with the validation texts, so
            ''' callers reach it by that path. It takes no arguments.
            ''' </summary>
            Public Shared ReadOnly Property AnthroDetailsDeleteConfirmation() As String
                Get
                    Return "Do you want to delete the selected Anthroprometric record?"
                End Get
            End Property
        End Class
    End Class
    Partial Public Class Appointment

        ''' <summary>
        ''' Texts for appointment templates. Several prompts here are repeated under the nested
        ''' template classes, and each class keeps its own literal, so wording changes do not
        ''' carry over.
        ''' </summary>
        Public Class Templates
            ''' <summary>
            ''' None of these three texts takes an argument, so DuplicateName does not show which
            ''' name clashed.
            ''' </summary>
            Public Class ValidationErrorMessages
                Public Shared ReadOnly Property NameRequired() As String
                    Get
                        ' Names the field "Template Name", the same words
                        ' AssetTemplate.PromptMessages.Name shows as a label.
                        Return "Template Name is required."
                    End Get
                End Property
                Public Shared ReadOnly Property DuplicateName() As String
                    Get
                        ' AssetMaintenance.ValidationErrorMessages.DuplicateName says only "Name
                        ' is already used." The two are separate literals reached by different
                        ' paths.
                        Return "Template Name is already used."
                    End Get
                End Property
                Public Shared ReadOnly Property DescriptionRequired() As String
                    Get
                        ' Same form as NameRequired, with the field changed to Template
                        ' Description.
                        Return "Template Description is required."
                    End Get
                End Property
            End Class

            ''' <summary>
            ''' Mixes plain confirmation questions with texts whose {0} names what was modified.
            ''' Each caller has to know which kind it is showing.
            ''' </summary>
            Public Class PromptMessages
                Public Shared ReadOnly Property TimeSlotDeleteConfirmation() As String
                    Get
                        ' Word for word the same as
                        ' NutritionEducationClassTemplate.Information.ClassDeleteConfirmation, but
                        ' kept as a separate literal.
                        Return "Are you sure you want to delete the selected time slot?"
                    End Get
                End Property
                Public Shared ReadOnly Property SaveTemplateConfirmation() As String
                    Get
                        ' Has no placeholder, unlike SaveTemplateApplyConfirmation below, so it
                        ' can be shown without formatting.
                        Return "Do you want to save the modified template before continuing?"
                    End Get
                End Property
                ''' <summary>
                ''' The same key exists under AppointmentSlotTemplate.PromptMessages with
                ''' different wording. This one asks a yes/no question; that one tells the user
                ''' to Apply or Cancel. They are separate literals, so editing one leaves the
                ''' other unchanged.
                ''' </summary>
                Public Shared ReadOnly Property SaveTemplateApplyConfirmation() As String
                    Get
                        ' Visual Basic string literals have no backslash escapes, so "\n" here
                        ' is a backslash followed by the letter n, not a line break. Any break
                        ' on screen depends on how the consumer treats that pair, so spell it
                        ' the same way as the sibling prompts. {0} fills the "modified for"
                        ' position.
                        Return "Time Slot information has been modified for {0} but it was not applied.\n Do you want to include the changes?"
                    End Get
                End Property
                ''' <summary>
                ''' This copy differs from the AppointmentSlotTemplate and
                ''' NutritionEducationClassTemplate copies by the space after "\n". All three
                ''' end in a trailing space, which is part of the text.
                ''' </summary>
                Public Shared ReadOnly Property ApplyChangesConfirmation() As String
                    Get
                        ' For example, String.Format(text, "Monday") gives "...modified for Monday
                        ' but it was not applied.\n Do you want to apply before continuing? ". The
                        ' backslash pair, the space after it and the trailing space all stay in
                        ' the result.
                        Return "Time Slot information has been modified for {0} but it was not applied.\n Do you want to apply before continuing? "
                    End Get
                End Property
                ''' <summary>
                ''' These three dirty-state prompts are repeated word for word under
                ''' AppointmentSlotTemplate.PromptMessages. The copies are independent literals,
                ''' so a wording change has to be made in both places for them to stay alike.
                ''' </summary>
                Public Shared ReadOnly Property TimeSlotDirtyAddOrUpdateConfirmation() As String
                    Get
                        ' The "\n" here has no space after it, unlike ApplyChangesConfirmation
                        ' above, so the second sentence starts right after the backslash pair.
                        Return "Appointment Types & Working Hours - information has been modified but it was not Added/Updated.\nDo you want to include the changes before continuing?"
                    End Get
                End Property
                ''' <summary>
                ''' TimeSlotDirtyAddOrUpdateConfirmation with "Overbooking " put in front. The
                ''' wording after the dash is the same.
                ''' </summary>
                Public Shared ReadOnly Property OverbookingTimeSlotDirtyAddOrUpdateConfirmation() As String
                    Get
                        Return "Overbooking Appointment Types & Working Hours - information has been modified but it was not Added/Updated.\nDo you want to include the changes before continuing?"
                    End Get
                End Property
                ''' <summary>
                ''' The words "along with Overbooking" cover regular and overbooking entries in one
                ''' text. A caller with both unapplied can show this one text instead of the two
                ''' above.
                ''' </summary>
                Public Shared ReadOnly Property TimeSlotsDirtyAddOrUpdateConfirmation() As String
                    Get
                        Return "Appointment Types & Working Hours along with Overbooking - information has been modified but it was not Added/Updated.\nDo you want to include the changes before continuing?"
                    End Get
                End Property
            End Class

            ''' <summary>
            ''' Texts for time-slot templates. The conflict messages take the start and end of
            ''' the other slot as {0} and {1}.
            ''' </summary>
            Public Class AppointmentSlotTemplate
                ''' <summary>
                ''' Inside AppointmentSlotTemplate, the plain name ValidationErrorMessages resolves
                ''' to this nested class, not to Templates.ValidationErrorMessages. Most texts here
                ''' take no arguments. The conflict and minimum-duration texts take two values, and
                ''' OpenAccessSlotsGreaterThanAccepted, OnlineAppointmentFail and
                ''' OverbookingAppointmentTypesConflict take one.
                ''' </summary>
                Public Class ValidationErrorMessages
                    Public Shared ReadOnly Property LanguageRequired() As String
                        Get
                            ' By the wording, "At least one" means an empty selection fails and
                            ' any non-empty one passes. NutritionEducationClassTemplate words its
                            ' language check as "Please select Language." instead.
                            Return "At least one language should be selected."
                        End Get
                    End Property
                    Public Shared ReadOnly Property WICStaffOrGenericStaffRoleRequired() As String
                        Get
                            ' States that one of the two must be present. The text takes no
                            ' arguments.
                            Return "Either Staff or Role is required."
                        End Get
                    End Property
                    Public Shared ReadOnly Property WICStaffOrGenericStaffRoleCheck() As String
                        Get
                            ' Asks the user to choose between Staff and Role, while
                            ' WICStaffOrGenericStaffRoleRequired states that one is required. Both
                            ' use the same two field words.
                            Return "Please select either Staff or Role."
                        End Get
                    End Property
                    Public Shared ReadOnly Property DayTemplateTimeSlotsRequired() As String
                        Get
                            ' The day-level check. WeekTemplateTimeSlotsRequired below is its
                            ' week-level counterpart.
                            Return "Appointment Types & Working Hours is required."
                        End Get
                    End Property
                    Public Shared ReadOnly Property AppointmentTypeRequired() As String
                        Get
                            ' Like LanguageRequired, worded as "at least one", so only an empty
                            ' selection fails.
                            Return "At least one Appointment Type should be selected."
                        End Get
                    End Property
                    Public Shared ReadOnly Property StartTimeRequired() As String
                        Get
                            ' Every time text in this class uses the pair "From/Start" and
                            ' "To/End". A wording change that drops one half would read
                            ' differently from its siblings.
                            Return "From/Start time is required."
                        End Get
                    End Property
                    Public Shared ReadOnly Property EndTimeRequired() As String
                        Get
                            ' Counterpart of StartTimeRequired for the end of the slot.
                            Return "To/End time is required."
                        End Get
                    End Property
                    Public Shared ReadOnly Property NumberOfOverbookingSlotsRequired() As String
                        Get
                            ' The field is named in the text, with no placeholder.
                            Return "Number of Overbooking Slots is required."
                        End Get
                    End Property
                    Public Shared ReadOnly Property NumberOfConcurrentSlotsRequired() As String
                        Get
                            ' Same form as NumberOfOverbookingSlotsRequired, for concurrent slots.
                            Return "Number of Concurrent Slots is required."
                        End Get
                    End Property
                    Public Shared ReadOnly Property StartTimeGreaterThanEndTime() As String
                        Get
                            ' This text and StartTimeEqualToEndTime split the invalid orderings
                            ' between them. 10:00 to 9:00 matches this text, 10:00 to 10:00
                            ' matches the next one, and 9:00 to 10:00 matches neither.
                            Return "From/Start time cannot be greater than To/End time."
                        End Get
                    End Property
                    Public Shared ReadOnly Property StartTimeEqualToEndTime() As String
                        Get
                            ' Covers only equal times. Start after end is covered by
                            ' StartTimeGreaterThanEndTime.
                            Return "From/Start time and To/End time can't be equal."
                        End Get
                    End Property
                    Public Shared ReadOnly Property StartTimeConflict() As String
                        Get
                            ' {0} and {1} are the start and end of the slot that is hit. By the
                            ' wording, this text fits when only the entered start falls inside
                            ' that slot. For example, 9:30-11:00 entered against an existing
                            ' 9:00-10:00.
                            Return "From/Start time is conflicting with another time slot ({0} - {1})."
                        End Get
                    End Property
                    Public Shared ReadOnly Property EndTimeConflict() As String
                        Get
                            ' The end-time counterpart. For example, 8:00-9:30 entered against an
                            ' existing 9:00-10:00 puts only the end inside it.
                            Return "To/End time is conflicting with another time slot ({0} - {1})."
                        End Get
                    End Property
                    Public Shared ReadOnly Property StartAndEndTimeConflict() As String
                        Get
                            ' Takes the same two values as the single-end texts. Its wording fits
                            ' when both ends fall in the other slot.
                            Return "From/Start time and To/End time are conflicting with another time slot ({0} - {1})."
                        End Get
                    End Property
                    Public Shared ReadOnly Property OverbookingStartTimeConflict() As String
                        Get
                            ' {0} and {1} are the bounds the overbooking start time must stay
                            ' within. OverbookingEndTimeConflict takes the same pair.
                            Return "From/Start time entered for Overbooking time slot cannot be outside ({0} - {1})."
                        End Get
                    End Property
                    Public Shared ReadOnly Property OverbookingEndTimeConflict() As String
                        Get
                            ' Both overbooking texts say "cannot be outside". The pair passed in
                            ' is the range the time has to stay within, not a slot the time
                            ' collided with.
                            Return "To/End time entered for Overbooking time slot cannot be outside ({0} - {1})."
                        End Get
                    End Property
                    Public Shared ReadOnly Property OverbookingTimeSlotConflict() As String
                        Get
                            ' {0} and {1} are the start and end of the overbooking slot that
                            ' lies outside normal hours.
                            Return "From/Start Time entered for Overbooking time slot ({0} - {1}) is outside the normal working hours."
                        End Get
                    End Property
                    Public Shared ReadOnly Property OverbookingTimeSlotAppointmentTypesConflict() As String
                        Get
                            ' Takes no arguments, so the appointment types that are missing are
                            ' not listed.
                            Return "Overbooking Appointment Types are not defined in the normal working hours."
                        End Get
                    End Property
                    Public Shared ReadOnly Property OverbookingTimeSlotLanguagesConflict() As String
                        Get
                            ' Takes no arguments. The wording ties overbooking languages to those
                            ' of a matching regular-hours slot.
                            Return "Overbooking Languages should match the Languages of a corresponding regular hours time slot."
                        End Get
                    End Property
                    ''' <summary>
                    ''' Takes two arguments, the start and end of the overbooking slot shown in
                    ''' parentheses.
                    ''' </summary>
                    Public Shared ReadOnly Property TimeSlotOverbookingAppointmentTypesConflict() As String
                        Get
                            Return "One or more Appointment Types are used in one of the Overbooking time slots ({0} - {1})."
                        End Get
                    End Property
                    ''' <summary>
                    ''' This is the wording of TimeSlotOverbookingAppointmentTypesConflict
                    ''' without the range and the final period. It takes no arguments, so it can
                    ''' be shown without naming a slot.
                    ''' </summary>
                    Public Shared ReadOnly Property TimeSlotOverbookingAppointmentTypesConflictGenericMessage() As String
                        Get
                            Return "One or more Appointment Types are used in one of the Overbooking time slots"
                        End Get
                    End Property
                    Public Shared ReadOnly Property WeekTemplateTimeSlotsRequired() As String
                        Get
                            ' Week-level counterpart of DayTemplateTimeSlotsRequired. By the
                            ' wording, one day with an entry is enough.
                            Return "Appointment Types & Working Hours for at least one day is required."
                        End Get
                    End Property
                    Public Shared ReadOnly Property OpenAccessSlotsAppointmentTypesMismatch() As String
                        Get
                            ' Takes no arguments. The wording asks for at least one of the
                            ' selected types to allow Open Access.
                            Return "At least one of the selected Appointment Types should be available for Open Access."
                        End Get
                    End Property
                    Public Shared ReadOnly Property OpenAccessSlotsGreaterThanAccepted() As String
                        Get
                            ' {0} is the acceptable Open Access count, which the text derives
                            ' from the From/Start and To/End time.
                            Return "Number of Open Access exceeds the acceptable value {0} based on the From/Start and To/End Time"
                        End Get
                    End Property
                    Public Shared ReadOnly Property InvalidPercentageOfOpenAccess() As String
                        Get
                            ' The bounds are fixed in the text, not placeholders. By the wording,
                            ' 0 and 100 are accepted, while -1 and 101 are not.
                            Return "Percentage of Open Access should be between 0 to 100."
                        End Get
                    End Property
                    Public Shared ReadOnly Property TimeSlotMinDurationRequirement() As String
                        Get
                            ' The double space before the parenthesis is part of the text. For
                            ' example, String.Format(text, "9:00", "9:10") gives "...entered
                            ' (9:00 - 9:10) are below the minimum..."
                            Return "From/Start and To/End time entered  ({0} - {1}) are below the minimum time period required for the selected appointment types."
                        End Get
                    End Property
                    ''' <summary>
                    ''' {0} receives the appointment type names as one value, so several types
                    ''' must be joined into a single string before formatting.
                    ''' OverbookingAppointmentTypesConflict takes its argument the same way.
                    ''' </summary>
                    Public Shared ReadOnly Property OnlineAppointmentFail() As String
                        Get
                            Return "Selected appointment type(s) ({0}) is not defined to accept online appointments."
                        End Get
                    End Property
                    Public Shared ReadOnly Property OverbookingAppointmentTypesConflict() As String
                        Get
                            ' If a String() of names is passed straight to String.Format, it binds
                            ' as the whole ParamArray, so {0} shows only the first name. Joining
                            ' the names first, as in String.Join(", ", names), puts them all into
                            ' {0}.
                            Return "Selected appointment type(s) ({0}) is not defined to accept overbooking appointments."
                        End Get
                    End Property
                End Class
                ''' <summary>
                ''' Holds the same three dirty-state texts as Templates.PromptMessages. The two
                ''' classes differ in SaveTemplateApplyConfirmation, and in ApplyChangesConfirmation
                ''' by the space after "\n".
                ''' </summary>
                Public Class PromptMessages
                    ''' <summary>
                    ''' Unlike the Templates.PromptMessages text of the same name, this wording
                    ''' offers no yes/no choice and asks the user to Apply or Cancel.
                    ''' NutritionEducationClassTemplate.PromptMessages repeats it as its own
                    ''' literal.
                    ''' </summary>
                    Public Shared ReadOnly Property SaveTemplateApplyConfirmation() As String
                        Get
                            Return "Time Slot information has been modified for {0} but it was not applied.\n Please either Apply Or Cancel before continuing"
                        End Get
                    End Property
                    Public Shared ReadOnly Property TimeSlotDirtyAddOrUpdateConfirmation() As String
                        Get
                            Return "Appointment Types & Working Hours - information has been modified but it was not Added/Updated.\nDo you want to include the changes before continuing?"
                        End Get
                    End Property
                    Public Shared ReadOnly Property OverbookingTimeSlotDirtyAddOrUpdateConfirmation() As String
                        Get
                            Return "Overbooking Appointment Types & Working Hours - information has been modified but it was not Added/Updated.\nDo you want to include the changes before continuing?"
                        End Get
                    End Property
                    Public Shared ReadOnly Property TimeSlotsDirtyAddOrUpdateConfirmation() As String
                        Get
                            Return "Appointment Types & Working Hours along with Overbooking - information has been modified but it was not Added/Updated.\nDo you want to include the changes before continuing?"
                        End Get
                    End Property
                    Public Shared ReadOnly Property ApplyChangesConfirmation() As String
                        Get
                            ' No space after the backslash pair here, but the space after the
                            ' question mark is kept. The NutritionEducationClassTemplate copy is
                            ' identical.
                            Return "Time Slot information has been modified for {0} but it was not applied.\nDo you want to apply before continuing? "
                        End Get
                    End Property
                End Class
                Public Class ResourceBased
                    ''' <summary>
                    ''' ResourceBased and NumberBased differ only in the leading words. For example,
                    ''' String.Format(text, "Weekday") gives "Resource Based Template - Weekday was
                    ''' saved successfully."
                    ''' </summary>
                    Public Shared ReadOnly Property SaveSuccess() As String
                        Get
                            Return "Resource Based Template - {0} was saved successfully."
                        End Get
                    End Property
                End Class
                Public Class NumberBased
                    ''' <summary>
                    ''' Takes the template name as {0}, just like ResourceBased.SaveSuccess.
                    ''' </summary>
                    Public Shared ReadOnly Property SaveSuccess() As String
                        Get
                            Return "Number Based Template - {0} was saved successfully."
                        End Get
                    End Property
                End Class
            End Class

            ''' <summary>
            ''' Texts for asset availability templates: validation texts, field labels in
            ''' PromptMessages, and titles in TemplateDetails. DeleteConfirmation and
            ''' SaveSuccess sit under ValidationErrorMessages, and callers reach them by that
            ''' path.
            ''' </summary>
            Public Class AssetTemplate
                ''' <summary>
                ''' Mixes required-field texts, time-range texts with one, two or four placeholders,
                ''' and two texts that are not errors. Callers have to match the argument count of
                ''' each text.
                ''' </summary>
                Public Class ValidationErrorMessages

                    Public Shared ReadOnly Property AssetRequired() As String
                        Get
                            ' Takes no argument. The other required texts in this class take none
                            ' either.
                            Return "Asset is required."
                        End Get
                    End Property
                    Public Shared ReadOnly Property AvailableHoursRequired() As String
                        Get
                            ' Speaks of available hours, the section that
                            ' TemplateDetails.AvailableHoursTitle names.
                            Return "Available hours are required."
                        End Get
                    End Property
                    Public Shared ReadOnly Property TimeSlotsRequired() As String
                        Get
                            ' Takes no arguments. It is reached by the same path as
                            ' AvailableHoursRequired.
                            Return "Time slots are required."
                        End Get
                    End Property
                    Public Shared ReadOnly Property DeleteConfirmation() As String
                        Get
                            ' Speaks of "this time slot" in the singular, while
                            ' Templates.PromptMessages.TimeSlotDeleteConfirmation says "the
                            ' selected time slot".
                            Return "Do you want to delete this time slot?"
                        End Get
                    End Property
                    Public Shared ReadOnly Property SaveSuccess() As String
                        Get
                            ' {0} follows "Asset" and {1} follows "Template -". For example,
                            ' String.Format(text, "Scale", "Weekday") gives "Asset Scale
                            ' Template - Weekday was saved successfully."
                            ' InformationMessages.SaveSuccess below holds the identical text
                            ' as a separate literal.
                            Return "Asset {0} Template - {1} was saved successfully."
                        End Get
                    End Property
                    Public Shared ReadOnly Property InvalidStartTime() As String
                        Get
                            ' Takes no arguments.
                            ' ClinicHoursTemplate.ValidationErrorMessages.InvalidStartTime has the
                            ' same name but takes {0} and uses different wording.
                            Return "Invalid Start Time."
                        End Get
                    End Property
                    Public Shared ReadOnly Property InvalidEndTime() As String
                        Get
                            ' Counterpart of InvalidStartTime. It also takes no arguments.
                            Return "Invalid End Time."
                        End Get
                    End Property
                    Public Shared ReadOnly Property StartTimeConflict() As String
                        Get
                            ' {0} and {1} are the start and end of the earlier hours the start
                            ' time falls into. For example, String.Format(text, "9:00", "10:00")
                            ' ends with "previous hours (9:00 - 10:00)."
                            Return "Start Time conflicts with a previous hours ({0} - {1})."
                        End Get
                    End Property
                    Public Shared ReadOnly Property EndTimeConflict() As String
                        Get
                            ' Takes the same pair as StartTimeConflict, for an end time that falls
                            ' inside earlier hours.
                            Return "End Time conflicts with a previous hours ({0} - {1})."
                        End Get
                    End Property
                    Public Shared ReadOnly Property OverlapHoursConflict() As String
                        Get
                            ' The first pair is the range being checked and the second pair is
                            ' the earlier range it collides with. For example,
                            ' String.Format(text, "9:00", "11:00", "10:00", "12:00") gives
                            ' "9:00 - 11:00 overlap with previous hours (10:00 - 12:00)."
                            Return "{0} - {1} overlap with previous hours ({2} - {3})."
                        End Get
                    End Property
                    Public Shared ReadOnly Property BetweenHoursConflict() As String
                        Get
                            ' Same four-argument order as OverlapHoursConflict. By the wording,
                            ' 10:00-11:00 falls between earlier hours of 9:00-12:00, while
                            ' 9:00-11:00 only overlaps earlier hours of 10:00-12:00.
                            Return "{0} - {1} fall between previous hours ({2} - {3})."
                        End Get
                    End Property
                    Public Shared ReadOnly Property StartTimeEqualOrLaterThanEndTime() As String
                        Get
                            ' Takes one value, shown in parentheses.
                            ' EndTimeLessThanOrEqualStartTime below takes one value the same
                            ' way.
                            Return "Start Time cannot be later than or same as End Time ({0})."
                        End Get
                    End Property
                    Public Shared ReadOnly Property EndTimeLessThanOrEqualStartTime() As String
                        Get
                            ' For example, String.Format(text, "9:00") gives "End Time cannot be
                            ' less than or equal to Start Time (9:00)."
                            Return "End Time cannot be less than or equal to Start Time ({0})."
                        End Get
                    End Property
                End Class
                Public Class PromptMessages
                    ''' <summary>
                    ''' A label without a question mark, unlike the dialog questions under the other
                    ''' template classes' PromptMessages.
                    ''' </summary>
                    Public Shared ReadOnly Property IsEnabled() As String
                        Get
                            Return "Is template enabled"
                        End Get
                    End Property
                    Public Shared ReadOnly Property Name() As String
                        Get
                            ' Shows the same field words as
                            ' Templates.ValidationErrorMessages.NameRequired, so the label and its
                            ' error text match.
                            Return "Template Name"
                        End Get
                    End Property
                    Public Shared ReadOnly Property Description() As String
                        Get
                            Return "Template Description"
                        End Get
                    End Property
                    Public Shared ReadOnly Property Assets() As String
                        Get
                            ' A label only. The asset that must be chosen is reported by
                            ' ValidationErrorMessages.AssetRequired.
                            Return "Template Assets"
                        End Get
                    End Property
                    Public Shared ReadOnly Property DeleteButton() As String
                        Get
                            ' The label for the action that
                            ' ValidationErrorMessages.DeleteConfirmation asks about.
                            Return "Delete Time Slot"
                        End Get
                    End Property
                    Public Shared ReadOnly Property StartTime() As String
                        Get
                            ' Labels for the two ends of a slot. The validation texts above call
                            ' them Start Time and End Time.
                            Return "Time Slot Start Time"
                        End Get
                    End Property
                    Public Shared ReadOnly Property EndTime() As String
                        Get
                            Return "Time Slot End Time"
                        End Get
                    End Property
                    Public Shared ReadOnly Property ApplyWorkWeek() As String
                        Get
                            ' ApplyWorkWeek and ApplyAll are two labels for applying the same
                            ' settings to different sets of days, one narrower than the other.
                            Return "Apply to Work Week"
                        End Get
                    End Property
                    Public Shared ReadOnly Property ApplyAll() As String
                        Get
                            Return "Apply to All"
                        End Get
                    End Property
                    Public Shared ReadOnly Property Remove() As String
                        Get
                            ' A short action label with no argument.
                            Return "Remove data"
                        End Get
                    End Property
                End Class
                Public Class InformationMessages
                    Public Shared ReadOnly Property SaveSuccess() As String
                        Get
                            ' Identical to ValidationErrorMessages.SaveSuccess in this class,
                            ' with the same argument order: asset first, template name second.
                            Return "Asset {0} Template - {1} was saved successfully."
                        End Get
                    End Property


                End Class
                Public Class TemplateDetails
                    Public Shared ReadOnly Property TemplateTitle() As String
                        Get
                            ' For example, String.Format(text, "Scale") gives "Asset Slots - Scale
                            ' Template". The other two titles here take no arguments.
                            Return "Asset Slots - {0} Template"
                        End Get
                    End Property
                    Public Shared ReadOnly Property AvailableHoursTitle() As String
                        Get
                            ' Matches the wording of
                            ' ValidationErrorMessages.AvailableHoursRequired, so the section title
                            ' and its error refer to the same thing.
                            Return "Available Hours"
                        End Get
                    End Property
                    Public Shared ReadOnly Property DaySpecificSettingsTitle() As String
                        Get
                            ' A fixed title with no placeholder.
                            Return "Day Specific Settings"
                        End Get
                    End Property
                End Class
            End Class

            ''' <summary>
            ''' Only the Information texts in this class take an argument, filled after
            ''' "Template - ".
            ''' </summary>
            Public Class AppoinementNotificationTemplate
                ''' <summary>
                ''' Both texts take no arguments, and both end in "is required.".
                ''' </summary>
                Public Class ValidationErrorMessages
                    Public Shared ReadOnly Property SubjectRequired() As String
                        Get
                            ' The slash joins two names for one field, Subject and Title.
                            Return "Subject/Title is required."
                        End Get
                    End Property
                    Public Shared ReadOnly Property TemplateTextRequired() As String
                        Get
                            ' Covers an empty template body. SubjectRequired covers an empty
                            ' title.
                            Return "Template text is required."
                        End Get
                    End Property
                End Class
                Public Class PromptMessages
                    Public Shared ReadOnly Property SaveTemplateApplyConfirmation() As String
                        Get
                            ' As elsewhere in this file, "\n" stays a backslash and an n in
                            ' the string.
                            Return "Template information has been modified, but it was not saved.\nDo you want to save before continuing? "
                        End Get
                    End Property
                    Public Shared ReadOnly Property TemplateDirtyAddOrUpdateConfirmation() As String
                        Get
                            ' Word for word the same as
                            ' NutritionEducationClassTemplate.PromptMessages.TimeSlotDirtyAddOrUpdateConfirmation,
                            ' despite the different property name.
                            Return "Day Specific information has been modified but it was not Added/Updated.\nDo you want to include the changes before continuing?"
                        End Get
                    End Property

                    Public Shared ReadOnly Property CancelMessage() As String
                        Get
                            ' Identical to
                            ' NutritionEducationClassTemplate.PromptMessages.CancelMessage.
                            ' CommunicationType.PromptMessages.CancelMessage speaks of cancelling
                            ' rather than navigating back.
                            Return "Are you sure you want to navigate back and lose all changes?"
                        End Get
                    End Property
                End Class
                Public Class Information
                    Public Shared ReadOnly Property SaveSuccess() As String
                        Get
                            ' For example, String.Format(text, "Reminder") gives "Appointment
                            ' Notification Template - Reminder was saved successfully."
                            Return "Appointment Notification Template - {0} was saved successfully."
                        End Get
                    End Property
                    Public Shared ReadOnly Property SaveFail() As String
                        Get
                            ' Keeps the same "Template - {0}" lead as SaveSuccess, so success and
                            ' failure take the same single argument.
                            Return "Appointment Notification Template - {0} save failed."
                        End Get
                    End Property
                End Class
            End Class

            ''' <summary>
            ''' PromptMessages.SaveSuccess takes no argument, while Information.SaveSuccess
            ''' takes one, so the two are not interchangeable.
            ''' </summary>
            Public Class CommunicationType
                Public Class ValidationErrorMessages
                    Public Shared ReadOnly Property CommunicationType() As String
                        Get
                            ' The enclosing class is also named CommunicationType, so reading this
                            ' text by its full nested path avoids confusion between the class and
                            ' the property.
                            Return "Communication Type is required."
                        End Get
                    End Property
                End Class
                Public Class PromptMessages
                    Public Shared ReadOnly Property SaveChangesConfirmation() As String
                        Get
                            ' The "\n" is a literal backslash pair, as in the other prompts.
                            ' The double space before "If" is part of the text.
                            Return "Management Levels have not been applied.  If you continue, changes will be lost. \nDo you want to apply changes now?"
                        End Get
                    End Property
                    Public Shared ReadOnly Property CancelMessage() As String
                        Get
                            ' Takes no arguments. It speaks of cancelling, where the template
                            ' classes speak of navigating back.
                            Return "Are you sure you want to cancel and lose all changes?"
                        End Get
                    End Property
                    Public Shared ReadOnly Property SaveSuccess() As String
                        Get
                            ' Speaks of Management Levels, the same subject as
                            ' SaveChangesConfirmation, not of a communication type.
                            Return "Management Levels were successfully applied."
                        End Get
                    End Property
                    Public Shared ReadOnly Property DefaultTemplateTypesSaveSuccess() As String
                        Get
                            ' Takes no arguments. The capital C on "Created" is part of the text.
                            Return "Default Communication Types and Templates were successfully Created."
                        End Get
                    End Property
                End Class
                Public Class Information
                    Public Shared ReadOnly Property SaveSuccess() As String
                        Get
                            ' For example, String.Format(text, "SMS") gives "Communication Type -
                            ' SMS was saved successfully."
                            Return "Communication Type - {0} was saved successfully."
                        End Get
                    End Property
                    Public Shared ReadOnly Property SaveFail() As String
                        Get
                            ' Same lead and the same single argument as SaveSuccess.
                            Return "Communication Type - {0} save failed."
                        End Get
                    End Property


                End Class
            End Class

            ''' <summary>
            ''' Texts for nutrition education class templates. Many mirror
            ''' AppointmentSlotTemplate wording, but each is a separate literal, and equal-time
            ''' messages use this class's own phrasing.
            ''' </summary>
            Public Class NutritionEducationClassTemplate
                ''' <summary>
                ''' Most texts here take no arguments. The conflict texts take two, OverlappedTime
                ''' takes four, and the Asset texts take three, except AssetOverlapped, which takes
                ''' one.
                ''' </summary>
                Public Class ValidationErrorMessages
                    Public Shared ReadOnly Property SelectedEducationTopicRequired() As String
                        Get
                            Return "Please select Education Topic."
                        End Get
                    End Property
                    Public Shared ReadOnly Property ClassCapacityRequired() As String
                        Get
                            ' Worded as a lower bound, not as presence, so 0 fails and 1 passes.
                            ' OverbookingLessThan and OpenAccessLessThan compare other fields
                            ' against this capacity.
                            Return "Class Capacity should be greater than 0."
                        End Get
                    End Property
                    Public Shared ReadOnly Property LanguageRequired() As String
                        Get
                            Return "Please select Language."
                        End Get
                    End Property
                    Public Shared ReadOnly Property EducationTopicListRequired() As String
                        Get
                            ' Speaks of Classes, though the property name says EducationTopicList.
                            ' Both texts and names are kept as they stand.
                            Return "At least one Class should be added."
                        End Get
                    End Property

                    Public Shared ReadOnly Property WeekTemplateTimeSlotRequired() As String
                        Get
                            ' Differs from WeekTemplateTimeSlotsRequired below by one letter in
                            ' the name. This text says "Education Topic" and ends in a period,
                            ' while that one says "Appointment Types" and has no period.
                            Return "Education Topic & Working Hours for at least one day is required."
                        End Get
                    End Property
                    ''' <summary>
                    ''' Takes a single value, shown in parentheses.
                    ''' </summary>
                    Public Shared ReadOnly Property EducationTopicListExists() As String
                        Get
                            Return "Education Topic is conflicting with another time slot ({0})."
                        End Get
                    End Property
                    Public Shared ReadOnly Property StartTimeRequired() As String
                        Get
                            ' The same literal as AppointmentSlotTemplate's StartTimeRequired,
                            ' kept separately.
                            Return "From/Start time is required."
                        End Get
                    End Property
                    Public Shared ReadOnly Property EndTimeRequired() As String
                        Get
                            ' The same literal as AppointmentSlotTemplate's EndTimeRequired.
                            Return "To/End time is required."
                        End Get
                    End Property
                    ''' <summary>
                    ''' Callers reach this text by the name NumberOfOverbookingSlotsRequired,
                    ''' but users see "Maximum Capacity". Renaming one side does not change the
                    ''' other. OverbookingLessThan below uses the same Maximum Capacity wording.
                    ''' </summary>
                    Public Shared ReadOnly Property NumberOfOverbookingSlotsRequired() As String
                        Get
                            Return "Maximum Capacity is required."
                        End Get
                    End Property
                    Public Shared ReadOnly Property StartTimeGreaterThanEndTime() As String
                        Get
                            ' Same text as the AppointmentSlotTemplate copy. Only the equal-time
                            ' wording below differs.
                            Return "From/Start time cannot be greater than To/End time."
                        End Get
                    End Property
                    Public Shared ReadOnly Property StartTimeEqualToEndTime() As String
                        Get
                            ' This class has three texts for equal or reversed times. 10:00 to
                            ' 10:00 fits this text or EndTimeEqualToStartTime, and 10:00 to 9:00
                            ' fits EndTimeLessThanOrEqualStartTime.
                            Return "Start time cannot be same as End time."
                        End Get
                    End Property

                    Public Shared ReadOnly Property StartTimeConflict() As String
                        Get
                            ' {0} and {1} are the other slot's start and end, just as in
                            ' AppointmentSlotTemplate.
                            Return "From/Start time is conflicting with another time slot ({0} - {1})."
                        End Get
                    End Property
                    Public Shared ReadOnly Property EndTimeConflict() As String
                        Get
                            ' Same two arguments as StartTimeConflict.
                            Return "To/End time is conflicting with another time slot ({0} - {1})."
                        End Get
                    End Property
                    Public Shared ReadOnly Property OverlappedTime() As String
                        Get
                            ' Takes four values: the entered range first, then the range it
                            ' overlaps.
                            Return "{0} - {1} overlap with with another time slot ({2} - {3})."
                        End Get
                    End Property
                    Public Shared ReadOnly Property WeekTemplateTimeSlotsRequired() As String
                        Get
                            Return "Appointment Types & Working Hours for at least one day is required"
                        End Get
                    End Property

                    Public Shared ReadOnly Property TimeSlotMinDurationRequirement() As String
                        Get
                            ' Same text as the AppointmentSlotTemplate copy except that this one
                            ' has no final period. The double space is also kept.
                            Return "From/Start and To/End time entered  ({0} - {1}) are below the minimum time period required for the selected appointment types"
                        End Get
                    End Property
                    Public Shared ReadOnly Property EndTimeLessThanOrEqualStartTime() As String
                        Get
                            ' Takes no arguments, unlike AssetTemplate's text of the same name,
                            ' which adds the time in parentheses.
                            Return "End time cannot be less than or equal to Start time."
                        End Get
                    End Property
                    Public Shared ReadOnly Property EndTimeEqualToStartTime() As String
                        Get
                            ' Same meaning as StartTimeEqualToEndTime with the two times named in
                            ' the other order.
                            Return "End time cannot be same as Start time."
                        End Get
                    End Property
                    Public Shared ReadOnly Property OverbookingLessThan() As String
                        Get
                            ' Equal values are allowed by the wording. A class capacity of 10 with
                            ' a maximum capacity of 10 is accepted, and a maximum of 9 is not.
                            Return "Maximum Capacity should be greater than or Equal to Class Capacity."
                        End Get
                    End Property
                    Public Shared ReadOnly Property OpenAccessLessThan() As String
                        Get
                            ' Strict in its wording. With a class capacity of 10, an open access
                            ' value of 9 is accepted and 10 is not.
                            Return "Open Access should be less than Class Capacity."
                        End Get
                    End Property
                    Public Shared ReadOnly Property AssetStartTimeConflict() As String
                        Get
                            ' The text uses {2} before {0} and {1}, so the argument order
                            ' differs from the reading order. For example, String.Format(text,
                            ' "9:00", "10:00", "Room A") gives "Selected Assets (Room A)
                            ' From/Start Time is conflicting with another time slot (9:00 -
                            ' 10:00)." Index 2 requires three arguments, or String.Format
                            ' throws FormatException.
                            Return "Selected Assets ({2}) From/Start Time is conflicting with another time slot ({0} - {1})."
                        End Get
                    End Property
                    Public Shared ReadOnly Property AssetEndTimeConflict() As String
                        Get
                            ' The assets go in as the third argument, after the start and end
                            ' of the other slot, as in AssetStartTimeConflict.
                            Return "Selected Assets ({2}) To/End time is conflicting with another time slot ({0} - {1})."
                        End Get
                    End Property
                    Public Shared ReadOnly Property AssetOverlappedTime() As String
                        Get
                            ' Same three-argument layout as AssetStartTimeConflict, with the
                            ' assets as {2} after the range.
                            Return "Selected Assets ({2}) time slot overlap with with another time slot ({0} - {1})."
                        End Get
                    End Property
                    Public Shared ReadOnly Property AssetOverlapped() As String
                        Get
                            ' Unlike AssetOverlappedTime, this text takes the assets as {0}
                            ' and no range, so it needs only one argument.
                            Return "Selected Assets ({0}) time slot overlap with with another time slot."
                        End Get
                    End Property

                End Class
                ''' <summary>
                ''' ApplyChangesConfirmation and SaveTemplateApplyConfirmation here are identical to
                ''' the AppointmentSlotTemplate.PromptMessages texts, but each is its own literal.
                ''' </summary>
                Public Class PromptMessages
                    Public Shared ReadOnly Property ApplyChangesConfirmation() As String
                        Get
                            ' For example, String.Format(text, "Tuesday") gives "...modified for
                            ' Tuesday but it was not applied.\nDo you want to apply before
                            ' continuing? ", with the trailing space kept.
                            Return "Time Slot information has been modified for {0} but it was not applied.\nDo you want to apply before continuing? "
                        End Get
                    End Property
                    Public Shared ReadOnly Property SaveTemplateApplyConfirmation() As String
                        Get
                            ' Takes the same single argument as ApplyChangesConfirmation, but asks
                            ' the user to Apply or Cancel instead of asking a yes/no question.
                            Return "Time Slot information has been modified for {0} but it was not applied.\n Please either Apply Or Cancel before continuing"
                        End Get
                    End Property
                    Public Shared ReadOnly Property TimeSlotDirtyAddOrUpdateConfirmation() As String
                        Get
                            Return "Day Specific information has been modified but it was not Added/Updated.\nDo you want to include the changes before continuing?"
                        End Get
                    End Property
                    Public Shared ReadOnly Property CancelMessage() As String
                        Get
                            ' Takes no arguments. The same words appear under
                            ' AppoinementNotificationTemplate.PromptMessages.
                            Return "Are you sure you want to navigate back and lose all changes?"
                        End Get
                    End Property
                End Class
                Public Class Information
                    Public Shared ReadOnly Property SaveSuccess() As String
                        Get
                            ' For example, String.Format(text, "Breastfeeding") gives "Nutrition
                            ' Education Class Template - Breastfeeding was saved successfully."
                            Return "Nutrition Education Class Template - {0} was saved successfully."
                        End Get
                    End Property
                    Public Shared ReadOnly Property SaveFail() As String
                        Get
                            ' Same lead and the same single argument as SaveSuccess. It ends with
                            ' "save was failed." where the other template classes end with "save
                            ' failed."
                            Return "Nutrition Education Class Template - {0} save was failed."
                        End Get
                    End Property
                    Public Shared ReadOnly Property SaveEducationTopicConfirmMessage() As String
                        Get
                            ' Takes no arguments. It asks whether entered but unadded topic data
                            ' should be saved first.
                            Return "In Education Topic section, data is entered but not Added to the Education Topic List. Do you want to save that information first?"
                        End Get
                    End Property
                    Public Shared ReadOnly Property ClassDeleteConfirmation() As String
                        Get
                            ' Sits under Information, although it is a yes/no question. Callers
                            ' reach it by that path.
                            Return "Are you sure you want to delete the selected time slot?"
                        End Get
                    End Property
                End Class
            End Class

            ''' <summary>
            ''' Texts for hours of operation. InvalidStartTime and InvalidEndTime take one
            ''' value; ConflictedStartTime and ConflictedEndTime take a range. OverlappedTime
            ''' and FallBetweenTime take two ranges, with the entered one first.
            ''' </summary>
            Public Class ClinicHoursTemplate
                Public Class ValidationErrorMessages

                    Public Shared ReadOnly Property InvalidStartTime() As String
                        Get
                            ' Same wording as AssetTemplate's StartTimeEqualOrLaterThanEndTime
                            ' apart from capitalisation, and it also takes one value in
                            ' parentheses.
                            Return "Start time cannot be later than or same as End time ({0})."
                        End Get
                    End Property
                    Public Shared ReadOnly Property InvalidEndTime() As String
                        Get
                            ' For example, String.Format(text, "9:00") gives "End time cannot be
                            ' earlier than or same as Start time (9:00)."
                            Return "End time cannot be earlier than or same as Start time ({0})."
                        End Get
                    End Property
                    Public Shared ReadOnly Property EmptyStartTime() As String
                        Get
                            ' Takes no arguments. EmptyEndTime is its counterpart.
                            Return "Start time cannot be empty."
                        End Get
                    End Property
                    Public Shared ReadOnly Property EmptyEndTime() As String
                        Get
                            ' Covers a blank end time. InvalidEndTime covers a time that was
                            ' entered.
                            Return "End time cannot be empty."
                        End Get
                    End Property
                    Public Shared ReadOnly Property InvalidClinicHoursTemplateTimeSlots() As String
                        Get
                            ' Asks the user to change hours already entered.
                            ' EmptyClinicHoursTemplateTimeSlots covers the case where none were
                            ' entered.
                            Return "Please modify Hours of Oeration."
                        End Get
                    End Property
                    Public Shared ReadOnly Property EmptyClinicHoursTemplateTimeSlots() As String
                        Get
                            ' Takes no arguments and covers a list with no hours at all.
                            Return "Please enter hours of operation."
                        End Get
                    End Property
                    Public Shared ReadOnly Property ConflictedStartTime() As String
                        Get
                            ' {0} and {1} are the start and end of the earlier hours the new start
                            ' falls into.
                            Return "Start time conflicts with a previous Hours of Operation ({0} - {1})."
                        End Get
                    End Property
                    Public Shared ReadOnly Property ConflictedEndTime() As String
                        Get
                            ' Same pair of arguments as ConflictedStartTime.
                            Return "End time conflicts with a previous Hours of Operation ({0} - {1})."
                        End Get
                    End Property
                    Public Shared ReadOnly Property OverlappedTime() As String
                        Get
                            ' For example, String.Format(text, "8:00", "10:00", "9:00", "12:00")
                            ' gives "8:00 - 10:00 overlap with previous Hours of Operation (9:00 -
                            ' 12:00)."
                            Return "{0} - {1} overlap with previous Hours of Operation ({2} - {3})."
                        End Get
                    End Property
                    Public Shared ReadOnly Property FallBetweenTime() As String
                        Get
                            ' By the wording, this text fits an entered range inside an earlier
                            ' one. For example, 10:00 - 11:00 against earlier hours of 9:00 -
                            ' 12:00.
                            Return "{0} - {1} fall between previous Hours of Operation ({2} - {3})."
                        End Get
                    End Property

                End Class
                Public Class InformationMessages
                    Public Shared ReadOnly Property SaveSuccess() As String
                        Get
                            ' The whole subject comes from {0}. For example,
                            ' String.Format(text, DayHeaderName) gives "Hours of Operation -
                            ' Day Template was saved successfully."
                            Return "{0} was saved successfully."
                        End Get
                    End Property
                    Public Shared ReadOnly Property DayHeaderName() As String
                        Get
                            ' A value meant for SaveSuccess's {0} rather than a message of its
                            ' own. It ends without a period so that SaveSuccess supplies the
                            ' ending.
                            Return "Hours of Operation - Day Template"
                        End Get
                    End Property
                    Public Shared ReadOnly Property WeekHeaderName() As String
                        Get
                            ' Week counterpart of DayHeaderName. Passed to SaveSuccess, it gives
                            ' "Hours of Operation - Week Template was saved successfully."
                            Return "Hours of Operation - Week Template"
                        End Get
                    End Property
                End Class

            End Class


        End Class

        ''' <summary>
        ''' Texts for asset maintenance. Status and Location hold the display words for the
        ''' enabled flag and the location flag.
        ''' </summary>
        Public Class AssetMaintenance
            Public Class ValidationErrorMessages
                Public Shared ReadOnly Property RequireName() As String
                    Get
                        ' Says "Name" without "Asset", unlike the label PromptMessages.Name, which
                        ' shows "Asset's Name".
                        Return "Name is required."
                    End Get
                End Property

                Public Shared ReadOnly Property DuplicateName() As String
                    Get
                        ' Takes no argument, so the clashing name is not shown.
                        Return "Name is already used."
                    End Get
                End Property
            End Class

            Public Class PromptMessages
                Public Shared ReadOnly Property ShowAll() As String
                    Get
                        ' A label for a choice that shows both active and inactive assets
                        ' together.
                        Return "Display both active and inactive assets"
                    End Get
                End Property

                Public Shared ReadOnly Property EditAsset() As String
                    Get
                        ' A fixed label with no placeholder.
                        Return "Edit asset details"
                    End Get
                End Property
                Public Shared ReadOnly Property Location() As String
                    Get
                        ' This label shares the name Location with the AssetMaintenance.Location
                        ' class below. Inside PromptMessages, the plain name Location means this
                        ' property.
                        Return "Is location"
                    End Get
                End Property

                Public Shared ReadOnly Property Name() As String
                    Get
                        ' The four field labels here all begin with "Asset's".
                        Return "Asset's Name"
                    End Get
                End Property
                Public Shared ReadOnly Property Description() As String
                    Get
                        Return "Asset's Description"
                    End Get
                End Property
                Public Shared ReadOnly Property StartDate() As String
                    Get
                        ' StartDate and EndDate are labels only. No texts in this class check the
                        ' order of the two dates.
                        Return "Asset's Start Date"
                    End Get
                End Property
                Public Shared ReadOnly Property EndDate() As String
                    Get
                        Return "Asset's End Date"
                    End Get
                End Property

            End Class

            Public Class InformationMessages
                Public Shared ReadOnly Property DetailsRequired() As String
                    Get
                        ' Takes no arguments. It prompts for details before anything is saved.
                        Return "Please enter asset details."
                    End Get
                End Property

                Public Shared ReadOnly Property SaveSuccess() As String
                    Get
                        ' For example, String.Format(text, "Scale") gives "Asset (Scale) was saved
                        ' successfully."
                        Return "Asset ({0}) was saved successfully."
                    End Get
                End Property

            End Class

            Public Class Status
                Public Shared ReadOnly Property EnabledStatus() As String
                    Get
                        ' Neither status word ends with a period, so either can stand alone in a
                        ' cell or after a label.
                        Return "Enabled"
                    End Get
                End Property

                Public Shared ReadOnly Property DisabledStatus() As String
                    Get
                        ' The counterpart of EnabledStatus for an asset that is not enabled.
                        Return "Disabled"
                    End Get
                End Property

            End Class

            Public Class Location
                Public Shared ReadOnly Property IsLocation() As String
                    Get
                        ' The value shown for the location flag when it is set. NotLocation gives
                        ' the other value.
                        Return "Yes"
                    End Get
                End Property

                Public Shared ReadOnly Property NotLocation() As String
                    Get
                        ' Like IsLocation, a single bare word with no period.
                        Return "No"
                    End Get
                End Property

            End Class
        End Class

        ''' <summary>
        ''' Together, the duration texts state the ordering: Minimum no greater than Default or
        ''' Maximum, Default between Minimum and Maximum, and Maximum greater than both. For
        ''' example, minimum 15, default 30 and maximum 60 satisfy all three wordings.
        ''' </summary>
        Public Class AppointmentType
            Public Class ValidationErrorMessages

                Public Shared ReadOnly Property NameRequired() As String
                    Get
                        ' Same text as AssetMaintenance.ValidationErrorMessages.RequireName, held
                        ' as a separate literal under a different property name.
                        Return "Name is required."
                    End Get
                End Property
                Public Shared ReadOnly Property IncreamentalDurationRequired() As String
                    Get
                        ' The incremental duration is the value that MaxDivisibleCheck,
                        ' MinDivisibleCheck and DefaultTimeDivisibleCheck measure the other
                        ' durations against.
                        Return "Incremental duration is required."
                    End Get
                End Property
                Public Shared ReadOnly Property MaxDurationRequired() As String
                    Get
                        ' The required texts for Maximum, Minimum and Default all follow the form
                        ' "<name> duration is required."
                        Return "Maximum duration is required."
                    End Get
                End Property
                Public Shared ReadOnly Property MinDurationRequired() As String
                    Get
                        Return "Minimum duration is required."
                    End Get
                End Property
                Public Shared ReadOnly Property DefaultTimeRequired() As String
                    Get
                        Return "Default duration is required."
                    End Get
                End Property
                Public Shared ReadOnly Property MaxDurationGreater() As String
                    Get
                        ' Strict in its wording. A maximum of 30 with a default of 30 matches this
                        ' text, while a maximum of 60 with a default of 30 does not.
                        Return "Maximum duration should be greater than Default and Minimum duration."
                    End Get
                End Property
                Public Shared ReadOnly Property MaxDivisibleCheck() As String
                    Get
                        ' Only this divisibility text takes an argument. {0} sits where the
                        ' sibling texts spell out Minimum or Default, so passing "Maximum"
                        ' gives "...divisible by zero with Maximum duration value."
                        Return "Incremental duration should be divisible by zero with {0} duration value."
                    End Get
                End Property
                Public Shared ReadOnly Property MinDurationGreater() As String
                    Get
                        ' "should not be greater" lets Minimum equal Default. A minimum of 30 with
                        ' a default of 30 does not match this text.
                        Return "Minimum duration should not be greater than Default and Maximum duration."
                    End Get
                End Property
                Public Shared ReadOnly Property MinDivisibleCheck() As String
                    Get
                        ' Takes no argument, unlike MaxDivisibleCheck. The duration name is fixed
                        ' in the text.
                        Return "Incremental duration should be divisible by zero with Minimum duration value."
                    End Get
                End Property
                Public Shared ReadOnly Property DefaultTimeGreater() As String
                    Get
                        ' The property name says Greater, but the text describes a range bounded
                        ' by both Minimum and Maximum.
                        Return "Default duration should be between Minimum and Maximum duration."
                    End Get
                End Property
                Public Shared ReadOnly Property DefaultTimeDivisibleCheck() As String
                    Get
                        ' Like MinDivisibleCheck, this text takes no argument.
                        Return "Incremental duration should be divisiable by zero with Default duration."
                    End Get
                End Property
                Public Shared ReadOnly Property WICCategories() As String
                    Get
                        ' By the wording, an empty category selection fails and any non-empty one
                        ' passes.
                        Return "At least one WIC Category should be selected."
                    End Get
                End Property
                Public Shared ReadOnly Property ctApptType() As String
                    Get
                        ' Takes no arguments, like the other selection texts in this class.
                        Return "A Telehealth Appointment Type should be selected."
                    End Get
                End Property
            End Class
            Public Class InformationMessages

                Public Shared ReadOnly Property SaveSuccess() As String
                    Get
                        ' For example, String.Format(text, "Checkup") gives "Checkup - Appointment
                        ' Type was saved successfully."
                        Return "{0} - Appointment Type was saved successfully."
                    End Get
                End Property
                Public Shared ReadOnly Property SubTypeSaveSuccess() As String
                    Get
                        ' Same form as SaveSuccess, with "Nutrition Education" inserted before
                        ' "Appointment Type".
                        Return "{0} - Nutrition Education Appointment Type was saved successfully."
                    End Get
                End Property
                Public Shared ReadOnly Property SaveFail() As String
                    Get
                        ' Puts {0} after "saving - " rather than at the start, so its argument
                        ' sits in a different place than in SaveSuccess, although each takes one
                        ' value.
                        Return "Error while saving - {0} Appointment Type."
                    End Get
                End Property
                Public Shared ReadOnly Property Deleted() As String
                    Get
                        ' Same layout as SaveSuccess, with the name first.
                        Return "{0} - Appointment Type was deleted successfully."
                    End Get
                End Property
                Public Shared ReadOnly Property AppointmentTypeInUse() As String
                    Get
                        ' {0} is the appointment type shown after "Appointment Type:".
                        Return "Appointment Type: {0} is being used in the MasterCalendar/Appointment Template."
                    End Get
                End Property
                Public Shared ReadOnly Property DisplayOrderSaveSuccess() As String
                    Get
                        ' Takes no arguments. DisplayOrderSaveFail is its failure counterpart.
                        Return "Appointment Type Display Order was saved successfully."
                    End Get
                End Property
                Public Shared ReadOnly Property DisplayOrderSaveFail() As String
                    Get
                        ' Names no appointment type, since the display order covers the whole
                        ' list.
                        Return "Error while saving Appointment Type Display Order."
                    End Get
                End Property
                Public Shared ReadOnly Property DeleteFail() As String
                    Get
                        ' Same layout as SaveFail, with {0} after the dash.
                        Return "Error while deleting - {0} Appointment Type."
                    End Get
                End Property
                Public Shared ReadOnly Property HourRuleCheck() As String
                    Get
                        ' Takes no arguments and names no appointment type.
                        Return "Previously created appointment types cannot be deleted."
                    End Get
                End Property
            End Class
            Public Class PromptMessages
                Public Shared ReadOnly Property AppointmentSlotDeleteConfirmation() As String
                    Get
                        ' The trailing space after the question mark is part of the text, as in
                        ' NEOnlineProviderDeleteConfirmation.
                        Return "Do you want to delete selected Appointment Slot Type? "
                    End Get
                End Property
                Public Shared ReadOnly Property NEOnlineProviderDeleteConfirmation() As String
                    Get
                        ' Takes no arguments and ends in a space.
                        Return "Do you want to delete this Online Provider? "
                    End Get
                End Property
                Public Shared ReadOnly Property DisplayOrderSave() As String
                    Get
                        ' Sits under PromptMessages, although it reports a completed change. It is
                        ' worded differently from InformationMessages.DisplayOrderSaveSuccess.
                        Return "Appoitmenttype Display Order has been changed successfully."
                    End Get
                End Property
            End Class

        End Class
        Partial Public Class Scheduling
            ''' <summary>
            ''' Texts for the master calendar. Each Mixed* text names the event kinds its action
            ''' rejects: appointment reschedule and cancel reject classes and meetings, class
            ''' cancel rejects appointments and meetings, and staff event cancel rejects classes
            ''' and appointments.
            ''' </summary>
            Public Class ClinicMasterCalendar
                ''' <summary>
                ''' All texts here take no arguments except ConcurrentAppointmentMessage2, which
                ''' takes two.
                ''' </summary>
                Public Class InformationMessages
                    Public Shared ReadOnly Property AtLeastOneAppointmentRequiredToReschedule() As String
                        Get
                            ' Takes no arguments, so the number of appointments selected is not
                            ' shown.
                            Return "Please select at least one Appointment to reschedule."
                        End Get
                    End Property
                    Public Shared ReadOnly Property AtLeastOneAppointmentRequiredToCancel() As String
                        Get
                            ' The cancel counterpart of the reschedule text above.
                            Return "Please select at least one Appointment to cancel."
                        End Get
                    End Property
                    Public Shared ReadOnly Property MixedEventsAppointmentRescheduleAction() As String
                        Get
                            ' Only the appointment reschedule has a Mixed text for rescheduling.
                            ' The other three Mixed texts are about cancelling.
                            Return "You cannot reschedule a Class or Meeting using this Functionality."
                        End Get
                    End Property
                    Public Shared ReadOnly Property MixedEventsAppointmentCancelAction() As String
                        Get
                            Return "You cannot cancel a Class or Meeting using this Functionality."
                        End Get
                    End Property
                    Public Shared ReadOnly Property MixedEventsNutritionEducationClassEventCancelAction() As String
                        Get
                            ' The only Mixed text that names Appointments among the rejected kinds
                            ' for a cancel action, alongside MixedEventsStaffEventCancelAction.
                            Return "You cannot cancel a Appointment or Meeting using this Functionality."
                        End Get
                    End Property
                    Public Shared ReadOnly Property MixedEventsStaffEventCancelAction() As String
                        Get
                            Return "You cannot cancel a Class or Appointment using this Functionality."
                        End Get
                    End Property
                    Public Shared ReadOnly Property AtLeastOneClassRequiredToCancel() As String
                        Get
                            ' Names Nutrition Education Classes, where the Mixed texts say only
                            ' "Class".
                            Return "Please select at least one Nutrition Education Class to cancel."
                        End Get
                    End Property
                    Public Shared ReadOnly Property StaffEventCancelActionConfirmation() As String
                        Get
                            ' A yes/no question with no argument. "(s)" covers one or many
                            ' selected events.
                            Return "Are you sure you want to cancel selected Staff Event(s)?"
                        End Get
                    End Property
                    Public Shared ReadOnly Property AtLeastOneStaffEventRequiredToCancel() As String
                        Get
                            ' Same form as the other "at least one" texts in this class.
                            Return "Please select at least one Staff Event to cancel."
                        End Get
                    End Property
                    Public Shared ReadOnly Property StaffEventCancelActionUnExpectedError() As String
                        Get
                            ' Takes no arguments, so no error detail is shown in the text.
                            Return "Unknown error occurred while cancelling the Staff Events."
                        End Get
                    End Property
                    Public Shared ReadOnly Property ConfirmationTitle() As String
                        Get
                            ' A title, not a message. It is a single word with no period.
                            Return "Confirmation"
                        End Get
                    End Property
                    Public Shared ReadOnly Property ConcurrentAppointmentMessage1() As String
                        Get
                            ' This text ends with a colon, so it reads as a lead-in to the
                            ' lines built from ConcurrentAppointmentMessage2. Messages 1 and 3
                            ' take no arguments.
                            Return "Some of your appointments are overlapping:"
                        End Get
                    End Property
                    Public Shared ReadOnly Property ConcurrentAppointmentMessage2() As String
                        Get
                            ' {0} is a count and {1} a slot label. For example,
                            ' String.Format(text, 3, "9:00 AM") gives "3 appointments for slot
                            ' (9:00 AM)".
                            Return "{0} appointments for slot ({1})"
                        End Get
                    End Property
                    ''' <summary>
                    ''' Reads as the closing question after the lead-in from
                    ''' ConcurrentAppointmentMessage1 and the per-slot lines, so a yes/no answer
                    ''' fits it.
                    ''' </summary>
                    Public Shared ReadOnly Property ConcurrentAppointmentMessage3() As String
                        Get
                            Return "Do you wish to proceed?"
                        End Get
                    End Property
                End Class
            End Class
            Partial Public Class AppointmentAvailabilitySearch
                Partial Public Class InformationalMessages
                End Class
            End Class
        End Class

    End Class
End Class
