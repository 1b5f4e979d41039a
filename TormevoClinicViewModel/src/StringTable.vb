Partial Public Class StringTable
    ''' <summary>
    ''' Private so code outside StringTable cannot create or inherit from it. Every text is
    ''' reached through a shared property, e.g. StringTable.GeneralCancelMessage.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Like every member of StringTable, a Shared ReadOnly property with only a getter that returns
    ''' a fixed literal. Callers read it without an instance, no code can assign it, and changing
    ''' the text means editing this getter.
    ''' </summary>
    Public Shared ReadOnly Property Test() As String
        Get
            Return "Poo"
        End Get
    End Property

    'Added central entry point for all unhandled exceptions which will replace the Error Panel on the Master Page
    Public Shared ReadOnly Property GeneralExceptionMessage() As String
        Get
            ' Format string: {0} receives the technical support contact. Without an argument
            ' String.Format throws FormatException, and shown unformatted the user sees the
            ' literal {0}.
            Return "The system has encountered an unhandled exception. Please make note of the Error ID(s) below and contact technical support at {0}."
        End Get
    End Property

    'External system not available
    Public Shared ReadOnly Property GeneralExceptionExternalSystemDown() As String
        Get
            ' Unlike GeneralExternalServiceFailure, this text takes no format argument and names
            ' no interface. It holds no braces, so passing it through String.Format, with or
            ' without arguments, returns it unchanged.
            Return "Communication from Tormevo to the External System is temporarily unavailable. The external system may be down or experiencing connectivity issues. Your work in Tormevo which does not involve the External System may continue. Please try again at a later time or notify the System Administrator."
        End Get
    End Property

    ''' <summary>Title of the asset delete prompt.</summary>
    Public Shared ReadOnly Property DeleteAssetConfirmation() As String
        Get
            ' Pairs with DeleteAssetMessage below, which gives the body of the same prompt. The
            ' two are separate properties, so a change to one leaves the other as it is.
            Return "Delete Asset"
        End Get
    End Property

    ''' <summary>The asset delete prompt: *asset* is replaced by the asset's name.</summary>
    Public Shared ReadOnly Property DeleteAssetMessage() As String
        Get
            ' *asset* is not a String.Format placeholder, so String.Format leaves it in place and
            ' the caller must swap it itself. For example, Replace("*asset*", "Scale 2") gives "Do
            ' you want to delete the asset Scale 2? Appointments that use it from today on will be
            ' listed." No format parsing runs, so an asset name that contains braces comes through
            ' as typed.
            Return "Do you want to delete the asset *asset*? Appointments that use it from today on will be listed."
        End Get
    End Property

    ''' <summary>
    ''' Puts SAVE in capitals inside a yes-or-no question. The text names no buttons, unlike
    ''' GeneralDataCollisionMessage, so the dialog that shows it must offer answers that plainly map
    ''' to saving or not saving.
    ''' </summary>
    Public Shared ReadOnly Property GeneralCancelMessage() As String
        Get
            Return "Do you want to SAVE your changes before continuing?"
        End Get
    End Property

    ''' <summary>
    ''' For example, String.Format(GeneralDataCollisionMessage, "UserA") gives "...previously
    ''' updated by 'UserA'.  Select one of the following options...". The double spaces after each
    ''' sentence are part of the literal and appear as typed.
    ''' </summary>
    Public Shared ReadOnly Property GeneralDataCollisionMessage() As String
        Get
            ' Format string: {0} is the name of the user who saved last, shown inside single
            ' quotes. The text names YES, NO and CANCEL with their outcomes, so it belongs
            ' with a three-button dialog and must change if the buttons do.
            Return "A data collision condition has been detected.  The information you are attempting to save was previously updated by '{0}'.  Select one of the following options.  YES to overwrite the previous user's information, NO to cancel the save operation and continue, potentially losing your changes or CANCEL to abort the save operation and not continue."
        End Get
    End Property

    ''' <summary>
    ''' For example, String.Format(GeneralExternalServiceFailure, "Eligibility") yields "A
    ''' communication failure has occurred with the 'Eligibility' interface.  Please try again
    ''' later...". Calling String.Format without the argument throws FormatException instead.
    ''' </summary>
    Public Shared ReadOnly Property GeneralExternalServiceFailure() As String
        Get
            ' {0} is the interface name. The quotes are already in the text, so the caller
            ' passes the name without quotes.
            Return "A communication failure has occurred with the '{0}' interface.  Please try again later or contact technical support if this error needs immediate attention."
        End Get
    End Property

    ''' <summary>
    ''' This question ends in "Save" with a capital S, while the three-line variant below uses
    ''' "save". Any test or lookup that compares the shown text must match the exact form it
    ''' expects.
    ''' </summary>
    Public Shared ReadOnly Property GeneralWarningMessage() As String
        Get
            ' Short form. GeneralWarningMessageWithSaveAndCancel below adds the OK and Cancel
            ' instructions.
            Return "There are warnings. Are you sure you want to Save?"
        End Get
    End Property

    ''' <summary>
    ''' String.Format ignores extra arguments, so passing "City" plus a second value still gives
    ''' "City is a required field.". The fixed texts elsewhere in StringTable say the same thing for
    ''' their own fields without any formatting step.
    ''' </summary>
    Public Shared ReadOnly Property GeneralRequiredFieldMessage() As String
        Get
            ' Generic form of the many fixed "... is a required field." texts below. {0} is
            ' the field's display name, e.g. "City" gives "City is a required field."
            Return "{0} is a required field."
        End Get
    End Property

    ''' <summary>
    ''' The second and third lines name OK and Cancel, so this text belongs in a dialog that offers
    ''' exactly those two buttons. GeneralWarningMessageWithSaveAndCancelTitle supplies the caption
    ''' for the same dialog.
    ''' </summary>
    Public Shared ReadOnly Property GeneralWarningMessageWithSaveAndCancel() As String
        Get
            ' vbCrLf splits this into three lines. The second and third lines begin with a
            ' space, which shows as a leading indent on those lines.
            Return "There are warnings. Are you sure you want to save?" & vbCrLf & " Click OK to save." & vbCrLf & " Click Cancel to stay on the same page."
        End Get
    End Property
    Public Shared ReadOnly Property GeneralWarningMessageWithSaveAndCancelTitle() As String
        Get
            ' Paired by name with GeneralWarningMessageWithSaveAndCancel as its dialog title.
            Return "Confirmation"
        End Get
    End Property

    ''' <summary>
    ''' A caption with no placeholders. These words appear in no other property of StringTable, so
    ''' an edit here reaches only the callers of this property.
    ''' </summary>
    Public Shared ReadOnly Property TormevoWICHelp() As String
        Get
            Return "Tormevo WIC Help"
        End Get
    End Property

    ''' <summary>
    ''' A yes-or-no question about clearing the current file choice. It carries no file name, so a
    ''' caller that wants to show which file is meant must add that text itself.
    ''' </summary>
    Public Shared ReadOnly Property UnselectFile() As String
        Get
            Return "Do your really want to unselect the file?"
        End Get
    End Property

    ''' <summary>
    ''' Names no file and gives no reason. Any detail about the rejected image must be shown
    ''' separately from this text.
    ''' </summary>
    Public Shared ReadOnly Property InvalidImageFileSelected() As String
        Get
            Return "The selected image file was invalid."
        End Get
    End Property

    ''' <summary>
    ''' The three texts here differ only in their last word: Pass, Fail or Abandon. Each asks for at
    ''' least one table value marked with that word. A table with Pass and Fail values but no
    ''' Abandon value therefore matches only NoAbandonValueMessage.
    ''' </summary>
    Public Shared ReadOnly Property NoPassValueMessage() As String
        Get
            Return "Please set up at least one value in the table as Pass."
        End Get
    End Property
    ''' <summary>
    ''' Fail counterpart of NoPassValueMessage. Keep all three sentences worded alike so the
    ''' messages read as one set.
    ''' </summary>
    Public Shared ReadOnly Property NoFailValueMessage() As String
        Get
            Return "Please set up at least one value in the table as Fail."
        End Get
    End Property
    ''' <summary>
    ''' Abandon counterpart of the two texts above. It has no placeholder, so the caller shows it as
    ''' is.
    ''' </summary>
    Public Shared ReadOnly Property NoAbandonValueMessage() As String
        Get
            Return "Please set up at least one value in the table as Abandon."
        End Get
    End Property

    ''' <summary>
    ''' Exists only for grouping: the text is read as
    ''' StringTable.TormevoReleasePath.WarningMessages.ReleasePath. Unlike StringTable, this class
    ''' declares no constructor, so Visual Basic gives it a public parameterless one, though an
    ''' instance serves no purpose when every member is Shared.
    ''' </summary>
    Public Class TormevoReleasePath
        Public Class WarningMessages
            Public Shared ReadOnly Property ReleasePath() As String
                Get
                    Return "The Tormevo release source location path is invalid."
                End Get
            End Property
        End Class
    End Class

    ' Spell Check
    Public Class CustomSpellCheckDictionaryPath
        ''' <summary>
        ''' The text below refers to a URL that could not be validated, so the setting behind this
        ''' warning holds a URL even though the class name says Path.
        ''' </summary>
        Public Class WarningMessages
            ''' <summary>
            ''' The property shares its name with the outer class. Callers reach it as
            ''' CustomSpellCheckDictionaryPath.WarningMessages.CustomSpellCheckDictionaryPath.
            ''' </summary>
            Public Shared ReadOnly Property CustomSpellCheckDictionaryPath() As String
                Get
                    Return "The provided URL could not be validated for the custom spell check dictionary path."
                End Get
            End Property
        End Class
    End Class

    ''' <summary>
    ''' Holds a single required-field text. Its wording matches
    ''' ConfigurationSettings.ErrorMessages.EBTStateFIPSCode except for the "(EBT Only)" suffix, so
    ''' a change to the field caption should be made in both.
    ''' </summary>
    Public Class StateFipsCode
        Public Class ErrorMessages
            ''' <summary>
            ''' Reached as StateFipsCode.ErrorMessages.StateFipsCode. The repeated name resolves
            ''' by its qualified path.
            ''' </summary>
            Public Shared ReadOnly Property StateFipsCode() As String
                Get
                    Return "State FIPS Code is a required field."
                End Get
            End Property
        End Class
    End Class

    ''' <summary>
    ''' Its ErrorMessages class mixes required-field texts of the form "&lt;caption&gt; is a
    ''' required field." with range rules, cross-field rules, and a few storage and printing texts.
    ''' Every member is reached by its full path, so moving one to another class changes the path
    ''' every caller uses.
    ''' </summary>
    Public Class ConfigurationSettings
        Public Class ErrorMessages
            ''' <summary>
            ''' Together with the next property, this covers the two inputs of the
            ''' DaysToRemoveTelehealthDocsNData rule. This one covers an empty documents field, and
            ''' the comparison needs both values present before it can pass or fail.
            ''' </summary>
            Public Shared ReadOnly Property NoOfDaysAfterApptToRemoveTelehealthDocuments() As String
                Get
                    Return "Days After Appointment To Remove Telehealth Documents is a required field."
                End Get
            End Property
            ''' <summary>
            ''' Data counterpart of the documents text above. Both captions share the "Days After
            ''' Appointment To Remove Telehealth" opening, and that opening should stay in step with
            ''' the wording of the comparison text below.
            ''' </summary>
            Public Shared ReadOnly Property NoOfDaysAfterApptToRemoveTelehealthData() As String
                Get
                    Return "Days After Appointment To Remove Telehealth Data is a required field."
                End Get
            End Property

            Public Shared ReadOnly Property DaysToRemoveTelehealthDocsNData() As String
                Get
                    ' Cross-field rule: the documents value must not exceed the data value.
                    ' E.g. documents 30 and data 60 passes, 60 and 30 fails, and equal values
                    ' pass.
                    Return "Days to Remove Telehealth Documents must be less than or equal Days to Remove Telehealth Data."
                End Get
            End Property

            ''' <summary>
            ''' The property name says Expiry while the caption says Expiration. Callers look the
            ''' text up by the property name, and users see only the caption.
            ''' </summary>
            Public Shared ReadOnly Property ApplicationExpiryDays() As String
                Get
                    Return "Application Expiration Days is a required field."
                End Get
            End Property

            ''' <summary>
            ''' Biochemical and Anthropometric cut-offs are two separate settings, each with its own
            ''' required text. Neither text states a range or an order between them.
            ''' </summary>
            Public Shared ReadOnly Property BioChemicalCutOffDays() As String
                Get
                    Return "Biochemical Cut-Off Days is a required field."
                End Get
            End Property

            Public Shared ReadOnly Property AnthropometricCutOffDays() As String
                Get
                    Return "Anthropometric Cut-Off Days is a required field."
                End Get
            End Property

            Public Shared ReadOnly Property NoOfDaysBeforeRecertificationStarts() As String
                Get
                    ' The caption "No. of Days Before Re-Certification Is Enabled" differs from
                    ' the property name. The full stop after No is part of the literal and shows
                    ' as typed.
                    Return "No. of Days Before Re-Certification Is Enabled is a required field."
                End Get
            End Property

            ''' <summary>
            ''' Full Term and Pre-Term Cutoff have separate required texts. Neither states a
            ''' relation between the two week counts, so any ordering rule between them would need a
            ''' text of its own.
            ''' </summary>
            Public Shared ReadOnly Property WeeksGestationFullTerm() As String
                Get
                    Return "Weeks Gestation Full Term is a required field."
                End Get
            End Property

            Public Shared ReadOnly Property WeeksGestationPreTermCutoff() As String
                Get
                    Return "Weeks Gestation Pre-Term Cutoff is a required field."
                End Get
            End Property

            ''' <summary>
            ''' Counts seconds rather than days, unlike most settings around it. The unit appears
            ''' only in the caption.
            ''' </summary>
            Public Shared ReadOnly Property ClinicDashboardRefreshSeconds() As String
                Get
                    Return "Clinic Dashboard Refresh Seconds is a required field."
                End Get
            End Property

            'No of days before Bloodwork is Due alert text changed
            Public Shared ReadOnly Property AlertBloodworkDueDate() As String
                Get
                    ' "#Days" is literal text. String.Format treats only braces as special, so
                    ' this passes through unchanged.
                    Return "Alert Bloodwork is Due in #Days is a required field."
                End Get
            End Property

            ''' <summary>
            ''' Uses the plural "State FIPS Codes to Filter By", which sets it apart from the
            ''' singular StateFipsCode.ErrorMessages.StateFipsCode and EBTStateFIPSCode texts.
            ''' </summary>
            Public Shared ReadOnly Property GeographicAreaStates() As String
                Get
                    Return "State FIPS Codes to Filter By is a required field."
                End Get
            End Property

            ''' <summary>
            ''' The caption includes the "Filter Variable:" prefix and the "(days)" unit, and both
            ''' are shown to the user as part of the text.
            ''' </summary>
            Public Shared ReadOnly Property ContractExpiresInDays() As String
                Get
                    Return "Filter Variable: Contract Expires in (days) is a required field."
                End Get
            End Property

            Public Shared ReadOnly Property MinimumPeerGroupDays() As String
                Get
                    Return "Minimum Same-Peer Group Days is a required field."
                End Get
            End Property

            Public Shared ReadOnly Property ApplyPeerGroupDelay() As String
                Get
                    Return "Peer Group Delay is a required field."
                End Get
            End Property

            ''' <summary>
            ''' This setting counts months, unlike the day-based settings around it. The unit is
            ''' stated only inside the caption.
            ''' </summary>
            Public Shared ReadOnly Property PastWICSaleInMonth() As String
                Get
                    Return "Past WIC Sales History in Months is a required field."
                End Get
            End Property

            ''' <summary>
            ''' String.Format treats only braces as special, so the % sign is ordinary text. This
            ''' and the other percent texts need no escaping.
            ''' </summary>
            Public Shared ReadOnly Property PercentUsedforPunitiveAmount() As String
                Get
                    Return "% Used To Compute Punitive Amount is a required field."
                End Get
            End Property

            ''' <summary>
            ''' The per-violation and per-investigation caps are separate settings with separate
            ''' texts. Neither text says that one must not exceed the other.
            ''' </summary>
            Public Shared ReadOnly Property MaxAmountPerViolation() As String
                Get
                    Return "Maximum CMP Per Violation is a required field."
                End Get
            End Property

            Public Shared ReadOnly Property MaxAmountPerInvestigation() As String
                Get
                    Return "Maximum CMP Per Investigation is a required field."
                End Get
            End Property

            ''' <summary>
            ''' Reduction and Increase each have their own required text. No text here links the two
            ''' percentages.
            ''' </summary>
            Public Shared ReadOnly Property MaxPercentCMPReduction() As String
                Get
                    Return "Maximum % CMP Reduction is a required field."
                End Get
            End Property

            Public Shared ReadOnly Property MaxPercentCMPIncrease() As String
                Get
                    Return "Maximum % CMP Increase is a required field."
                End Get
            End Property

            ''' <summary>
            ''' The caption "Investigation Case Duration Alert Limit" shares no words with the
            ''' property name, so a search by one will not find the other.
            ''' </summary>
            Public Shared ReadOnly Property VendorOpenInvestigationMaximumDays() As String
                Get
                    Return "Investigation Case Duration Alert Limit is a required field."
                End Get
            End Property

            Public Shared ReadOnly Property MaxTrainingEventParticipantsPerVendor() As String
                Get
                    Return "Max Training Event Participants Per Vendor is a required field."
                End Get
            End Property

            Public Shared ReadOnly Property HighRiskExpirationDays() As String
                Get
                    Return "High Risk Expiration Days a required field."
                End Get
            End Property

            ''' <summary>
            ''' Annual training and mandatory training each have a due-day setting. The mandatory
            ''' text below counts its days from the violation date, while this one states no
            ''' starting point.
            ''' </summary>
            Public Shared ReadOnly Property VendorAnnualTrainingDueDays() As String
                Get
                    Return "Number of days to complete annual training is a required field."
                End Get
            End Property

            Public Shared ReadOnly Property VendorMandatoryTrainingDueDays() As String
                Get
                    Return "Number of days to complete mandatory training from violation date is a required field."
                End Get
            End Property

            ''' <summary>
            ''' This text and the next three cover price survey settings: how far in the future an
            ''' effective date may be, a lock-out before resubmitting, a grace period, and a maximum
            ''' number of attempts. Each has only a required-field text here.
            ''' </summary>
            Public Shared ReadOnly Property PriceSurveyEffectiveDateMaxDaysInFuture() As String
                Get
                    Return "Price Survey Effective Date Max Days In Future is a required field."
                End Get
            End Property

            Public Shared ReadOnly Property MinimumWaitDaysToResubmitPriceSurvey() As String
                Get
                    Return "Price Survey Resubmission Lock Out Period (days) is a required field."
                End Get
            End Property

            Public Shared ReadOnly Property MaximumDaysGracePriceSurveyResubmissionAllowed() As String
                Get
                    Return "Price Survey Resubmission Grace Period (days) is a required field."
                End Get
            End Property

            Public Shared ReadOnly Property PriceSurveyResubmissionsAllowed() As String
                Get
                    Return "Price Survey Resubmission Maximum Attempts is a required field."
                End Get
            End Property

            ''' <summary>
            ''' Review Periods is a count, while the next text gives a length in years. Each has its
            ''' own required text.
            ''' </summary>
            Public Shared ReadOnly Property RoutineMonitoringVisitReviewPeriods() As String
                Get
                    Return "Routine Monitoring Visit Review Periods is a required field."
                End Get
            End Property

            Public Shared ReadOnly Property RoutineMonitoringVisitReviewLength() As String
                Get
                    Return "Routine Monitoring Visit Review Length (In Years) is a required field."
                End Get
            End Property

            ''' <summary>
            ''' The caption adds "Default", which the property name lacks.
            ''' </summary>
            Public Shared ReadOnly Property ReviewPeriodMonths() As String
                Get
                    Return "Review Period Months Default is a required field."
                End Get
            End Property

            ''' <summary>
            ''' Threshold and lifetime days are separate sanction point settings, each with its own
            ''' required text. No text states a rule between them.
            ''' </summary>
            Public Shared ReadOnly Property SanctionPointDisqualificationThreshold() As String
                Get
                    Return "Sanction Point Disqualification Threshold is a required field."
                End Get
            End Property

            Public Shared ReadOnly Property SanctionPointLifetimeDays() As String
                Get
                    Return "Sanction Point Lifetime Days is a required field."
                End Get
            End Property

            ''' <summary>
            ''' First probation, second probation and probation end each have their own required
            ''' text. No text here orders the three day counts against each other.
            ''' </summary>
            Public Shared ReadOnly Property FirstProbationAlertDays() As String
                Get
                    Return "First Probation Days is a required field."
                End Get
            End Property

            Public Shared ReadOnly Property SecondProbationAlertDays() As String
                Get
                    Return "Second Probation Days is a required field."
                End Get
            End Property

            Public Shared ReadOnly Property ProbationEndDays() As String
                Get
                    Return "Probation End Days is a required field."
                End Get
            End Property

            ''' <summary>
            ''' The percentage targets here and below all follow the same required-field pattern,
            ''' with the % sign kept as literal text.
            ''' </summary>
            Public Shared ReadOnly Property MinStateMatchingFMAdminPercent() As String
                Get
                    Return "Min State Matching FMAdmin % is a required field."
                End Get
            End Property

            Public Shared ReadOnly Property TargetFoodExpensePercent() As String
                Get
                    Return "Target Food Expense % is a required field."
                End Get
            End Property

            Public Shared ReadOnly Property TargetNsaAdminPercent() As String
                Get
                    Return "Target NSA Admin % is a required field."
                End Get
            End Property

            Public Shared ReadOnly Property TargetNsaBreastfeedingPercent() As String
                Get
                    Return "Target NSA Breastfeeding % is a required field."
                End Get
            End Property

            Public Shared ReadOnly Property TargetStateToFederalParticipantCostPercent() As String
                Get
                    Return "Target State-To-Federal Participant Cost % is a required field."
                End Get
            End Property
            Public Shared ReadOnly Property FoodStandardPercentage() As String
                Get
                    ' Several Standard % and Exception % properties below return this same
                    ' text. The property name, not the text, tells which setting raised it.
                    Return "Enter Standard % is a required field."
                End Get
            End Property

            ''' <summary>
            ''' Returns the same text as NSAExceptionPercentage, FMAdminExceptionPercentage and
            ''' FMFoodExceptionPercentage. Four properties share one Exception text, and four share
            ''' one Standard text.
            ''' </summary>
            Public Shared ReadOnly Property FoodExceptionPercentage() As String
                Get
                    Return "Enter Exception % is a required field."
                End Get
            End Property

            ''' <summary>
            ''' The minimum and maximum each have three texts: a required text here, a 0 through 90
            ''' range text, and a cross check that the minimum is at most the maximum.
            ''' </summary>
            Public Shared ReadOnly Property FoodBasketAnalysisMinimumDaysRequired() As String
                Get
                    Return "Food Basket Analysis Minimum Days is a required field."
                End Get
            End Property

            Public Shared ReadOnly Property FoodBasketAnalysisMaximumDaysToAnalyze() As String
                Get
                    Return "Food Basket Analysis Maximum Days To Analyzeis a required field."
                End Get
            End Property

            Public Shared ReadOnly Property FoodBasketAnalysisMinimumDaysOutsideRange() As String
                Get
                    ' The 0 through 90 bound appears only in this text and the one below. If
                    ' the checked range changes, both texts must change with it.
                    Return "Food Basket Analysis Minimum Days must be from 0 through 90."
                End Get
            End Property

            ''' <summary>
            ''' The bounds are inclusive, so 0 and 90 are accepted while 91 or -1 would receive this
            ''' text.
            ''' </summary>
            Public Shared ReadOnly Property FoodBasketAnalysisMaximumDaysOutsideRange() As String
                Get
                    Return "Food Basket Analysis Maximum Days must be from 0 through 90."
                End Get
            End Property

            Public Shared ReadOnly Property FoodBasketAnalysis_MinimumDaysGreaterThanMaximumDays() As String
                Get
                    ' Pairs with the two range texts above. Each bound can be in range while
                    ' Minimum still exceeds Maximum, e.g. Minimum 60 and Maximum 30.
                    Return "Food Basket Analysis Minimum Days must be less than or equal to Maximum Days."
                End Get
            End Property
            Public Shared ReadOnly Property NSAStandardPercentage() As String
                Get
                    ' Identical to FoodStandardPercentage, so the message alone cannot tell
                    ' the NSA field from the Food one.
                    Return "Enter Standard % is a required field."
                End Get
            End Property

            Public Shared ReadOnly Property NSAExceptionPercentage() As String
                Get
                    Return "Enter Exception % is a required field."
                End Get
            End Property

            Public Shared ReadOnly Property FMAdminStandardPercentage() As String
                Get
                    Return "Enter Standard % is a required field."
                End Get
            End Property

            Public Shared ReadOnly Property FMAdminExceptionPercentage() As String
                Get
                    Return "Enter Exception % is a required field."
                End Get
            End Property

            Public Shared ReadOnly Property FMFoodStandardPercentage() As String
                Get
                    Return "Enter Standard % is a required field."
                End Get
            End Property

            Public Shared ReadOnly Property FMFoodExceptionPercentage() As String
                Get
                    Return "Enter Exception % is a required field."
                End Get
            End Property
            ''' <summary>
            ''' The property names write 2 where the texts say -to-. The texts carry the hyphenated
            ''' captions that users see.
            ''' </summary>
            Public Shared ReadOnly Property NSA2NSA() As String
                Get
                    Return "NSA-to-NSA % is a required field."
                End Get
            End Property
            Public Shared ReadOnly Property NSA2MIS() As String
                Get
                    Return "NSA-to-MIS % is a required field."
                End Get
            End Property
            ''' <summary>
            ''' Declared without the empty parentheses most properties here use. In Visual Basic
            ''' both forms declare the same parameterless property, so callers read it the same way.
            ''' </summary>
            Public Shared ReadOnly Property NSAThreshold As String
                Get
                    Return "NSA-Conversion-Threshold is a required field."
                End Get
            End Property
            Public Shared ReadOnly Property FoodThreshold As String
                Get
                    Return "Food-Conversion-Threshold is a required field."
                End Get
            End Property

            Public Shared ReadOnly Property RegionalAreaName() As String
                Get
                    ' Required only when Utilize Regional Areas is selected. With it cleared,
                    ' an empty name does not raise this text.
                    Return "Regional Area Name is a required field when Utilize Regional Areas is selected."
                End Get
            End Property

            ''' <summary>
            ''' The caption starts with the % sign, so the message opens with that symbol.
            ''' </summary>
            Public Shared ReadOnly Property MonitoringPercent() As String
                Get
                    Return "% of Local Agencies to Monitor is a required field."
                End Get
            End Property

            ''' <summary>
            ''' The purchase count and the card-detail count are separate required texts. The second
            ''' caption speaks of EBT Card Details, which its property name calls CardIssuances.
            ''' </summary>
            Public Shared ReadOnly Property PurchasesCount() As String
                Get
                    Return "Max Requested Count For Purchases is a required field."
                End Get
            End Property


            Public Shared ReadOnly Property CardIssuancesCount() As String
                Get
                    Return "Max Requested Count For EBT Card Details is a required field."
                End Get
            End Property

            ''' <summary>
            ''' The caption reads only "Number Length" and does not say which number, so the
            ''' surrounding screen must give that context.
            ''' </summary>
            Public Shared ReadOnly Property EbtCardNumberLength() As String
                Get
                    Return "Number Length is a required field."
                End Get
            End Property

            Public Shared ReadOnly Property EbtCardIssuerIdentificationNumbers() As String
                Get
                    Return "Issuer Identification Numbers is a required field."
                End Get
            End Property

            ''' <summary>
            ''' The EBT and MIS system IDs are separate required texts that follow the same pattern.
            ''' </summary>
            Public Shared ReadOnly Property WICEBTSystemID() As String
                Get
                    Return "WIC EBT System ID is a required field."
                End Get
            End Property

            Public Shared ReadOnly Property WICMISSystemID() As String
                Get
                    Return "WIC MIS System ID is a required field."
                End Get
            End Property

            Public Shared ReadOnly Property EBTStateFIPSCode() As String
                Get
                    ' The "(EBT Only)" suffix keeps this text apart from
                    ' StateFipsCode.ErrorMessages.StateFipsCode, which otherwise reads the
                    ' same.
                    Return "State FIPS Code (EBT Only) is a required field."
                End Get
            End Property

            ''' <summary>
            ''' The caption gives the unit as seconds.
            ''' </summary>
            Public Shared ReadOnly Property EbtAuthenticationTimeout() As String
                Get
                    Return "EBT Authentication Timeout (in seconds) is a required field."
                End Get
            End Property
            Public Shared ReadOnly Property MessageVersion() As String
                Get
                    Return "Message Version is a required field."
                End Get
            End Property

            Public Shared ReadOnly Property ManualFoodInstrumentProcessTypeRequiredForNonEBTSetup() As String
                Get
                    ' Applies only to a non-EBT setup.
                    Return "Manual food instrument process type is required for non-EBT Setup."
                End Get
            End Property

            ''' <summary>
            ''' The account and routing numbers come in a plain form and an FM form. The FM texts
            ''' carry the "FM" prefix, so the two pairs read apart.
            ''' </summary>
            Public Shared ReadOnly Property CheckAccountNumber() As String
                Get
                    Return "Check Account Number is a required field."
                End Get
            End Property

            Public Shared ReadOnly Property CheckRoutingNumber() As String
                Get
                    Return "Check Routing Number is a required field."
                End Get
            End Property

            Public Shared ReadOnly Property FMCheckAccountNumber() As String
                Get
                    Return "FM Check Account Number is a required field."
                End Get
            End Property

            Public Shared ReadOnly Property FMCheckRoutingNumber() As String
                Get
                    Return "FM Check Routing Number is a required field."
                End Get
            End Property

            Public Shared ReadOnly Property SelectedVoidReasonRequired() As String
                Get
                    ' Required only when the FI is voided automatically after a Force Pay.
                    Return "When automatically voiding the FI after a Force Pay, the Void Reason is a required field."
                End Get
            End Property

            ''' <summary>
            ''' This text and FIExpiresafterDays differ only by the "FM" prefix in the caption.
            ''' </summary>
            Public Shared ReadOnly Property FMExpiresafterDays() As String
                Get
                    Return "FM Food Instrument Expires After Days is a required field."
                End Get
            End Property

            Public Shared ReadOnly Property CheckBlockLength() As String
                Get
                    Return "Check Block Length is a required field."
                End Get
            End Property

            ''' <summary>
            ''' This required text and MaximumNumberOfLinesAllowedPerCheck below cover the two
            ''' values that PerCheckCrossValidation compares.
            ''' </summary>
            Public Shared ReadOnly Property MaximumNumberofFoodItemsAllowedPerCheck() As String
                Get
                    Return "Maximum Number of Food Items Allowed per Check is a required field."
                End Get
            End Property

            Public Shared ReadOnly Property PerCheckCrossValidation() As String
                Get
                    ' Strictly greater: equal counts fail. E.g. 5 lines and 5 food items is
                    ' rejected, while 6 lines and 5 food items passes.
                    Return "The number of Lines allowed per check must be greater than the number of Food Items allowed per check."
                End Get
            End Property

            ''' <summary>
            ''' Covers an empty line count. The comparison with food items has its own text above.
            ''' </summary>
            Public Shared ReadOnly Property MaximumNumberOfLinesAllowedPerCheck() As String
                Get
                    Return "Maximum Number of Lines Allowed per Check is a required field."
                End Get
            End Property

            Public Shared ReadOnly Property FIExpiresafterDays() As String
                Get
                    Return "Food Instrument Expires After Days is a required field."
                End Get
            End Property
            ''' <summary>
            ''' FDTS is kept as it stands. The caption counts days before it.
            ''' </summary>
            Public Shared ReadOnly Property NumberOfDaysPriorToFDTS() As String
                Get
                    Return "Number of days prior to FDTS to Issue Benefits is a required field."
                End Get
            End Property
            Public Shared ReadOnly Property MedicalDocumentationDuration() As String
                Get
                    ' Cross-field rule: Maximum must be at least Default. Equal values pass.
                    Return "Maximum Medical Documentation Duration Should not be leass than Default Medical Documentation Duration."
                End Get
            End Property
            ''' <summary>
            ''' The captions of this text and the next two share no words with their property names.
            ''' Callers use the name, and users see the caption.
            ''' </summary>
            Public Shared ReadOnly Property NumberActiveVendorSurveyForAssessment() As String
                Get
                    Return "Count of active vendor surveys is a required field."
                End Get
            End Property
            Public Shared ReadOnly Property ActiveNumberOfDaysPriceSurvey() As String
                Get
                    Return "Span in Days is a required field."
                End Get
            End Property
            Public Shared ReadOnly Property StatewideAveragePerUPCComparedToCategory() As String
                Get
                    Return "Category percentage threshold is a required field."
                End Get
            End Property

            ''' <summary>
            ''' Cancellation and reschedule limits are separate settings, each with its own required
            ''' text. The "#" in the caption is plain text to String.Format.
            ''' </summary>
            Public Shared ReadOnly Property MaximmumNoOfAppointmentCancellatationAllowedForParticipants() As String
                Get
                    Return "Max # of appointment cancellation allowed is a required field."
                End Get
            End Property

            Public Shared ReadOnly Property MaximmumNoOfAppointmentRescheduleAllowedForParticipants() As String
                Get
                    Return "Max # of appointment reschedule allowed is a required field."
                End Get
            End Property
            ''' <summary>
            ''' Covers an empty value. NumberOfDaysToAppealLowerLimit covers a value that is present
            ''' but too small. For example, String.Format of that text with 10 gives "The number of
            ''' days to appeal cannot be less than 10."
            ''' </summary>
            Public Shared ReadOnly Property NumberOfDaysToAppeal() As String
                Get
                    Return "Number of Days to Appeal is a required field."
                End Get
            End Property

            Public Shared ReadOnly Property NumberOfDaysToAppealLowerLimit() As String
                Get
                    ' {0} is the lowest allowed number of days. The text only shows the bound
                    ' and does not enforce it.
                    Return "The number of days to appeal cannot be less than {0}."
                End Get
            End Property

            ''' <summary>
            ''' Each of the next five texts names one file-name setting. The caption of
            ''' ResultsFileName adds "Autodialer", which its property name lacks.
            ''' </summary>
            Public Shared ReadOnly Property InitialCertificationFileName() As String
                Get
                    Return "Initial Certification File Name is a required field."
                End Get
            End Property

            Public Shared ReadOnly Property NutritionEducationFileName() As String
                Get
                    Return "Nutrition Education File Name is a required field."
                End Get
            End Property

            Public Shared ReadOnly Property MissedInitialCertificationFileName() As String
                Get
                    Return "Missed Initial Certification File Name is a required field."
                End Get
            End Property

            Public Shared ReadOnly Property MissedNutritionEducationFileName() As String
                Get
                    Return "Missed Nutrition Education File Name is a required field."
                End Get
            End Property

            Public Shared ReadOnly Property ResultsFileName() As String
                Get
                    Return "Autodialer Results File Name is a required field."
                End Get
            End Property

            ''' <summary>
            ''' Declared without empty parentheses, which in Visual Basic gives the same
            ''' parameterless property as the other form.
            ''' </summary>
            Public Shared ReadOnly Property DuplicateAppointmentsRestrictionNumberOfDays As String
                Get
                    Return "Restrict Duplicate Appointments Within Number of Days is a required field."
                End Get
            End Property
            ''' <summary>
            ''' The start and end offsets count days, as their captions say. Neither text states
            ''' that the start must come before the end.
            ''' </summary>
            Public Shared ReadOnly Property NextPossibleAppointmentStartDateOffset() As String
                Get
                    Return "Next Possible Appointment Start Date OffSet - (No of Days) is a required field."
                End Get
            End Property
            Public Shared ReadOnly Property NextPossibleAppointmentEndDateOffset() As String
                Get
                    Return "Next Possible Appointment End Date Offset - (No of Days) is a required field."
                End Get
            End Property

            ''' <summary>
            ''' These storage, PDF and printing texts sit under ConfigurationSettings.ErrorMessages
            ''' and are reached through that path like the settings texts around them.
            ''' </summary>
            Public Shared ReadOnly Property NotEnoughStorageSpaceMessage() As String
                Get
                    Return "This is not enough space in Isolated Storage"
                End Get
            End Property

            Public Shared ReadOnly Property ErrorDisplayingPDF() As String
                Get
                    Return "There was an error displaying the PDF document."
                End Get
            End Property

            ''' <summary>
            ''' The three "Cannot print." texts share a first sentence and differ by cause: machine
            ''' dependencies, a missing file, or an undetected printer.
            ''' </summary>
            Public Shared ReadOnly Property ErrorPrintingPDF() As String
                Get
                    Return "Cannot print. Please verify your machine meets dependency requirements and try again."
                End Get
            End Property

            Public Shared ReadOnly Property ErrorPrintingFile() As String
                Get
                    Return "Cannot print. The file being printed was not found."
                End Get
            End Property

            Public Shared ReadOnly Property ErrorNoPrinter() As String
                Get
                    Return "Cannot print.  The target printer was not detected."
                End Get
            End Property

            Public Shared ReadOnly Property PlaceCAPOrderInAdvanceDays() As String
                Get
                    ' Zero is rejected as well as negatives, so 1 is the smallest accepted
                    ' value.
                    Return "Number of days in advance to send CAP file should be greater than zero."
                End Get
            End Property

            ''' <summary>
            ''' The quotes around the sample address are part of the text, so users see them.
            ''' </summary>
            Public Shared ReadOnly Property BatchProcessFailureRecipientEmailInvalidFormat() As String
                Get
                    Return "Please enter batch process failure recipient email in the following format: 'Name@Company.com'."
                End Get
            End Property

            Public Shared ReadOnly Property ComplianceBuyRedeemedSearchMonths() As String
                Get
                    Return "Compliance Buy Redeemed Date Range (Months) is a required field."
                End Get
            End Property

            ''' <summary>
            ''' Covers an empty field. MasterCalendarTimeSlotPurgeDaysRange below covers a present
            ''' value outside the range: 0 or 1000 matches that text, while 1 and 999 pass.
            ''' </summary>
            Public Shared ReadOnly Property MasterCalendarTimeSlotPurgeDays() As String
                Get
                    Return "Number of Days After Appointment Date is a required field."
                End Get
            End Property

            Public Shared ReadOnly Property MasterCalendarTimeSlotPurgeDaysRange() As String
                Get
                    ' The 1 and 999 bounds appear only in this text. Keep them in step with
                    ' whatever check raises it.
                    Return "Number of Days After Appointment Date must be between 1 and 999."
                End Get
            End Property

            ''' <summary>
            ''' Its caption matches Labels.VendorPortalApplicationSubmittedMessageLabel, with " is a
            ''' required field." added.
            ''' </summary>
            Public Shared ReadOnly Property VendorPortalApplicationSubmittedMessageRequired() As String
                Get
                    Return "Vendor Actions - Application Submitted Message is a required field."
                End Get
            End Property

            Public Shared ReadOnly Property VendorPortalApplicationUploadInstructionsRequired() As String
                Get
                    ' Together with the next text this forms a two-way rule. An enabled upload
                    ' setting needs instructions, and non-blank instructions need the setting
                    ' enabled. Both empty or both set pass.
                    Return "Vendor Actions - Instructions to Upload Vendor Forms is a required field if the Upload Vendor Forms setting is enabled."
                End Get
            End Property

            ''' <summary>
            ''' The reverse half of the rule above. Instructions entered while the setting is
            ''' disabled match this text, and the setting enabled with blank instructions matches
            ''' the one above.
            ''' </summary>
            Public Shared ReadOnly Property VendorPortalApplicationUploadVendorFormsRequired() As String
                Get
                    Return "Vendor Actions - The Upload Vendor Forms is required if the Instructions to Upload Vendor Forms is not Blank."
                End Get
            End Property

            ''' <summary>
            ''' A required text only. It gives no unit or range for the offset.
            ''' </summary>
            Public Shared ReadOnly Property EBTDateTimeOffset() As String
                Get
                    Return "EBT Date Time Offset is a required field."
                End Get
            End Property

            Public Shared ReadOnly Property EBTMaximumACHAmount() As String
                Get
                    ' Covers only an empty value. The greater-than-zero rule has its own text
                    ' below.
                    Return "EBT Maximum ACH Amount is a required field."
                End Get
            End Property
            ''' <summary>
            ''' Separate from the required-field text above. An entered 0 counts as present but
            ''' is still rejected by this rule.
            ''' </summary>
            Public Shared ReadOnly Property EBTMaximumACHAmountMustBeGreaterThanZero() As String
                Get
                    Return "EBT Maximum ACH Amount must be greater than 0."
                End Get
            End Property
        End Class
    End Class

    ''' <summary>
    ''' Captions and hover texts for settings screens. None holds braces, so each can be shown
    ''' without String.Format.
    ''' </summary>
    Public Class Labels
        ''' <summary>
        ''' Has no ToolTip partner, and neither does PurgeSettingsLabel. Every other label here has
        ''' one.
        ''' </summary>
        Public Shared ReadOnly Property VendorAuthorizationQuickLinkLabel() As String
            Get
                Return "Vendor Authorization"
            End Get
        End Property

        ' EBT Redemption 'Add Paper FI' and 'Add Purchases' period
        Public Shared ReadOnly Property ComplianceBuyRedeemedSearchMonthsLabel() As String
            Get
                ' Same wording as
                ' ConfigurationSettings.ErrorMessages.ComplianceBuyRedeemedSearchMonths, so
                ' the error names the field the way this label shows it.
                Return "Compliance Buy Redeemed Date Range (Months)"
            End Get
        End Property
        ''' <summary>
        ''' The tooltip opens with the caption from ComplianceBuyRedeemedSearchMonthsLabel, so a
        ''' caption change should be made in both.
        ''' </summary>
        Public Shared ReadOnly Property ComplianceBuyRedeemedSearchMonthsToolTip() As String
            Get
                Return "Compliance Buy Redeemed Date Range (Months) controls the default date range that displays on the Add EBT Purchases and Add Paper FIs popup screens."
            End Get
        End Property
        ''' <summary>
        ''' A section heading with no ToolTip partner.
        ''' </summary>
        Public Shared ReadOnly Property PurgeSettingsLabel() As String
            Get
                Return "Purge Settings"
            End Get
        End Property
        Public Shared ReadOnly Property IsMasterCalendarSlotPurgeEnabledLabel() As String
            Get
                ' Pairs with the ToolTip below through the shared
                ' IsMasterCalendarSlotPurgeEnabled prefix. The same Label and ToolTip pairing
                ' runs through this class.
                Return "Purge Master Calendar Time Slots"
            End Get
        End Property
        Public Shared ReadOnly Property IsMasterCalendarSlotPurgeEnabledToolTip() As String
            Get
                Return "Select to purge expired time slots from the master calendar."
            End Get
        End Property
        Public Shared ReadOnly Property MasterCalendarTimeSlotPurgeDaysLabel() As String
            Get
                ' Same wording as
                ' ConfigurationSettings.ErrorMessages.MasterCalendarTimeSlotPurgeDays and its
                ' range text. Change them together.
                Return "Number of Days After Appointment Date"
            End Get
        End Property
        ''' <summary>
        ''' Explains in full the value that MasterCalendarTimeSlotPurgeDaysLabel names and that the
        ''' 1 to 999 range text bounds.
        ''' </summary>
        Public Shared ReadOnly Property MasterCalendarTimeSlotPurgeDaysToolTip() As String
            Get
                Return "Enter the number of days after an appointment date passes that the system should purge the time slot."
            End Get
        End Property
        ''' <summary>
        ''' Both texts speak of using or enabling price survey submission. The word Disabled in the
        ''' property names appears in neither text.
        ''' </summary>
        Public Shared ReadOnly Property VendorPortalPriceSurveyDisabledLabel() As String
            Get
                Return "Utilize Price Survey"
            End Get
        End Property

        Public Shared ReadOnly Property VendorPortalPriceSurveyDisabledToolTip() As String
            Get
                Return "Select to enable price survey submission in the Vendor Portal."
            End Get
        End Property
        ''' <summary>
        ''' The error text
        ''' ConfigurationSettings.ErrorMessages.VendorPortalApplicationSubmittedMessageRequired
        ''' repeats this caption, so the two should change together.
        ''' </summary>
        Public Shared ReadOnly Property VendorPortalApplicationSubmittedMessageLabel() As String
            Get
                Return "Vendor Actions - Application Submitted Message"
            End Get
        End Property

        Public Shared ReadOnly Property VendorPortalApplicationSubmittedMessageToolTip() As String
            Get
                Return "Controls the message displayed on the home page in the Vendor Portal after a Vendor has submitted a pending Vendor Application."
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Holds identifiers rather than user text, reached as
    ''' StringTable.CommandNames.CancelCommandName.
    ''' </summary>
    Public Class CommandNames
        Public Shared ReadOnly Property CancelCommandName() As String
            Get
                ' This is an identifier, not display text. Anything that compares a command
                ' name against this value must match it exactly, so renaming it here changes
                ' what matches.
                Return "BPCancelCommand"
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Hover texts for common inputs. Several mirror texts in ValidationErrorMessages, as noted at
    ''' each one.
    ''' </summary>
    Public Class Tooltips
        ''' <summary>
        ''' Gives the same sample address as ValidationErrorMessages.Email.InvalidFormat, but
        ''' without quotes around it.
        ''' </summary>
        Public Shared ReadOnly Property Email() As String
            Get
                Return "Please enter an email address in the format: Name@Company.com."
            End Get
        End Property

        Public Shared ReadOnly Property SSN() As String
            Get
                ' Nine digits with no dashes. ValidationErrorMessages.SSN.InvalidFormat
                ' returns the same text, so the tooltip and the error stay alike only while
                ' both are edited together.
                Return "Please enter a Social Security Number (SSN) in the format: 123456789."
            End Get
        End Property

        Public Shared ReadOnly Property PhoneNumber() As String
            Get
                ' Same pattern as FaxNumber below: three, three and four digits separated by
                ' dashes.
                Return "Please enter a phone number in the format xxx-xxx-xxxx."
            End Get
        End Property

        ''' <summary>
        ''' Fax counterpart of PhoneNumber, with the same digit pattern.
        ''' ValidationErrorMessages.PhoneNumber.InvalidFaxFormat is the matching error text.
        ''' </summary>
        Public Shared ReadOnly Property FaxNumber() As String
            Get
                Return "Please enter a fax number in the format xxx-xxx-xxxx."
            End Get
        End Property

        ''' <summary>
        ''' Select and Deselect texts come in pairs, one pair for clinics and one for local
        ''' agencies. A toggle between the two reads both members of its pair.
        ''' </summary>
        Public Shared ReadOnly Property SelectAllClinics() As String
            Get
                Return "Select All Clinics"
            End Get
        End Property

        Public Shared ReadOnly Property SelectAllLocalAgencies() As String
            Get
                Return "Select All Local Agencies"
            End Get
        End Property

        Public Shared ReadOnly Property DeselectAllClinics() As String
            Get
                Return "Deselect All Clinics"
            End Get
        End Property

        Public Shared ReadOnly Property DeselectAllLocalAgencies() As String
            Get
                Return "Deselect All Local Agencies"
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Grouped by field or screen and read by full path, e.g.
    ''' StringTable.ValidationErrorMessages.Email.Required.
    ''' </summary>
    Public Class ValidationErrorMessages

        ''' <summary>
        ''' Inside ValidationErrorMessages, an unqualified Application means this nested class,
        ''' not any framework type of that name.
        ''' </summary>
        Public Class Application
            ''' <summary>
            ''' Its only member is the required text for the ineligibility reason, read as
            ''' StringTable.ValidationErrorMessages.Application.InEligibilityDetermination.Required.
            ''' </summary>
            Public Class InEligibilityDetermination
                Public Shared ReadOnly Property Required() As String
                    Get
                        Return "InEligibility reason is a required field."
                    End Get
                End Property
            End Class
        End Class


        ''' <summary>
        ''' Phone texts are split by case: empty input (Required and RequiredForEBTClinic), wrong
        ''' shape (InvalidFormat, LengthFormat, InvalidAreaCode), a fax variant, a flag conflict,
        ''' and duplicates. Each check raises the one that fits its case.
        ''' </summary>
        Public Class PhoneNumber

            Public Shared ReadOnly Property Required() As String
                Get
                    Return "Phone Number is a required field."
                End Get
            End Property

            ' Phone validations
            Public Shared ReadOnly Property InvalidFormat() As String
                Get
                    ' The general shape failure. LengthFormat and InvalidAreaCode below name
                    ' narrower causes; a nine-digit entry, for example, matches the wording of
                    ' LengthFormat.
                    Return "Please enter a valid phone number."
                End Get
            End Property

            ''' <summary>
            ''' Fax counterpart of InvalidFormat. It is kept in PhoneNumber, while the Fax class
            ''' holds only Required.
            ''' </summary>
            Public Shared ReadOnly Property InvalidFaxFormat() As String
                Get
                    Return "Please enter a valid fax number."
                End Get
            End Property

            Public Shared ReadOnly Property LengthFormat() As String
                Get
                    ' Ten digits, matching the xxx-xxx-xxxx tooltip: 3 + 3 + 4 = 10 digits,
                    ' dashes not counted.
                    Return "Please enter a 10 digit phone number."
                End Get
            End Property

            ''' <summary>
            ''' Names a bad area code but still asks for a whole valid phone number.
            ''' </summary>
            Public Shared ReadOnly Property InvalidAreaCode() As String
                Get
                    Return "Invalid area code, please enter a valid phone number."
                End Get
            End Property

            ' Phone validations
            Public Shared ReadOnly Property AutodialerAndDonotcall() As String
                Get
                    ' Rejects both flags on the same number. Either flag alone passes.
                    Return "Autodialer and Do not call should not be checked for same number."
                End Get
            End Property
            ' Phone validations
            Public Shared ReadOnly Property DuplicatePhonenumber() As String
                Get
                    ' {0} is the duplicate phone number as the user should see it.
                    Return "Phone Number {0} already exists."
                End Get
            End Property
            ' Phone number optional unless clinic is EBT enabled
            Public Shared ReadOnly Property RequiredForEBTClinic() As String
                Get
                    ' Narrower than Required above: the number is demanded only when the
                    ' clinic is EBT enabled.
                    Return "Phone Number is a required field for EBT enabled clinic."
                End Get
            End Property
        End Class
        ' Provide User Interface to manage UPC list
        Public Class UpcManager
            ''' <summary>
            ''' The UPC file choice and the download format have separate texts, so a screen can
            ''' report either one alone.
            ''' </summary>
            Public Shared ReadOnly Property RequiredField() As String
                Get
                    Return "UPC file must be selected."
                End Get
            End Property
            ' UPC category file design modification
            Public Shared ReadOnly Property FileFormatRequired() As String
                Get
                    ' Separate from RequiredField above. A chosen file still needs a download
                    ' format.
                    Return "Download File Format must be selected."
                End Get
            End Property
        End Class

        ''' <summary>
        ''' Holds only the required text. The fax format error is PhoneNumber.InvalidFaxFormat.
        ''' </summary>
        Public Class Fax

            Public Shared ReadOnly Property Required() As String
                Get
                    Return "Fax is a required  field."
                End Get
            End Property
        End Class

        ''' <summary>
        ''' Required and InvalidFormat separate empty input from input with the wrong shape.
        ''' </summary>
        Public Class Email

            Public Shared ReadOnly Property Required() As String
                Get
                    Return "Email is a required  field."
                End Get
            End Property

            Public Shared ReadOnly Property InvalidFormat() As String
                Get
                    ' Same wording as
                    ' ConfigurationSettings.ErrorMessages.BatchProcessFailureRecipientEmailInvalidFormat,
                    ' apart from the field name.
                    Return "Please enter email in the following format: 'Name@Company.com'."
                End Get
            End Property
        End Class

        ''' <summary>
        ''' Street Address 2 has its own required text as well, for screens that demand a second
        ''' address line.
        ''' </summary>
        Public Class Address
            Public Shared ReadOnly Property StreetAddress1Required() As String
                Get
                    Return "Street Address 1 is a required field."
                End Get
            End Property

            Public Shared ReadOnly Property StreetAddress2Required() As String
                Get
                    Return "Street Address 2 is a required field."
                End Get
            End Property

            Public Shared ReadOnly Property CityRequired() As String
                Get
                    Return "City is a required field."
                End Get
            End Property

            Public Shared ReadOnly Property StateRequired() As String
                Get
                    Return "State is a required field."
                End Get
            End Property

            Public Shared ReadOnly Property CountyRequired() As String
                Get
                    Return "County is a required field."
                End Get
            End Property

            ''' <summary>
            ''' Zip code texts nest one level deeper and are read as
            ''' StringTable.ValidationErrorMessages.Address.ZipCode.Required, and so on.
            ''' </summary>
            Public Class ZipCode
                Public Shared ReadOnly Property Required() As String
                    Get
                        Return "Zip code is a required field."
                    End Get
                End Property

                Public Shared ReadOnly Property InvalidFormat() As String
                    Get
                        ' Accepts five digits, or five digits, a dash and four more: 12345 or
                        ' 12345-6789.
                        Return "Please enter zip code in the format 12345 or 12345-6789"
                    End Get
                End Property

                ''' <summary>
                ''' Separate from InvalidFormat. An entry such as 12345 fits the stated format yet
                ''' can still get this text when the code itself is not accepted.
                ''' </summary>
                Public Shared ReadOnly Property InvalidZipCode() As String
                    Get
                        Return "The zip code entered is not valid."
                    End Get
                End Property
            End Class
        End Class

        ''' <summary>
        ''' Three stages: empty input (Required), wrong shape (InvalidFormat), and right shape but a
        ''' rejected value (Invalid).
        ''' </summary>
        Public Class SSN

            Public Shared ReadOnly Property Required() As String
                Get
                    Return "Social Security Number (SSN) is a required field."
                End Get
            End Property

            ' Formatting is missing from the GUI
            Public Shared ReadOnly Property InvalidFormat() As String
                Get
                    Return "Please enter a Social Security Number (SSN) in the format: 123456789."
                End Get
            End Property

            ' SSN Validations:  Invalid SSN numbers, duplicate SSNs per client
            Public Shared ReadOnly Property Invalid() As String
                Get
                    ' A nine-digit entry that fits the format text can still receive this one.
                    Return "Invalid Social Security Number (SSN)."
                End Get
            End Property
        End Class

        ''' <summary>
        ''' Screen texts rather than field errors: a prompt before switching clinic room and a
        ''' notice after saving.
        ''' </summary>
        Public Class NavPageByClinicRoom
            Public Class PromptMessages
                Public Shared ReadOnly Property LoseChanges() As String
                    Get
                        Return "You will lose your changes. Are you sure you want to show a different clinic room?"
                    End Get
                End Property
            End Class

            Public Class InformationMessages
                Public Shared ReadOnly Property SavedSuccess() As String
                    Get
                        Return "Clinic room correlations saved successfully."
                    End Get
                End Property
            End Class
        End Class

        ''' <summary>
        ''' Mirrors NavPageByClinicRoom for appointment types, and adds a link-selection error and a
        ''' delete prompt.
        ''' </summary>
        Public Class NavPageByAppointmentType
            Public Class InformationMessages
                Public Shared ReadOnly Property AppointmentTypeSaved() As String
                    Get
                        Return "Appointment type correlations saved successfully."
                    End Get
                End Property
            End Class

            Public Class ErrorMessages
                ''' <summary>
                ''' Matches a selection of zero links. A single link is enough.
                ''' </summary>
                Public Shared ReadOnly Property LinkNotSelected() As String
                    Get
                        Return "You must select at least one Navigation Link."
                    End Get
                End Property
            End Class

            Public Class PromptMessages
                Public Shared ReadOnly Property LoseChanges() As String
                    Get
                        ' Differs from the clinic room prompt only in its last words, which here
                        ' read "a different application type".
                        Return "You will lose your changes. Are you sure you want to show a different application type?"
                    End Get
                End Property

                ''' <summary>
                ''' Returns the same text as ClinicRoom.PromptMessages.DeleteConfirmation. The two
                ''' are separate properties, so editing one leaves the other unchanged.
                ''' </summary>
                Public Shared ReadOnly Property DeleteConfirmation() As String
                    Get
                        ' {0} is the room named in the question.
                        Return "Are you sure you want to delete room {0}?"
                    End Get
                End Property
            End Class
        End Class

        ''' <summary>
        ''' Texts for deleting rooms: a plain prompt, a prompt for a room with navigation links, and
        ''' a failure notice.
        ''' </summary>
        Public Class ClinicRoom
            Public Class ErrorMessages
                ''' <summary>
                ''' For example, with rooms joined as "101, 102", String.Format gives "Delete failed
                ''' for clinic room(s) 101, 102 because of association with navigation links."
                ''' </summary>
                Public Shared ReadOnly Property DeleteFailed() As String
                    Get
                        ' The "(s)" wording lets {0} carry one room or several rooms joined
                        ' into one string.
                        Return "Delete failed for clinic room(s) {0} because of association with navigation links."
                    End Get
                End Property
            End Class

            Public Class PromptMessages
                ''' <summary>
                ''' The plain prompt. DeleteConfirmationWithNavigationLinks below is the variant for
                ''' a room that has links.
                ''' </summary>
                Public Shared ReadOnly Property DeleteConfirmation() As String
                    Get
                        Return "Are you sure you want to delete room {0}?"
                    End Get
                End Property

                Public Shared ReadOnly Property DeleteConfirmationWithNavigationLinks() As String
                    Get
                        ' {0} is the room. Unlike DeleteConfirmation, this question warns of
                        ' the navigation-link association before the delete.
                        Return "Clinic room {0} has an association with navigation link(s). Are you sure you want to delete room?"
                    End Get
                End Property
            End Class
        End Class
        ''' <summary>
        ''' String.Format(SqlDateMinMax, lowText, highText) puts lowText first and highText second.
        ''' DateTime arguments are formatted with the current culture unless the caller passes a
        ''' format provider.
        ''' </summary>
        Public Class SqlDate
            Public Shared ReadOnly Property SqlDateMinMax() As String
                Get
                    ' Takes two arguments: {0} is the lower bound and {1} the upper, in that
                    ' order. Passing only one argument to String.Format throws
                    ' FormatException.
                    Return "Date must be between {0} and {1}."
                End Get
            End Property
        End Class

        ''' <summary>
        ''' Rules for a single date, measured against today, plus one measured against a birth date.
        ''' </summary>
        Public Class DateFormats
            Public Shared ReadOnly Property CannotBeFuture() As String
                Get
                    ' Today passes this rule, whereas MustBePast below rejects today as well.
                    Return "Entered date cannot be a future date."
                End Get
            End Property

            Public Shared ReadOnly Property MustBePast() As String
                Get
                    ' Stricter than CannotBeFuture: today itself fails, and only earlier dates
                    ' pass.
                    Return "Entered date must be prior to today."
                End Get
            End Property

            Public Shared ReadOnly Property MustBeFuture() As String
                Get
                    ' Today fails; only dates after today pass.
                    Return "Entered date must be later than today."
                End Get
            End Property

            Public Shared ReadOnly Property MustBeInPastNineMonths() As String
                Get
                    ' The nine months count back from today. MustBeInFutureNineMonths is the
                    ' forward counterpart.
                    Return "Entered date must be within the last nine months."
                End Get
            End Property

            ''' <summary>
            ''' Forward counterpart of MustBeInPastNineMonths, counting nine months on from today.
            ''' </summary>
            Public Shared ReadOnly Property MustBeInFutureNineMonths() As String
                Get
                    Return "Entered date must be within the next nine months."
                End Get
            End Property

            Public Shared ReadOnly Property CannotBeBeforeBirthDate() As String
                Get
                    ' {0} is followed directly by "'s", so the argument should be a bare noun,
                    ' e.g. "Participant" gives "the Participant's Date of Birth".
                    Return "Measurement Date must be on or after the {0}'s Date of Birth."
                End Get
            End Property

        End Class


        ''' <summary>
        ''' Rules for a date pair: the order of start and end, each date against today, required
        ''' texts, a one-year span cap, change locks, and a From/To variant.
        ''' </summary>
        Public Class DateRanges
            Public Shared ReadOnly Property StartEndComparison() As String
                Get
                    ' Same rule as EndStartComparison, worded from the Start Date side. Equal
                    ' dates pass both.
                    Return "Start Date cannot be later than the End Date."
                End Get
            End Property

            ' 2 < 4, 6 < = 7, 2nd Edition
            Public Shared ReadOnly Property StartDateCannotBeFuture() As String
                Get
                    ' Today passes, since only later dates count as future.
                    Return "Start Date cannot be a future date."
                End Get
            End Property

            ''' <summary>
            ''' The same rule as StartEndComparison, worded from the End Date side.
            ''' </summary>
            Public Shared ReadOnly Property EndStartComparison() As String
                Get
                    Return "End Date cannot be prior to Start Date."
                End Get
            End Property

            Public Shared ReadOnly Property StartTodayComparison() As String
                Get
                    ' Today passes this rule, whereas StartFutureComparison below rejects
                    ' today.
                    Return "Start Date cannot be in the past."
                End Get
            End Property

            ''' <summary>
            ''' Stricter than StartTodayComparison: today fails and only later dates pass.
            ''' </summary>
            Public Shared ReadOnly Property StartFutureComparison() As String
                Get
                    Return "Start Date must be a Future Date."
                End Get
            End Property

            Public Shared ReadOnly Property StartRequired() As String
                Get
                    Return "Start Date is a required field."
                End Get
            End Property

            ''' <summary>
            ''' End Date counterparts of StartTodayComparison and StartFutureComparison, with the
            ''' same treatment of today.
            ''' </summary>
            Public Shared ReadOnly Property EndTodayComparison() As String
                Get
                    Return "End Date cannot be in the past."
                End Get
            End Property

            Public Shared ReadOnly Property EndFutureComparison() As String
                Get
                    Return "End Date must be a Future Date."
                End Get
            End Property

            Public Shared ReadOnly Property EndRequired() As String
                Get
                    Return "End Date is a required field."
                End Get
            End Property

            'for Participant Redesign
            Public Shared ReadOnly Property EndGreaterThanYear() As String
                Get
                    ' The year is counted from Start Date, not from today.
                    Return "End Date cannot be greater than one year from Start Date."
                End Get
            End Property
            ''' <summary>
            ''' Both lock texts have no trailing period. Each names only the field that may not
            ''' change.
            ''' </summary>
            Public Shared ReadOnly Property StartDateCannotChange() As String
                Get
                    Return "Cannot change Start Date"
                End Get
            End Property
            Public Shared ReadOnly Property EndDateCannotChange() As String
                Get
                    Return "Cannot change End Date"
                End Get
            End Property
            ''' <summary>
            ''' From/To wording of StartEndComparison for screens whose fields use those captions.
            ''' Equal dates do not fit "later than".
            ''' </summary>
            Public Shared ReadOnly Property FromDateCannotLaterThanToDate() As String
                Get
                    Return "From Date can not be later than To Date"
                End Get
            End Property

        End Class

        ''' <summary>
        ''' Time versions of the DateRanges comparisons, plus equality texts that DateRanges does
        ''' not have.
        ''' </summary>
        Public Class TimeRanges
            Public Shared ReadOnly Property StartEndComparison() As String
                Get
                    Return "Start Time cannot be later than the End Time."
                End Get
            End Property

            ''' <summary>
            ''' The same rule as StartEndComparison, worded from the End Time side. Equal times pass
            ''' both.
            ''' </summary>
            Public Shared ReadOnly Property EndStartComparison() As String
                Get
                    Return "End Time cannot be prior to Start Time."
                End Get
            End Property

            ''' <summary>
            ''' Equal times are rejected here, even though StartEndComparison alone lets them
            ''' pass.
            ''' </summary>
            Public Shared ReadOnly Property StartEndEqual() As String
                Get
                    Return "Start Time cannot be same as End Time."
                End Get
            End Property

            ''' <summary>
            ''' End-side wording of StartEndEqual.
            ''' </summary>
            Public Shared ReadOnly Property EndStartEqual() As String
                Get
                    Return "End Time cannot be same as Start Time."
                End Get
            End Property

            ''' <summary>
            ''' The past is judged against the current time, so a start time earlier today fits this
            ''' text even though its date is today.
            ''' </summary>
            Public Shared ReadOnly Property StartNowComparison() As String
                Get
                    Return "Start Time cannot be in the past."
                End Get
            End Property

            Public Shared ReadOnly Property StartRequired() As String
                Get
                    Return "Start Time is a required field."
                End Get
            End Property

            Public Shared ReadOnly Property EndNowComparison() As String
                Get
                    Return "End Time cannot be in the past."
                End Get
            End Property

            Public Shared ReadOnly Property EndRequired() As String
                Get
                    Return "End Time is a required field."
                End Get
            End Property
        End Class

        ''' <summary>
        ''' Two unrelated texts: a missing measurement method and an order above the inventory
        ''' amount.
        ''' </summary>
        Public Class Measurements
            Public Shared ReadOnly Property MeasurmentMethodError() As String
                Get
                    Return "A measurement method must be specified."
                End Get
            End Property
            ''' <summary>
            ''' "Larger than" means an order equal to the inventory amount does not fit this text.
            ''' Ordering 5 with 5 on hand, for example, is not too much.
            ''' </summary>
            Public Shared ReadOnly Property OrderedTooMuch() As String
                Get
                    Return "The order amount is larger than the inventory amount."
                End Get
            End Property
        End Class

        ''' <summary>
        ''' Required texts for first and last name. There is no middle name text here.
        ''' </summary>
        Public Class Name
            Public Shared ReadOnly Property FirstName() As String
                Get
                    Return "First Name is a required field."
                End Get
            End Property

            Public Shared ReadOnly Property LastName() As String
                Get
                    Return "Last Name is a required field."
                End Get
            End Property

        End Class

        ''' <summary>
        ''' The single required text for the WIC Category.
        ''' </summary>
        Public Class Category
            Public Shared ReadOnly Property WicCategory() As String
                Get
                    Return "WIC Category is a required field."
                End Get
            End Property
        End Class

    End Class

    Partial Public Class AdjunctContact
        ''' <summary>
        ''' This is a different class from StringTable.ValidationErrorMessages. Inside
        ''' AdjunctContact, the unqualified name refers to this one.
        ''' </summary>
        Public Class ValidationErrorMessages

            ''' <summary>
            ''' Uses a "Please enter" request instead of the "is a required field." pattern. It is
            ''' read as StringTable.AdjunctContact.ValidationErrorMessages.ProgramIDRequired.
            ''' </summary>
            Public Shared ReadOnly Property ProgramIDRequired() As String
                Get
                    Return "Please enter program ID."
                End Get
            End Property

        End Class
    End Class

    Partial Public Class AdjunctContact
        Partial Public Class InformationMessages

        End Class
    End Class

End Class
