' Supplies the user-facing text for inventory items and for vendor, outreach, food basket,
' geographic area, template, TIP report, violation and caseload screens, as Shared ReadOnly
' properties with no parameters. The texts are grouped by nested classes: an area class such as
' VendorCMP or CaseLoad.WaitList holds ValidationErrorMessages, InformationalMessages and
' PromptMessages classes. Each getter returns a fixed string literal and keeps no state, so the
' properties can be read in any order and any number of times. The full nesting path is the lookup
' key: the same property name, such as SaveSuccess or StartDate, returns different text under a
' different enclosing class. Some entries are composite format templates with {0} or {1} slots,
' and others are fragments with a leading or trailing space, meant to be joined with a value
' before display.
Partial Public Class StringTable
    Partial Public Class VendorAuthorization
        Partial Public Class PromptMessages
            Public Shared ReadOnly Property BankingInformation() As String
                Get
                    Return "Vendor Banking Information not yet implemented. Checking off item for testing purposes."
                End Get
            End Property

            Public Shared ReadOnly Property TrainingInformation() As String
                Get
                    Return "Vendor training not yet implemented. Checking off item for testing purposes."
                End Get
            End Property

            ''' <summary>
            ''' The text has no slot for the vendor's name, so it reads the same whichever vendor is
            ''' open when it is shown.
            ''' </summary>
            Public Shared ReadOnly Property NoInitialTraining() As String
                Get
                    Return "No recent initial vendor training events exist for this vendor."
                End Get
            End Property

            ''' <summary>
            ''' This generic confirmation names no action, so the question means the same thing
            ''' wherever it is shown, and the surrounding screen has to make clear what is being
            ''' confirmed.
            ''' </summary>
            Public Shared ReadOnly Property ProceedYesNo() As String
                Get
                    Return "Are you sure you want to proceed?"
                End Get
            End Property

            ''' <summary>
            ''' Unlike ProceedYesNo, this confirmation names what is being changed, so the user
            ''' knows which action a Yes answer applies to.
            ''' </summary>
            Public Shared ReadOnly Property SureToChangeStamp() As String
                Get
                    Return "Are you sure you want to change the vendor stamp?"
                End Get
            End Property

        End Class

    End Class

    ''' <summary>
    ''' Groups the texts for inventory products and items. Like the other area classes, it holds
    ''' only an empty constructor and nested message classes, so all text is reached through the
    ''' type path, for example StringTable.ProductItem.ValidationErrorMessages.ItemName.
    ''' </summary>
    Public Class ProductItem
        ''' <summary>
        ''' The constructor sets nothing up. Every text sits in a Shared property, so an instance of
        ''' this class carries no data.
        ''' </summary>
        Public Sub New()

        End Sub

        ''' <summary>
        ''' Field-level error texts for item entry. Most follow the pattern '&lt;Field&gt; is a
        ''' required field.'; ExpirationDate, ItemExist, CountNegative and MorethanOneItemsExist
        ''' state other rules.
        ''' </summary>
        Public Class ValidationErrorMessages
            Public Sub New()

            End Sub

            Public Shared ReadOnly Property LocationSelection() As String
                Get
                    Return "Location is a required field."
                End Get
            End Property

            Public Shared ReadOnly Property ProductSelection() As String
                Get
                    Return "Inventory Product is a required field."
                End Get
            End Property

            ''' <summary>
            ''' The label in the text matches the property name, so renaming the on-screen field
            ''' needs a change to the text here as well.
            ''' </summary>
            Public Shared ReadOnly Property ItemName() As String
                Get
                    Return "Item Name is a required field."
                End Get
            End Property

            ''' <summary>
            ''' The text labels the field 'Manufacturer Number', so a search for that on-screen
            ''' wording finds this property and not one with that name.
            ''' </summary>
            Public Shared ReadOnly Property ManufacturerSerialNumber() As String
                Get
                    Return "Manufacturer Number is a required field."
                End Get
            End Property

            ''' <summary>
            ''' The wording rejects only dates before today. Taking today as day 10, day 9 is the
            ''' case this text describes, while day 10 itself is not in the past.
            ''' </summary>
            Public Shared ReadOnly Property ExpirationDate() As String
                Get
                    Return "Expiration Date cannot be in the past."
                End Get
            End Property

            ''' <summary>
            ''' The required-field texts hold no placeholder, so each one names its field directly,
            ''' and adding a field means adding a property.
            ''' </summary>
            Public Shared ReadOnly Property StateInventoryNumber() As String
                Get
                    Return "State Inventory Number is a required field."
                End Get
            End Property

            ''' <summary>
            ''' The property is named after the selection, while the text names the field as
            ''' 'Disposition Reason'.
            ''' </summary>
            Public Shared ReadOnly Property SelectedDispositionReason() As String
                Get
                    Return "Disposition Reason is a required field."
                End Get
            End Property

            ''' <summary>
            ''' There is no separate negative-quantity message in this class; negatives for counts
            ''' are covered by CountNegative.
            ''' </summary>
            Public Shared ReadOnly Property Quantity() As String
                Get
                    Return "Quantity is a required field."
                End Get
            End Property

            ''' <summary>
            ''' This pairs with SelectedDispositionReason for the disposition steps, and both report
            ''' only that the value is missing.
            ''' </summary>
            Public Shared ReadOnly Property DispositionDate() As String
                Get
                    Return "Disposition Date is a required field."
                End Get
            End Property

            ''' <summary>
            ''' This covers a single serial number that is already on file. Its range counterpart is
            ''' MorethanOneItemsExist.
            ''' </summary>
            Public Shared ReadOnly Property ItemExist() As String
                Get
                    Return "Item already exists with that serial number."
                End Get
            End Property

            ''' <summary>
            ''' This reports only a blank count. A value that is present but negative is reported by
            ''' CountNegative.
            ''' </summary>
            Public Shared ReadOnly Property CountRequired() As String
                Get
                    Return "Count is a required field."
                End Get
            End Property

            ''' <summary>
            ''' By this wording zero is an accepted count and only values below zero fail. For
            ''' example, 0 passes and -1 gets this text.
            ''' </summary>
            Public Shared ReadOnly Property CountNegative() As String
                Get
                    Return "Count can not be negative number."
                End Get
            End Property

            ''' <summary>
            ''' The text labels the field 'Beginning Number', so a search for the on-screen wording
            ''' leads here rather than to a property with that name.
            ''' </summary>
            Public Shared ReadOnly Property BarCodeRequired() As String
                Get
                    Return "Beginning Number is a required field."
                End Get
            End Property

            ''' <summary>
            ''' One text covers the whole range, so it does not say which serial numbers clash. A
            ''' range of 10 numbers with 2 already present produces the same message as one with all
            ''' 10 present.
            ''' </summary>
            Public Shared ReadOnly Property MorethanOneItemsExist() As String
                Get
                    Return "One or more items already exist with serial numbers within the range defined."
                End Get
            End Property

        End Class

        ''' <summary>
        ''' Confirmation questions for destructive item actions. Each is phrased as a yes/no
        ''' question.
        ''' </summary>
        Public Class PromptMessages
            Public Sub New()

            End Sub

            ''' <summary>
            ''' This asks about the selected item only. It holds no slot for the item's name.
            ''' </summary>
            Public Shared ReadOnly Property ProductRemoval() As String
                Get
                    Return "Are you sure you want to remove the selected Inventory item?"
                End Get
            End Property

            ''' <summary>
            ''' This sits with the item texts even though it concerns a reservation, so references
            ''' must use the ProductItem.PromptMessages path.
            ''' </summary>
            Public Shared ReadOnly Property CancelReservation() As String
                Get
                    Return "Are you sure you want to cancel this reservation?"
                End Get
            End Property

        End Class

        ''' <summary>
        ''' Outcome texts for item and product operations. Most successes have a matching failure
        ''' text, such as ProductSaveSuccess and ProductSaveFaliure, or ItemDispositionSuccess and
        ''' ItemDispositionError.
        ''' </summary>
        Public Class InformationalMessages
            Public Sub New()

            End Sub

            Public Shared ReadOnly Property ProductSaveSuccess() As String
                Get
                    Return "Product was saved successfully."
                End Get
            End Property

            ''' <summary>
            ''' This is the failure counterpart of ProductSaveSuccess, and references use this exact
            ''' property name.
            ''' </summary>
            Public Shared ReadOnly Property ProductSaveFaliure() As String
                Get
                    Return "Error occurred attempting to save product."
                End Get
            End Property

            ''' <summary>
            ''' Single-item success text. Multiple items use MultipleSerializedItemSaveSuccess
            ''' instead.
            ''' </summary>
            Public Shared ReadOnly Property SerializedItemSaveSuccess() As String
                Get
                    Return "Serialized Item Saved Successfully."
                End Get
            End Property

            ''' <summary>
            ''' Unlike most texts here it has no closing period and reads as a short caption rather
            ''' than a sentence.
            ''' </summary>
            Public Shared ReadOnly Property MultipleItemSaveSuccessHeader() As String
                Get
                    Return "Multiple Serialized Item Save Success"
                End Get
            End Property

            ''' <summary>
            ''' The leading space makes this a fragment that expects a count in front of it. For
            ''' example, "25" joined with this text reads "25 Serialized Items have been saved
            ''' Successfully. Would you like to save more Multiple Items?"; without a value in
            ''' front, the message starts with a blank.
            ''' </summary>
            Public Shared ReadOnly Property MultipleSerializedItemSaveSuccess() As String
                Get
                    Return " Serialized Items have been saved Successfully. Would you like to save more Multiple Items?"
                End Get
            End Property

            ''' <summary>
            ''' A wait notice with no placeholder, so it does not show how many items remain.
            ''' </summary>
            Public Shared ReadOnly Property SerializedItemBeingAdded() As String
                Get
                    Return "Please wait until System completes adding Multiple Serialized Item."
                End Get
            End Property

            ''' <summary>
            ''' Counterpart of SerializedItemSaveSuccess for items tracked without serial numbers.
            ''' </summary>
            Public Shared ReadOnly Property NonSerializedItemSaveSuccess() As String
                Get
                    Return "Non-Serialized Item Saved Successfully."
                End Get
            End Property

            ''' <summary>
            ''' This applies to edits of an existing item, as distinct from the save texts for new
            ''' items.
            ''' </summary>
            Public Shared ReadOnly Property EditItemSave() As String
                Get
                    Return "Item Edited Successfully."
                End Get
            End Property

            ''' <summary>
            ''' The past-tense wording pairs with the ProductRemoval question in PromptMessages.
            ''' </summary>
            Public Shared ReadOnly Property ProductItemRemovalSuccess() As String
                Get
                    Return "Inventory Item was removed successfully."
                End Get
            End Property

            ''' <summary>
            ''' The plural wording fits a batch of items. ItemDispositionError is its failure
            ''' counterpart.
            ''' </summary>
            Public Shared ReadOnly Property ItemDispositionSuccess() As String
                Get
                    Return "Inventory Items were successfully Disposed."
                End Get
            End Property

            ''' <summary>
            ''' Batch failure text. It does not say which items failed.
            ''' </summary>
            Public Shared ReadOnly Property ItemDispositionError() As String
                Get
                    Return "There was an error desposing Inventory Items."
                End Get
            End Property

            ''' <summary>
            ''' Outcome text for the CancelReservation confirmation in PromptMessages.
            ''' </summary>
            Public Shared ReadOnly Property ReservationRemoved() As String
                Get
                    Return "Reservation has been removed."
                End Get
            End Property

            ''' <summary>
            ''' Delete outcome for a product, as distinct from ProductItemRemovalSuccess, which
            ''' concerns an inventory item.
            ''' </summary>
            Public Shared ReadOnly Property ProductDeleteSuccess() As String
                Get
                    Return "Product was deleted successfully."
                End Get
            End Property

            ''' <summary>
            ''' Failure counterpart of ProductDeleteSuccess.
            ''' </summary>
            Public Shared ReadOnly Property ProductDeleteFailure() As String
                Get
                    Return "Error occurred attempting to delete product."
                End Get
            End Property


        End Class

    End Class

    ''' <summary>
    ''' Texts for the vendor CMP screens, grouped under the same three-class layout used elsewhere.
    ''' </summary>
    Public Class VendorCMP
        Public Sub New()

        End Sub

        Public Class ValidationErrorMessages
            Public Sub New()

            End Sub

            ''' <summary>
            ''' Although the property is named StartDate, the text says only 'Date', so the message
            ''' does not name which date field is blank.
            ''' </summary>
            Public Shared ReadOnly Property StartDate() As String
                Get
                    Return "Date is a required field."
                End Get
            End Property

            ''' <summary>
            ''' By this wording today passes and only earlier dates fail. DateValue returns this
            ''' same text, and editing one property leaves the other unchanged.
            ''' </summary>
            Public Shared ReadOnly Property DateCompare() As String
                Get
                    Return "Date must be greater than or equal to today's date."
                End Get
            End Property

            ''' <summary>
            ''' Required-field text for the notice date; AdverseActionDateCompare covers its range.
            ''' </summary>
            Public Shared ReadOnly Property AdverseActionDate() As String
                Get
                    Return "Notice of adverse action date is a required field."
                End Get
            End Property

            ''' <summary>
            ''' This returns the same text as DateCompare. The two are separate literals, so they
            ''' must be edited together to stay alike.
            ''' </summary>
            Public Shared ReadOnly Property DateValue() As String
                Get
                    Return "Date must be greater than or equal to today's date."
                End Get
            End Property

            ''' <summary>
            ''' This runs the opposite way from DateCompare: by this wording today and earlier pass,
            ''' and tomorrow gets this text.
            ''' </summary>
            Public Shared ReadOnly Property AdverseActionDateCompare() As String
                Get
                    Return "Notice of adverse action date must be less than or equal to today's date."
                End Get
            End Property

            ''' <summary>
            ''' The wording asks for strictly less than the maximum. With a maximum of 1000, an
            ''' amount of 1000 is the case described and 999.99 passes.
            ''' </summary>
            Public Shared ReadOnly Property Fine() As String
                Get
                    Return "Amount assessed must be less than the maximum penalty amount."
                End Get
            End Property

        End Class

        ''' <summary>
        ''' Outcome texts for saving a vendor CMP record.
        ''' </summary>
        Public Class InformationalMessages

            Public Sub New()

            End Sub

            ''' <summary>
            ''' Success text with no placeholder, so it does not name the vendor.
            ''' </summary>
            Public Shared ReadOnly Property SaveSuccess() As String
                Get
                    Return "Vendor CMP was updated successfully."
                End Get
            End Property

            ''' <summary>
            ''' Failure counterpart of SaveSuccess in this class.
            ''' </summary>
            Public Shared ReadOnly Property SaveFail() As String
                Get
                    Return "Error occurred attempting to update vendor CMP."
                End Get
            End Property
        End Class

        ''' <summary>
        ''' Holds a confirmation question and also a plain notice. Both are reached through the
        ''' PromptMessages path.
        ''' </summary>
        Public Class PromptMessages

            Public Sub New()

            End Sub

            ''' <summary>
            ''' This is a generic cancel confirmation with no subject, so it reads the same for any
            ''' form it guards.
            ''' </summary>
            Public Shared ReadOnly Property CancelConfirm() As String
                Get
                    Return "Are you sure you want to cancel?"
                End Get
            End Property

            ''' <summary>
            ''' This sits under PromptMessages even though it asks nothing, so references must use
            ''' VendorCMP.PromptMessages.NoResults.
            ''' </summary>
            Public Shared ReadOnly Property NoResults() As String
                Get
                    Return "No results found."
                End Get
            End Property
        End Class

    End Class

    ''' <summary>
    ''' Texts for the vendor contact person screens. The class name is used exactly as written, with
    ''' a lowercase 'p'.
    ''' </summary>
    Public Class VendorContactperson
        Public Sub New()

        End Sub

        Public Class ValidationErrorMessages
            Public Sub New()

            End Sub

            ''' <summary>
            ''' The only required-field text in this class. Other fields have no dedicated message
            ''' here.
            ''' </summary>
            Public Shared ReadOnly Property Title() As String
                Get
                    Return "Title is a required field."
                End Get
            End Property

            ''' <summary>
            ''' The text states no limit, so the maximum length is not shown to the user.
            ''' </summary>
            Public Shared ReadOnly Property LengthMax() As String
                Get
                    Return "Name field exceeds the max length."
                End Get
            End Property

        End Class


        ''' <summary>
        ''' Outcome texts for saving a contact.
        ''' </summary>
        Public Class InformationalMessages
            Public Sub New()

            End Sub


            ''' <summary>
            ''' This is a composite format template. String.Format with the text and "Main Office"
            ''' yields 'Contact for Main Office was saved successfully.'; shown without formatting,
            ''' the literal {0} appears. Any literal brace added here must be doubled to survive
            ''' formatting.
            ''' </summary>
            Public Shared ReadOnly Property SaveSuccess() As String
                Get
                    Return "Contact for {0} was saved successfully."
                End Get
            End Property

            ''' <summary>
            ''' Unlike SaveSuccess, it has no placeholder and names the record as 'Vendor Parent
            ''' Contact'.
            ''' </summary>
            Public Shared ReadOnly Property SaveFail() As String
                Get
                    Return "Error occurred attempting to save Vendor Parent Contact."
                End Get
            End Property
        End Class

    End Class

    ''' <summary>
    ''' Texts for the vendor application screens. Only one validation text exists here, and the
    ''' InformationalMessages class is empty.
    ''' </summary>
    Public Class VendorApplication
        Public Sub New()

        End Sub

        Public Class ValidationErrorMessages
            Public Sub New()

            End Sub

            ''' <summary>
            ''' The only validation text for this area.
            ''' </summary>
            Public Shared ReadOnly Property PhoneNumberIsRequired() As String
                Get
                    Return "Phone Number is a required field."
                End Get
            End Property


        End Class

        ''' <summary>
        ''' This class has no members, so a reference such as
        ''' VendorApplication.InformationalMessages.SaveSuccess will not compile until a property of
        ''' that name is added here.
        ''' </summary>
        Public Class InformationalMessages
            Public Sub New()

            End Sub

        End Class

    End Class

    ''' <summary>
    ''' Texts for recording and finalizing a vendor disqualification.
    ''' </summary>
    Public Class VendorDisqualification
        Public Sub New()

        End Sub

        Public Class ValidationErrorMessages

            Public Sub New()

            End Sub

            ''' <summary>
            ''' Generic required-field text with no field name.
            ''' OutreachCampaign.ValidationErrorMessages.RequiredField holds the same words as a
            ''' separate literal.
            ''' </summary>
            Public Shared ReadOnly Property RequiredField() As String
                Get
                    Return "This is a required field."
                End Get
            End Property


            ''' <summary>
            ''' Required-field text for the disqualification length, naming the field directly.
            ''' </summary>
            Public Shared ReadOnly Property MonthsOfDisqualificationRequired() As String
                Get
                    Return "Months Of Disqualification is a required field."
                End Get
            End Property

            ''' <summary>
            ''' The label in this text is 'Purposed Disqualification date'.
            ''' EffectiveDateNotAfterReapplyDate labels the same date differently, so a wording
            ''' change has to touch both.
            ''' </summary>
            Public Shared ReadOnly Property EffectiveDateRequired() As String
                Get
                    Return "Purposed Disqualification date is a required field."
                End Get
            End Property

            ''' <summary>
            ''' By this wording only dates before today fail, and today itself is not a passed date.
            ''' </summary>
            Public Shared ReadOnly Property EffectiveDateNotPassedDate() As String
                Get
                    Return "Purposed Disqualification date cannot be a passed date."
                End Get
            End Property

            ''' <summary>
            ''' Required-field text for the reapply date, which is ordered against the effective
            ''' date by EffectiveDateNotAfterReapplyDate.
            ''' </summary>
            Public Shared ReadOnly Property ReApplyDateRequired() As String
                Get
                    Return "Reapply date is a required field."
                End Get
            End Property

            ''' <summary>
            ''' The same before-today rule as EffectiveDateNotPassedDate, applied to the reapply
            ''' date.
            ''' </summary>
            Public Shared ReadOnly Property ReApplyDateNotPassedDate() As String
                Get
                    Return "Reapply date cannot be a passed date."
                End Get
            End Property

            ''' <summary>
            ''' This is phrased as a reminder to check before finalizing, rather than naming a
            ''' missing field.
            ''' </summary>
            Public Shared ReadOnly Property AppealExhausted() As String
                Get
                    Return "Please make sure appeal exhausted before finalizing disqualification."
                End Get
            End Property

            ''' <summary>
            ''' This states that a vendor already disqualified cannot be disqualified a second time.
            ''' </summary>
            Public Shared ReadOnly Property VendorHasBeenDisqualifed() As String
                Get
                    Return "This is a disqualified Vendor. You cannot disqualify it again."
                End Get
            End Property

            ''' <summary>
            ''' The wording asks for strictly greater. If both dates fall on day 20, this text
            ''' applies; a reapply date of day 21 passes.
            ''' </summary>
            Public Shared ReadOnly Property EffectiveDateNotAfterReapplyDate() As String
                Get
                    Return "The Re-apply Date must be greater than the Proposed Disqualification Date."
                End Get
            End Property

        End Class

        ''' <summary>
        ''' Outcome texts for saving a disqualification.
        ''' </summary>
        Public Class InformationalMessages

            Public Sub New()

            End Sub

            ''' <summary>
            ''' The success text holds no placeholder, so it does not name the vendor.
            ''' </summary>
            Public Shared ReadOnly Property SaveSuccess() As String
                Get
                    Return "Vendor Disqualification was saved successfully."
                End Get
            End Property

            ''' <summary>
            ''' Failure counterpart of SaveSuccess in this class.
            ''' </summary>
            Public Shared ReadOnly Property SaveFail() As String
                Get
                    Return "Error occurred attempting to save Vendor Disqualification."
                End Get
            End Property
        End Class

    End Class

    ''' <summary>
    ''' Texts for outreach campaigns and their activities, including the date-ordering rules between
    ''' start, end and fall-off dates.
    ''' </summary>
    Public Class OutreachCampaign
        Public Sub New()

        End Sub

        Public Class ValidationErrorMessages
            Public Sub New()

            End Sub

            ''' <summary>
            ''' Same words as VendorDisqualification.ValidationErrorMessages.RequiredField, kept as
            ''' an independent literal.
            ''' </summary>
            Public Shared ReadOnly Property RequiredField() As String
                Get
                    Return "This is a required field."
                End Get
            End Property

            ''' <summary>
            ''' Names only 'Name', so the campaign name is not distinguished from other names in the
            ''' message.
            ''' </summary>
            Public Shared ReadOnly Property Name() As String
                Get
                    Return "Name is a required field."
                End Get
            End Property

            ''' <summary>
            ''' The required-field texts for the three campaign dates come first; the ordering texts
            ''' below compare them.
            ''' </summary>
            Public Shared ReadOnly Property StartDate() As String
                Get
                    Return "Start date is a required field."
                End Get
            End Property

            Public Shared ReadOnly Property EndDate() As String
                Get
                    Return "End date is a required field."
                End Get
            End Property

            ''' <summary>
            ''' The label here is spelled 'Fall-Off', matching the ordering messages below.
            ''' </summary>
            Public Shared ReadOnly Property FalloffDate() As String
                Get
                    Return "Fall-Off date is a required field."
                End Get
            End Property

            ''' <summary>
            ''' The cost fields each have their own required-field text. No text here bounds the
            ''' amounts.
            ''' </summary>
            Public Shared ReadOnly Property BudgetedCost() As String
                Get
                    Return "Budgeted Cost is a required field."
                End Get
            End Property

            Public Shared ReadOnly Property ActualCost() As String
                Get
                    Return "Actual Cost is a required field."
                End Get
            End Property

            ''' <summary>
            ''' Required-field text for the manager's name on the campaign.
            ''' </summary>
            Public Shared ReadOnly Property ManagerName() As String
                Get
                    Return "Manager Name is a required field."
                End Get
            End Property

            ''' <summary>
            ''' Required-field text for the campaign description.
            ''' </summary>
            Public Shared ReadOnly Property Description() As String
                Get
                    Return "Description is a required field."
                End Get
            End Property

            ''' <summary>
            ''' This is a strict ordering. With a start on day 1, an end on day 1 gets this text and
            ''' an end on day 2 passes.
            ''' </summary>
            Public Shared ReadOnly Property EndDateAfterStartDate() As String
                Get
                    Return "End Date must be after Start Date."
                End Get
            End Property

            ''' <summary>
            ''' Together with FallOffDateAfterEndDate this sets the order start &lt; end &lt;
            ''' fall-off. A fall-off after the start can still fail the end-date check.
            ''' </summary>
            Public Shared ReadOnly Property FallOffDateAfterStartDate() As String
                Get
                    Return "Fall-Off Date must be after Start Date."
                End Get
            End Property

            ''' <summary>
            ''' With a start on day 1 and an end on day 10, a fall-off on day 8 passes
            ''' FallOffDateAfterStartDate but gets this text; a fall-off on day 15 passes both.
            ''' </summary>
            Public Shared ReadOnly Property FallOffDateAfterEndDate() As String
                Get
                    Return "Fall-Off Date must be after End Date."
                End Get
            End Property

            ''' <summary>
            ''' An activity's range must sit inside its campaign's range. For a campaign from day 1
            ''' to day 30, an activity from day 5 to day 31 is the case this text describes.
            ''' </summary>
            Public Shared ReadOnly Property InvalidActivityDates() As String
                Get
                    Return "Activity's Start Date and End Date should be between related Campaign Start Date and End Date."
                End Get
            End Property
        End Class

        ''' <summary>
        ''' Outcome texts for campaigns and activities, plus notices for unchanged data and empty
        ''' searches.
        ''' </summary>
        Public Class InformationalMessages

            Public Sub New()

            End Sub

            ''' <summary>
            ''' Campaign-level success. Activities have their own SaveActivitySuccess.
            ''' </summary>
            Public Shared ReadOnly Property SaveSuccess() As String
                Get
                    Return "Outreach Campaign was saved successfully."
                End Get
            End Property
            ''' <summary>
            ''' This covers saving a single activity inside a campaign.
            ''' </summary>
            Public Shared ReadOnly Property SaveActivitySuccess() As String
                Get
                    Return "Campaign Activity has been saved successfully."
                End Get
            End Property

            ''' <summary>
            ''' Notice for a save attempted when nothing has changed since the last save.
            ''' </summary>
            Public Shared ReadOnly Property NoDataChange() As String
                Get
                    Return "No changes were made since last save operation."
                End Get
            End Property
            ''' <summary>
            ''' Notice for a search that returns nothing.
            ''' </summary>
            Public Shared ReadOnly Property NoMatchRecord() As String
                Get
                    Return "No matched records found."
                End Get
            End Property

            ''' <summary>
            ''' Campaign-level failure. There is no activity-specific failure text.
            ''' </summary>
            Public Shared ReadOnly Property SaveFail() As String
                Get
                    Return "Error occurred attempting to save Outreach Campaign."
                End Get
            End Property
        End Class
    End Class

    ''' <summary>
    ''' Texts for defining food baskets, their items, categories and date ranges.
    ''' </summary>
    Public Class VendorFoodBasketManagement
        Public Sub New()

        End Sub

        Public Class ValidationErrorMessages

            Public Sub New()

            End Sub

            ''' <summary>
            ''' Required-field text for the basket name.
            ''' </summary>
            Public Shared ReadOnly Property Name() As String
                Get
                    Return "Food Basket Name is a required field."
                End Get
            End Property

            ''' <summary>
            ''' This covers a duplicate name, as distinct from Name, which covers a blank one.
            ''' </summary>
            Public Shared ReadOnly Property NameExists() As String
                Get
                    Return "Food Basket name already exists."
                End Get
            End Property

            ''' <summary>
            ''' Selection-style wording ('Please select'), unlike the '&lt;Field&gt; is a required
            ''' field' pattern used elsewhere.
            ''' </summary>
            Public Shared ReadOnly Property Category() As String
                Get
                    Return "Please select Category."
                End Get
            End Property

            ''' <summary>
            ''' This pairs with Category and uses the same selection-style wording.
            ''' </summary>
            Public Shared ReadOnly Property Subcategory() As String
                Get
                    Return "Please select Subcategory."
                End Get
            End Property


            ''' <summary>
            ''' VendorManageForms.ValidationErrorMessages.StartDate returns the same words as a
            ''' separate literal.
            ''' </summary>
            Public Shared ReadOnly Property StartDate() As String
                Get
                    Return "Start Date is a required field."
                End Get
            End Property

            ''' <summary>
            ''' By this wording today passes and only earlier dates fail.
            ''' </summary>
            Public Shared ReadOnly Property StartDateValue() As String
                Get
                    Return "Start Date must be greater than or equal to Today's Date."
                End Get
            End Property

            ''' <summary>
            ''' This applies the same today-or-later rule to the end date.
            ''' </summary>
            Public Shared ReadOnly Property EndDateValue() As String
                Get
                    Return "End Date must be greater than or equal to Today's Date."
                End Get
            End Property

            ''' <summary>
            ''' The trailing space marks this as a fragment that expects a date appended. Joined
            ''' with "the 1st.", it reads 'Start date must be greater than the actual start date of
            ''' the 1st.'
            ''' </summary>
            Public Shared ReadOnly Property StartDateCompare() As String
                Get
                    Return "Start date must be greater than the actual start date of "
                End Get
            End Property

            ''' <summary>
            ''' This is a strict ordering: an end date equal to the start date is the case this text
            ''' describes.
            ''' </summary>
            Public Shared ReadOnly Property StartDateEndDate() As String
                Get
                    Return "End Date must be greater than Start Date."
                End Get
            End Property

            ''' <summary>
            ''' A basket with zero items is the case this text describes; one item is enough to
            ''' pass.
            ''' </summary>
            Public Shared ReadOnly Property FoodBasketDetails() As String
                Get
                    Return "Please add at least one item to the basket before saving."
                End Get
            End Property

            ''' <summary>
            ''' By this wording zero fails as well as negatives; 1 is the smallest quantity that
            ''' passes.
            ''' </summary>
            Public Shared ReadOnly Property Quantity() As String
                Get
                    Return "Quantity must be greater than zero."
                End Get
            End Property

            ''' <summary>
            ''' This covers a blank value only. No range text for this count appears here.
            ''' </summary>
            Public Shared ReadOnly Property RequiredRedemptionCount() As String
                Get
                    Return "Required Redemption Count cannot be blank."
                End Get
            End Property

            ''' <summary>
            ''' The same greater-than-zero rule as Quantity, applied to size.
            ''' </summary>
            Public Shared ReadOnly Property Size() As String
                Get
                    Return "Size must be greater than zero."
                End Get
            End Property

        End Class

        ''' <summary>
        ''' Outcome texts for saving a basket.
        ''' </summary>
        Public Class InformationalMessages
            Public Sub New()

            End Sub

            ''' <summary>
            ''' The success text holds no placeholder, so it does not name the basket.
            ''' </summary>
            Public Shared ReadOnly Property SaveSuccess() As String
                Get
                    Return "Food Basket was saved successfully."
                End Get
            End Property

            ''' <summary>
            ''' Failure counterpart of SaveSuccess in this class.
            ''' </summary>
            Public Shared ReadOnly Property SaveFail() As String
                Get
                    Return "Error occurred attempting to save Food Basket."
                End Get
            End Property

        End Class

        ''' <summary>
        ''' Confirmation and refusal texts for deleting baskets and basket items.
        ''' </summary>
        Public Class PromptMessages
            Public Sub New()

            End Sub

            ''' <summary>
            ''' Confirmation question for deleting a whole basket.
            ''' </summary>
            Public Shared ReadOnly Property FoodBasketDeleteConfirm() As String
                Get
                    Return "Are you sure you want to remove the food basket?"
                End Get
            End Property

            ''' <summary>
            ''' This is a refusal rather than a question: the basket appears to be in use elsewhere,
            ''' so it cannot be deleted.
            ''' </summary>
            Public Shared ReadOnly Property FoodBasketDeleteDissallowed() As String
                Get
                    Return "This food basket appears to be in use elsewhere and cannot be deleted."
                End Get
            End Property

            ''' <summary>
            ''' This applies to a single item within a basket, as distinct from
            ''' FoodBasketDeleteConfirm for the whole basket.
            ''' </summary>
            Public Shared ReadOnly Property FoodBasketItemDeleteConfirm() As String
                Get
                    Return "Are you sure you want to remove the food basket item?"
                End Get
            End Property


        End Class

    End Class
    ''' <summary>
    ''' Texts for managing vendor forms. Its date messages repeat the VendorFoodBasketManagement
    ''' texts word for word as separate literals, so a wording change in one area does not reach the
    ''' other.
    ''' </summary>
    Public Class VendorManageForms
        Public Sub New()

        End Sub

        Public Class ValidationErrorMessages

            Public Sub New()

            End Sub

            ''' <summary>
            ''' Required-field text for selecting a vendor form.
            ''' </summary>
            Public Shared ReadOnly Property VendorForm() As String
                Get
                    Return "Vendor Form is a required field."
                End Get
            End Property


            ''' <summary>
            ''' Only one active record is allowed per selected form, so adding a second active one
            ''' is the case this text describes.
            ''' </summary>
            Public Shared ReadOnly Property VendorFormExists() As String
                Get
                    Return "An Active Vendor Form already exists for the Selected Vendor Form."
                End Get
            End Property

            ''' <summary>
            ''' This states that a detail record with an inactive status cannot be edited.
            ''' </summary>
            Public Shared ReadOnly Property VendorDetailFormUpdate() As String
                Get
                    Return "The Vendor Form Detail Record is not Available for Editing due to InActive Status."
                End Get
            End Property

            ''' <summary>
            ''' Same words as VendorFoodBasketManagement.ValidationErrorMessages.StartDate.
            ''' </summary>
            Public Shared ReadOnly Property StartDate() As String
                Get
                    Return "Start Date is a required field."
                End Get
            End Property

            ''' <summary>
            ''' By this wording today passes and only earlier dates fail.
            ''' </summary>
            Public Shared ReadOnly Property StartDateValue() As String
                Get
                    Return "Start Date must be greater than or equal to Today's Date."
                End Get
            End Property

            ''' <summary>
            ''' This applies the same today-or-later rule to the end date.
            ''' </summary>
            Public Shared ReadOnly Property EndDateValue() As String
                Get
                    Return "End Date must be greater than or equal to Today's Date."
                End Get
            End Property

            ''' <summary>
            ''' The trailing space means a date value is expected to follow, just as in the food
            ''' basket version.
            ''' </summary>
            Public Shared ReadOnly Property StartDateCompare() As String
                Get
                    Return "Start date must be greater than the actual start date of "
                End Get
            End Property

            ''' <summary>
            ''' This is a strict ordering: an end date equal to the start date is the case this text
            ''' describes.
            ''' </summary>
            Public Shared ReadOnly Property StartDateEndDate() As String
                Get
                    Return "End Date must be greater than Start Date."
                End Get
            End Property

            ''' <summary>
            ''' The property name and the label differ slightly, so a search for the on-screen
            ''' wording 'Instructions' leads here.
            ''' </summary>
            Public Shared ReadOnly Property VendorFormsInstuction() As String
                Get
                    Return "Vendor Form Instructions is a required field."
                End Get
            End Property

        End Class

        ''' <summary>
        ''' Outcome texts for saving vendor forms.
        ''' </summary>
        Public Class InformationalMessages
            Public Sub New()

            End Sub

            ''' <summary>
            ''' The success text names the screen, 'Manage Vendor Forms', rather than a single form.
            ''' </summary>
            Public Shared ReadOnly Property SaveSuccess() As String
                Get
                    Return "Manage Vendor Forms was saved successfully."
                End Get
            End Property

            ''' <summary>
            ''' Failure counterpart of SaveSuccess in this class.
            ''' </summary>
            Public Shared ReadOnly Property SaveFail() As String
                Get
                    Return "Error occurred attempting to save Manage Vendor Forms."
                End Get
            End Property
        End Class

        ''' <summary>
        ''' Confirmation and refusal texts for deleting a vendor form.
        ''' </summary>
        Public Class PromptMessages
            Public Sub New()

            End Sub

            ''' <summary>
            ''' Confirmation question for deleting a vendor form.
            ''' </summary>
            Public Shared ReadOnly Property ManageVendorFormsDeleteConfirm() As String
                Get
                    Return "Are you sure you want to remove the Vendor Form?"
                End Get
            End Property

            ''' <summary>
            ''' A refusal for a form that appears to be in use elsewhere. It mirrors
            ''' FoodBasketDeleteDissallowed.
            ''' </summary>
            Public Shared ReadOnly Property ManageVendorFormsDeleteDissallowed() As String
                Get
                    Return "This Manage Vendor Form appears to be in use elsewhere and cannot be deleted."
                End Get
            End Property

        End Class

    End Class


    ''' <summary>
    ''' Texts for defining geographic areas from counties, cities or zipcodes, and for guarding
    ''' areas used by peer groups.
    ''' </summary>
    Public Class VendorGeographicAreas
        Public Sub New()

        End Sub

        Public Class ValidationErrorMessages
            Public Sub New()

            End Sub

            ''' <summary>
            ''' County and Zipcode are worded as picks from a list, while City is worded as a
            ''' required value.
            ''' </summary>
            Public Shared ReadOnly Property County() As String
                Get
                    Return "Please select counties from the list."
                End Get
            End Property

            ''' <summary>
            ''' Worded as a required value, unlike County and Zipcode, which are picks from a list.
            ''' </summary>
            Public Shared ReadOnly Property City() As String
                Get
                    Return "City is required."
                End Get
            End Property

            ''' <summary>
            ''' A pick from a list, like County.
            ''' </summary>
            Public Shared ReadOnly Property Zipcode() As String
                Get
                    Return "Please select zipcodes from the list."
                End Get
            End Property

            ''' <summary>
            ''' Although the property is named GeographicAreaUnit, the text shows the label
            ''' 'Criteria'.
            ''' </summary>
            Public Shared ReadOnly Property GeographicAreaUnit() As String
                Get
                    Return "Criteria is required."
                End Get
            End Property

            ''' <summary>
            ''' The property name is plural, but the text speaks of a single slot.
            ''' </summary>
            Public Shared ReadOnly Property Slots() As String
                Get
                    Return "Slot is required."
                End Get
            End Property

            ''' <summary>
            ''' Required-field text for the area's name.
            ''' </summary>
            Public Shared ReadOnly Property Name() As String
                Get
                    Return "Name is required."
                End Get
            End Property

            ''' <summary>
            ''' This covers a duplicate area name, as distinct from Name, which covers a blank one.
            ''' </summary>
            Public Shared ReadOnly Property NameExists() As String
                Get
                    Return "Geographic area already exists."
                End Get
            End Property

            ''' <summary>
            ''' This names exactly two filter choices, County or City.
            ''' </summary>
            Public Shared ReadOnly Property Filter() As String
                Get
                    Return "Please select the filter criteria of County or City."
                End Get
            End Property

        End Class

        ''' <summary>
        ''' Outcome texts for saving a geographic area.
        ''' </summary>
        Public Class InformationalMessages
            Public Sub New()

            End Sub

            ''' <summary>
            ''' The success text holds no placeholder, so it does not name the area.
            ''' </summary>
            Public Shared ReadOnly Property SaveSuccess() As String
                Get
                    Return "Vendor Geographic Area was saved successfully."
                End Get
            End Property

            ''' <summary>
            ''' Failure counterpart of SaveSuccess in this class.
            ''' </summary>
            Public Shared ReadOnly Property SaveFail() As String
                Get
                    Return "Error occurred attempting to save Vendor Geographic Area information."
                End Get
            End Property
        End Class

        ''' <summary>
        ''' Confirmation and refusal texts for removing an area.
        ''' </summary>
        Public Class PromptMessages
            Public Sub New()

            End Sub

            ''' <summary>
            ''' Confirmation question for removing a geographic area.
            ''' </summary>
            Public Shared ReadOnly Property GeographicAreaDeleteConfirmation() As String
                Get
                    Return "Are you sure you want to remove the geographic area?"
                End Get
            End Property

            ''' <summary>
            ''' This is a two-slot template, and the argument order matters. String.Format with the
            ''' text, "Downtown" and "Urban" yields 'Downtown geographic area is used as part of
            ''' Urban peer group criteria and cannot be removed.' Supplying only one argument makes
            ''' String.Format throw a FormatException.
            ''' </summary>
            Public Shared ReadOnly Property GeographicAreaUsedInPeerGroup() As String
                Get
                    Return "{0} geographic area is used as part of {1} peer group criteria and cannot be removed."
                End Get
            End Property


        End Class

    End Class
    ''' <summary>
    ''' Texts for vendor parent corporations, their contacts and owners, and approval.
    ''' </summary>
    Public Class VendorParent


        Public Sub New()

        End Sub


        Public Class ValidationErrorMessages
            Public Sub New()

            End Sub


            ''' <summary>
            ''' No limit appears in the text, so the user is not told the maximum length.
            ''' </summary>
            Public Shared ReadOnly Property LengthMax() As String
                Get
                    Return "Corporate name field exceeds the max length."
                End Get
            End Property

            ''' <summary>
            ''' This covers a blank corporate name; LengthMax and NameExists cover the other name
            ''' cases.
            ''' </summary>
            Public Shared ReadOnly Property CorporateName() As String
                Get
                    Return "Corporate Name is a required field."
                End Get
            End Property

            ''' <summary>
            ''' This covers a duplicate corporate name.
            ''' </summary>
            Public Shared ReadOnly Property NameExists() As String
                Get
                    Return "Corporate name already exists."
                End Get
            End Property

            ''' <summary>
            ''' Required-field text for the communication preference.
            ''' </summary>
            Public Shared ReadOnly Property CommPreference() As String
                Get
                    Return "Communication Preference is a required field."
                End Get
            End Property

            ''' <summary>
            ''' This covers a blank tax ID, and TaxIDNumeric covers one containing non-digits.
            ''' </summary>
            Public Shared ReadOnly Property CorporateTaxID() As String
                Get
                    Return "Corporate Federal Tax ID is a required field."
                End Get
            End Property

            ''' <summary>
            ''' By this wording an ID holding any non-digit character is the case described, while a
            ''' blank ID falls to CorporateTaxID.
            ''' </summary>
            Public Shared ReadOnly Property TaxIDNumeric() As String
                Get
                    Return "Tax ID should be numeric value."
                End Get
            End Property
        End Class

        ''' <summary>
        ''' Outcome texts for saving and approving a vendor parent.
        ''' </summary>
        Public Class InformationalMessages
            Public Sub New()

            End Sub


            ''' <summary>
            ''' The success text holds no placeholder, so it does not name the corporation.
            ''' </summary>
            Public Shared ReadOnly Property SaveSuccess() As String
                Get
                    Return "Vendor Parent was saved successfully."
                End Get
            End Property

            ''' <summary>
            ''' Failure counterpart of SaveSuccess in this class.
            ''' </summary>
            Public Shared ReadOnly Property SaveFail() As String
                Get
                    Return "Error occurred attempting to save Vendor Parent."
                End Get
            End Property

            ''' <summary>
            ''' This is an approval outcome, separate from the save outcome.
            ''' </summary>
            Public Shared ReadOnly Property CorporationApproved() As String
                Get
                    Return "Vendor Corporation was approved successfully."
                End Get
            End Property
        End Class

        ''' <summary>
        ''' Deletion confirmations for a parent's contacts and owners.
        ''' </summary>
        Public Class PromptMessages

            Public Sub New()

            End Sub

            ''' <summary>
            ''' Confirmation question for removing a parent's contact details.
            ''' </summary>
            Public Shared ReadOnly Property DeleteParentContactConfirmation() As String
                Get
                    Return "Are you sure want to remove the contact details?"
                End Get
            End Property

            ''' <summary>
            ''' Confirmation question for removing an owner of the vendor parent.
            ''' </summary>
            Public Shared ReadOnly Property DeleteParentOwnerConfirmation() As String
                Get
                    Return "Are you sure want to remove the vendor parent owner?"
                End Get
            End Property
        End Class


    End Class

    ''' <summary>
    ''' Texts for owners of a vendor parent, including the ownership-percentage rules.
    ''' </summary>
    Public Class VendorParentOwner
        Public Sub New()

        End Sub


        Public Class ValidationErrorMessages
            Public Sub New()

            End Sub


            ''' <summary>
            ''' This covers a blank percentage; PercentOwnedExceeds covers the total.
            ''' </summary>
            Public Shared ReadOnly Property PercentOwned() As String
                Get
                    Return "Percent Owned is a required field."
                End Get
            End Property
            ''' <summary>
            ''' The rule applies to the sum across all owners. Owners at 60 and 45 total 105, which
            ''' is the case described, while 60 and 40 total exactly 100, which the wording allows.
            ''' </summary>
            Public Shared ReadOnly Property PercentOwnedExceeds() As String
                Get
                    Return "Aggregated % from all owner added together exceeds the max value of 100%."
                End Get
            End Property

            ''' <summary>
            ''' By this wording the threshold is strict: an owner at 30 needs no residential
            ''' address, and one at 31 does.
            ''' </summary>
            Public Shared ReadOnly Property ResidentialAddress() As String
                Get
                    Return "If percent owned is greater than 30 then residential address is required."
                End Get
            End Property
        End Class

        ''' <summary>
        ''' Outcome texts for saving an owner.
        ''' </summary>
        Public Class InformationalMessages
            Public Sub New()

            End Sub


            ''' <summary>
            ''' This is a one-slot template. String.Format with the text and "North Corp" yields
            ''' 'Vendor Parent Owner for North Corp was saved successfully.'
            ''' </summary>
            Public Shared ReadOnly Property SaveSuccess() As String
                Get
                    Return "Vendor Parent Owner for {0} was saved successfully."
                End Get
            End Property

            ''' <summary>
            ''' Unlike SaveSuccess, it has no placeholder.
            ''' </summary>
            Public Shared ReadOnly Property SaveFail() As String
                Get
                    Return "Error occurred attempting to save Vendor Parent Owner."
                End Get
            End Property
        End Class


    End Class

    ''' <summary>
    ''' Texts for peer groups. Only a PromptMessages class exists here, and it also holds the
    ''' outcome texts.
    ''' </summary>
    Public Class VendorPeerGroup
        Public Sub New()

        End Sub

        ''' <summary>
        ''' This mixes one confirmation question with three outcome templates.
        ''' </summary>
        Public Class PromptMessages
            Public Sub New()

            End Sub

            ''' <summary>
            ''' Confirmation question for deleting a peer group.
            ''' </summary>
            Public Shared ReadOnly Property PeerGroupDeleteConfirm() As String
                Get
                    Return "Are you sure you want to delete the Peer Group?"
                End Get
            End Property
            ''' <summary>
            ''' Formatted with 12, this yields 'Peer Group assignments completed for 12 vendors'.
            ''' The text has no closing period.
            ''' </summary>
            Public Shared ReadOnly Property SaveComplete() As String
                Get
                    Return "Peer Group assignments completed for {0} vendors"
                End Get
            End Property

            ''' <summary>
            ''' The single quotes surround the slot, so formatting with "Urban" shows 'Peer Group
            ''' 'Urban' updated.'
            ''' </summary>
            Public Shared ReadOnly Property PeerGroupUpdated As String
                Get
                    Return "Peer Group '{0}' updated."
                End Get
            End Property

            ''' <summary>
            ''' This matches PeerGroupUpdated in form and differs only in the verb.
            ''' </summary>
            Public Shared ReadOnly Property PeerGroupCreated As String
                Get
                    Return "Peer Group '{0}' created."
                End Get
            End Property

        End Class
    End Class

    ''' <summary>
    ''' Texts for creating vendor templates.
    ''' </summary>
    Public Class VendorTemplates
        Public Sub New()

        End Sub

        Public Class ValidationErrorMessages
            Public Sub New()

            End Sub

            ''' <summary>
            ''' Required-field text for the new template's name.
            ''' </summary>
            Public Shared ReadOnly Property Name() As String
                Get
                    Return "New Template Name is required."
                End Get
            End Property

            ''' <summary>
            ''' Required-field text for the new template's description.
            ''' </summary>
            Public Shared ReadOnly Property Description() As String
                Get
                    Return "New Template Description is required."
                End Get
            End Property

            ''' <summary>
            ''' The wording demands a selection rather than a typed value.
            ''' </summary>
            Public Shared ReadOnly Property TemplateType() As String
                Get
                    Return "Must select a Template Type."
                End Get
            End Property

        End Class


        ''' <summary>
        ''' Holds a single text, and it reports a failure even though it sits in
        ''' InformationalMessages.
        ''' </summary>
        Public Class InformationalMessages
            Public Sub New()

            End Sub


            ''' <summary>
            ''' The message suggests two possible causes: a file left open in edit mode, or file and
            ''' security settings.
            ''' </summary>
            Public Shared ReadOnly Property TemplateUpdate() As String
                Get
                    Return "Template Update Failed. File could be open in the edit mode and needs to be closed. Please check file and security settings."
                End Get
            End Property


        End Class
    End Class

    ''' <summary>
    ''' Texts for entering, importing and exporting vendor TIP reports by federal fiscal year.
    ''' </summary>
    Public Class VendorTIPReports
        Public Sub New()

        End Sub

        Public Class ValidationErrorMessages
            Public Sub New()

            End Sub

            ''' <summary>
            ''' This covers a blank year; InvalidFiscalYear and FiscalYearCheck cover the other year
            ''' cases.
            ''' </summary>
            Public Shared ReadOnly Property FiscalYear() As String
                Get
                    Return "Federal Fiscal Year is required."
                End Get
            End Property


            ''' <summary>
            ''' A malformed year, as distinct from one that is only in the future.
            ''' </summary>
            Public Shared ReadOnly Property InvalidFiscalYear() As String
                Get
                    Return "Federal Fiscal Year is invalid."
                End Get
            End Property


            ''' <summary>
            ''' By this wording the current year passes and only later years fail.
            ''' </summary>
            Public Shared ReadOnly Property FiscalYearCheck() As String
                Get
                    Return "Federal Fiscal Year cannot be a future year."
                End Get
            End Property


            ''' <summary>
            ''' Two extensions are named here, while
            ''' CaseLoad.PotentialEligible.InformationalMessages.InValidFileFormat names only .csv.
            ''' </summary>
            Public Shared ReadOnly Property FileExtension() As String
                Get
                    Return "File extension must be '.txt' or '.csv'."
                End Get
            End Property

            ''' <summary>
            ''' This covers an import file whose name already exists, and the text asks the user to
            ''' retry.
            ''' </summary>
            Public Shared ReadOnly Property SameFileName() As String
                Get
                    Return "File name already exists. Please retry import."
                End Get
            End Property

        End Class

        ''' <summary>
        ''' Outcome texts for saving, exporting and importing TIP reports, with separate failure
        ''' texts per import check.
        ''' </summary>
        Public Class InformationalMessages
            Public Sub New()

            End Sub

            ''' <summary>
            ''' Outcome of a save, as distinct from the import and export texts.
            ''' </summary>
            Public Shared ReadOnly Property SaveSuccess() As String
                Get
                    Return "Vendor TIP report was saved successfully."
                End Get
            End Property

            ''' <summary>
            ''' Outcome of an export.
            ''' </summary>
            Public Shared ReadOnly Property ExportSuccess() As String
                Get
                    Return "TIP report was exported successfully."
                End Get
            End Property

            ''' <summary>
            ''' Failure counterpart of SaveSuccess in this class.
            ''' </summary>
            Public Shared ReadOnly Property SaveFail() As String
                Get
                    Return "Error occurred attempting to save Vendor TIP Report information."
                End Get
            End Property

            ''' <summary>
            ''' General import failure. The specific checks below each have their own text.
            ''' </summary>
            Public Shared ReadOnly Property ImportFail() As String
                Get
                    Return "Unable to import file. Please verify that the file has the correct format."
                End Get
            End Property

            ''' <summary>
            ''' Success counterpart of ImportFail.
            ''' </summary>
            Public Shared ReadOnly Property ImportSuccess() As String
                Get
                    Return "TIP report was imported successfully."
                End Get
            End Property

            ''' <summary>
            ''' The text fixes the accepted record length at 282 to 283 bytes inclusive, so a
            ''' 281-byte or 284-byte record is the case described. If the accepted length changes,
            ''' these numbers must change too.
            ''' </summary>
            Public Shared ReadOnly Property ImportFailLength() As String
                Get
                    Return "Unable to import file.  Each record in the import file must be between 282 and 283 bytes in length."
                End Get
            End Property

            ''' <summary>
            ''' This applies when the fiscal year in the file differs from the year the user
            ''' specified.
            ''' </summary>
            Public Shared ReadOnly Property ImportFailFiscalYear() As String
                Get
                    Return "Unable to import file.  Fiscal Year in the import file does not match the specified Federal Fiscal Year."
                End Get
            End Property

            ''' <summary>
            ''' This applies when the file's agency code is invalid.
            ''' </summary>
            Public Shared ReadOnly Property ImportFailAgencyCode() As String
                Get
                    Return "Unable to import file.  Agency Code in the import file is invalid."
                End Get
            End Property

        End Class


    End Class

    ''' <summary>
    ''' Texts for defining violations, assessing them against vendors, and the related penalties and
    ''' investigations.
    ''' </summary>
    Public Class VendorViolation
        Public Sub New()

        End Sub

        Public Class ValidationErrorMessages
            Public Sub New()

            End Sub


            ''' <summary>
            ''' The five RequiredViolationDefinition texts cover the fields of a violation
            ''' definition, one text per field.
            ''' </summary>
            Public Shared ReadOnly Property RequiredViolationDefinitionType() As String
                Get
                    Return "Type is a required field."
                End Get
            End Property

            Public Shared ReadOnly Property RequiredViolationDefinitionCategory() As String
                Get
                    Return "Category is a required field."
                End Get
            End Property

            Public Shared ReadOnly Property RequiredViolationDefinitionShortDescription() As String
                Get
                    Return "Violation Short Description is a required field."
                End Get
            End Property

            Public Shared ReadOnly Property RequiredViolationDefinitionDescription() As String
                Get
                    Return "Violation Description is a required field."
                End Get
            End Property

            ''' <summary>
            ''' Although the property is named ReviewPeriod, the text shows the label 'Review Period
            ''' Months'.
            ''' </summary>
            Public Shared ReadOnly Property RequiredViolationDefinitionReviewPeriod() As String
                Get
                    Return "Review Period Months is a required field."
                End Get
            End Property

            ''' <summary>
            ''' The trailing colon suggests the overridden violation's name is appended. Joined with
            ''' "Late delivery", it reads '...overridden Vendor Violation:Late delivery', since the
            ''' text has no trailing space.
            ''' </summary>
            Public Shared ReadOnly Property RequiredVendorViolationAssessmentOverrideReason() As String
                Get
                    Return "Please enter an override reason on overridden Vendor Violation:"
                End Get
            End Property

            ''' <summary>
            ''' This applies when none has been chosen; the text also points to cancel as the
            ''' alternative.
            ''' </summary>
            Public Shared ReadOnly Property RequiredViolationsForAssessment() As String
                Get
                    Return "Please choose a violation to begin assessment, or click cancel."
                End Get
            End Property

            ''' <summary>
            ''' The trailing space means a violation name is appended directly. Joined with "V1", it
            ''' reads 'Sanction Points Required for Voilation V1'.
            ''' </summary>
            Public Shared ReadOnly Property SanctionPoints() As String
                Get
                    Return "Sanction Points Required for Voilation "
                End Get
            End Property


            ''' <summary>
            ''' A trailing-space fragment of the same form as SanctionPoints, for the fine amount.
            ''' </summary>
            Public Shared ReadOnly Property AdministrativeFine() As String
                Get
                    Return "Administrative Fine Required for Voilation "
                End Get
            End Property


            ''' <summary>
            ''' A trailing-space fragment of the same form as SanctionPoints, for the
            ''' disqualification period.
            ''' </summary>
            Public Shared ReadOnly Property DisqualificationPeriod() As String
                Get
                    Return "Disqualification Period Required for Voilation "
                End Get
            End Property

            ''' <summary>
            ''' The text lists nine accepted codes inside single quotes. If the accepted set
            ''' changes, this list has to be edited to match.
            ''' </summary>
            Public Shared ReadOnly Property RequiredTipCode() As String
                Get
                    Return "Reason for Sanction Code must be 'A', 'C', 'F', 'SNAP', 'I', 'O', 'R', 'T', or 'U'."
                End Get
            End Property

        End Class

        ''' <summary>
        ''' Outcome texts for saving, deleting and assessing violations.
        ''' </summary>
        Public Class InformationalMessages
            Public Sub New()

            End Sub


            ''' <summary>
            ''' Concerns a violation definition, not an assessed violation.
            ''' </summary>
            Public Shared ReadOnly Property SaveSuccess() As String
                Get
                    Return "Violation Definition was saved successfully."
                End Get
            End Property

            ''' <summary>
            ''' Pairs with DeleteViolationConfirmation in PromptMessages.
            ''' </summary>
            Public Shared ReadOnly Property DeleteSuccess() As String
                Get
                    Return "Violation Definition was deleted successfully."
                End Get
            End Property

            ''' <summary>
            ''' Batch wording for several assessed violations.
            ''' </summary>
            Public Shared ReadOnly Property AssessSuccess() As String
                Get
                    Return "Violations were assessed successfully."
                End Get
            End Property

        End Class


        ''' <summary>
        ''' Confirmations, refusals and navigation notices for the violation screens.
        ''' </summary>
        Public Class PromptMessages
            Public Sub New()

            End Sub


            ''' <summary>
            ''' This confirmation precedes DeleteSuccess. DeleteAssessedViolation is the refusal
            ''' used when the definition is already in use.
            ''' </summary>
            Public Shared ReadOnly Property DeleteViolationConfirmation() As String
                Get
                    Return "Are you sure you want to delete this existing violation defintion?"
                End Get
            End Property

            ''' <summary>
            ''' A refusal rather than a question: a violation that has been assessed on a vendor
            ''' cannot be deleted.
            ''' </summary>
            Public Shared ReadOnly Property DeleteAssessedViolation() As String
                Get
                    Return "Violation has been assessed on a vendor and cannot be deleted."
                End Get
            End Property

            ''' <summary>
            ''' This concerns a single penalty occurrence, not the whole definition.
            ''' </summary>
            Public Shared ReadOnly Property DeleteViolationPenaltyConfirmation() As String
                Get
                    Return "Are you sure you want to delete this violation penalty occurrence?"
                End Get
            End Property

            ''' <summary>
            ''' A notice with no question, so there is no choice to answer.
            ''' </summary>
            Public Shared ReadOnly Property RedirectToAssessViolations() As String
                Get
                    Return "Redirecting to assess unassessed violations for this monitoring visit."
                End Get
            End Property

            ''' <summary>
            ''' Yes/no question for moving to violation selection.
            ''' </summary>
            Public Shared ReadOnly Property NavigateToVendorViolationChoices() As String
                Get
                    Return "Would you like to choose violations to assess?"
                End Get
            End Property

            ''' <summary>
            ''' Yes/no question for closing an investigation.
            ''' </summary>
            Public Shared ReadOnly Property CloseInvestigation() As String
                Get
                    Return "Would you like to close the investigation?"
                End Get
            End Property

            ''' <summary>
            ''' Two questions in one text, so a single answer covers both the date check and the
            ''' finalization.
            ''' </summary>
            Public Shared ReadOnly Property FinalizeDisqualification() As String
                Get
                    Return "Is the date correct? Finalize the Disqualification?"
                End Get
            End Property

        End Class

    End Class

    Partial Public Class CaseLoad
        ''' <summary>
        ''' Empty constructor; the caseload texts are reached through the nested PotentialEligible
        ''' and WaitList classes.
        ''' </summary>
        Public Sub New()

        End Sub

        ''' <summary>
        ''' Texts for loading potential-eligible population data from a file or by manual entry.
        ''' </summary>
        Public Class PotentialEligible
            Public Sub New()

            End Sub

            ''' <summary>
            ''' File, header and trailer problems during import, plus save outcomes.
            ''' </summary>
            Public Class InformationalMessages
                Public Sub New()

                End Sub

                ''' <summary>
                ''' Only .csv is named here, unlike the TIP report import, which also takes .txt.
                ''' </summary>
                Public Shared ReadOnly Property InValidFileFormat() As String
                    Get
                        Return "File must have .csv extension"
                    End Get
                End Property

                ''' <summary>
                ''' Save outcome for the population data.
                ''' </summary>
                Public Shared ReadOnly Property SaveSuccess() As String
                    Get
                        Return "Potential Data was saved Successfully."
                    End Get
                End Property

                ''' <summary>
                ''' Failure counterpart of SaveSuccess in this class.
                ''' </summary>
                Public Shared ReadOnly Property SaveError() As String
                    Get
                        Return "Error occurred attempting to save data set."
                    End Get
                End Property

                ''' <summary>
                ''' This applies when the file is unavailable or in use by another process.
                ''' </summary>
                Public Shared ReadOnly Property ErroOpeningFile() As String
                    Get
                        Return "Unable to open file. Please make sure the file is available and not being used by another process."
                    End Get
                End Property

                ''' <summary>
                ''' The Missing texts each name one header field. A file lacking several header
                ''' fields matches more than one of them.
                ''' </summary>
                Public Shared ReadOnly Property PopulationSetMissing() As String
                    Get
                        Return "Potential eligible population set name is missing."
                    End Get
                End Property

                ''' <summary>
                ''' One text covers both a missing date and a date in the wrong format.
                ''' </summary>
                Public Shared ReadOnly Property EstimatedDateMissing() As String
                    Get
                        Return "Potential eligible population estimated date is missing or is not in the correct format."
                    End Get
                End Property

                ''' <summary>
                ''' Missing-header text for the represented year.
                ''' </summary>
                Public Shared ReadOnly Property RepresentedYearMissing() As String
                    Get
                        Return "Potential eligible population represented year is missing."
                    End Get
                End Property

                ''' <summary>
                ''' Missing-header text for the data set description.
                ''' </summary>
                Public Shared ReadOnly Property DescriptionMissing() As String
                    Get
                        Return "Potential Eligible data set description is missing."
                    End Get
                End Property

                ''' <summary>
                ''' Missing-header text for the unit type.
                ''' </summary>
                Public Shared ReadOnly Property UnitTypeMissing() As String
                    Get
                        Return "Potential eligible population unit type is missing."
                    End Get
                End Property
                ''' <summary>
                ''' This compares headers, so a file whose header matches one already on file is the
                ''' case described.
                ''' </summary>
                Public Shared ReadOnly Property DuplicateFile() As String
                    Get
                        Return "File with similar header already exists."
                    End Get
                End Property
                ''' <summary>
                ''' This applies when the trailer value is absent.
                ''' </summary>
                Public Shared ReadOnly Property TrailerValueMissing() As String
                    Get
                        Return "Missing trailer value."
                    End Get
                End Property
                ''' <summary>
                ''' One text covers two cases, an empty file and a header row with too many values,
                ''' so the message does not say which one occurred.
                ''' </summary>
                Public Shared ReadOnly Property InvalidHeaderValues() As String
                    Get
                        Return "Either the file is empty or the header row has more than expected values."
                    End Get
                End Property

            End Class

            ''' <summary>
            ''' Holds a single row-deletion confirmation.
            ''' </summary>
            Public Class PromptMessages
                Public Sub New()

                End Sub
                ''' <summary>
                ''' The confirmation applies to one row.
                ''' </summary>
                Public Shared ReadOnly Property DeleteConfirmation() As String
                    Get
                        Return "Do you want to delete this row?"
                    End Get
                End Property

            End Class



            ''' <summary>
            ''' Validation texts for manual entry and per-line file data. The 'in each line' texts
            ''' mean a single line missing the value triggers the message.
            ''' </summary>
            Public Class ValidationErrorMessages
                Public Sub New()

                End Sub
                ''' <summary>
                ''' This concerns the unit population field, while PopulationCountRequired concerns
                ''' each line.
                ''' </summary>
                Public Shared ReadOnly Property PopulationValidation() As String
                    Get
                        Return "Unit population is a required field."
                    End Get
                End Property

                ''' <summary>
                ''' The '... cannot be empty' wording here differs from the required-field phrasing
                ''' used elsewhere.
                ''' </summary>
                Public Shared ReadOnly Property DataSetName() As String
                    Get
                        Return "Data Set Name cannot be empty."
                    End Get
                End Property

                ''' <summary>
                ''' Empty-value text for the data level.
                ''' </summary>
                Public Shared ReadOnly Property SelectedDataLevel() As String
                    Get
                        Return "Data Level cannot be empty."
                    End Get
                End Property
                ''' <summary>
                ''' Empty-value text for the description.
                ''' </summary>
                Public Shared ReadOnly Property Description() As String
                    Get
                        Return "Description cannot be empty."
                    End Get
                End Property
                ''' <summary>
                ''' Empty-value text for the tracking date.
                ''' </summary>
                Public Shared ReadOnly Property TrackingDate() As String
                    Get
                        Return "Tracking Date cannot be empty."
                    End Get
                End Property
                ''' <summary>
                ''' This covers a malformed year; FutureRepresentedYear covers a valid but later
                ''' one.
                ''' </summary>
                Public Shared ReadOnly Property ValidRepresentedYear() As String
                    Get
                        Return "Represented Year must be a valid year."
                    End Get
                End Property
                ''' <summary>
                ''' By this wording the current year passes and only later years fail.
                ''' </summary>
                Public Shared ReadOnly Property FutureRepresentedYear() As String
                    Get
                        Return "Represented Year cannot be in the future."
                    End Get
                End Property
                ''' <summary>
                ''' This applies to an empty manual entry.
                ''' </summary>
                Public Shared ReadOnly Property ManualEntryDetail() As String
                    Get
                        Return "Eligibility Data cannot be empty."
                    End Get
                End Property
                ''' <summary>
                ''' For a file of 100 lines with one blank count, this message applies.
                ''' </summary>
                Public Shared ReadOnly Property PopulationCountRequired() As String
                    Get
                        Return "Population count must be entered in each line."
                    End Get
                End Property
                ''' <summary>
                ''' Same per-line rule as PopulationCountRequired.
                ''' </summary>
                Public Shared ReadOnly Property StateRequired() As String
                    Get
                        Return "State must be entered in each line."
                    End Get
                End Property
                ''' <summary>
                ''' Same per-line rule, applied to the local agency.
                ''' </summary>
                Public Shared ReadOnly Property LocalAgencyRequired() As String
                    Get
                        Return "Local agency must be entered in each line."
                    End Get
                End Property
                ''' <summary>
                ''' Same per-line rule, applied to the clinic.
                ''' </summary>
                Public Shared ReadOnly Property ClinicRequired() As String
                    Get
                        Return "Clinic must be entered in each line."
                    End Get
                End Property
                ''' <summary>
                ''' Per-line required text. FIPSNotValid covers values that are present but invalid.
                ''' </summary>
                Public Shared ReadOnly Property FIPSRequired() As String
                    Get
                        Return "County FIPS code must have values in each line."
                    End Get
                End Property
                ''' <summary>
                ''' The leading space marks this as a fragment with the code prepended. "99999"
                ''' joined with this text reads '99999 is not a valid county FIPS code.'
                ''' </summary>
                Public Shared ReadOnly Property FIPSNotValid() As String
                    Get
                        Return " is not a valid county FIPS code."
                    End Get
                End Property
                ''' <summary>
                ''' Per-line required text for ZIP codes; ZIPCodeNotValid covers invalid values.
                ''' </summary>
                Public Shared ReadOnly Property ZIPCodeRequired() As String
                    Get
                        Return "ZIP code must have values in each line."
                    End Get
                End Property
                ''' <summary>
                ''' Fragment with the value prepended, like FIPSNotValid.
                ''' </summary>
                Public Shared ReadOnly Property ZIPCodeNotValid() As String
                    Get
                        Return " is not a valid ZIP code."
                    End Get
                End Property
                ''' <summary>
                ''' Per-line required text for ZIP+4.
                ''' </summary>
                Public Shared ReadOnly Property ZIP4Required() As String
                    Get
                        Return "Zip code + 4 must be entered in each line."
                    End Get
                End Property
                ''' <summary>
                ''' Fragment with the value prepended, like FIPSNotValid.
                ''' </summary>
                Public Shared ReadOnly Property ZIP4NotValid() As String
                    Get
                        Return " is not a valid ZIP Code +4."
                    End Get
                End Property
                ''' <summary>
                ''' Required per line. No matching not-valid fragment exists in this class.
                ''' </summary>
                Public Shared ReadOnly Property ZCTARequired() As String
                    Get
                        Return "ZCTA must be entered in each line."
                    End Get
                End Property
                ''' <summary>
                ''' Per-line required text for the census tract.
                ''' </summary>
                Public Shared ReadOnly Property CensusTractRequired() As String
                    Get
                        Return "Census Tract must be entered in each line."
                    End Get
                End Property
                ''' <summary>
                ''' Fragment with the value prepended, like FIPSNotValid.
                ''' </summary>
                Public Shared ReadOnly Property CensusTractNotValid() As String
                    Get
                        Return " is not a valid Census Tract number."
                    End Get
                End Property
            End Class
        End Class

        Partial Public Class WaitList
            ''' <summary>
            ''' Texts for waiting list and caseload restriction criteria, notifications and age
            ''' limits.
            ''' </summary>
            Public Sub New()

            End Sub
            ''' <summary>
            ''' Holds outcome notices and also several confirmation questions, including {0}
            ''' templates that take a name.
            ''' </summary>
            Public Class InformationalMessages
                Public Sub New()

                End Sub

                ''' <summary>
                ''' This applies when no criteria are found.
                ''' </summary>
                Public Shared ReadOnly Property NoResult() As String
                    Get
                        Return "No Waiting List criteria was found."
                    End Get
                End Property

                ''' <summary>
                ''' Saving criteria is separate from saving the configuration, which has
                ''' WaitingListConfigurationSaveSuccessfull.
                ''' </summary>
                Public Shared ReadOnly Property SaveSuccess() As String
                    Get
                        Return "Waiting List Criteria was saved successfully."
                    End Get
                End Property

                ''' <summary>
                ''' Outcome of deleting criteria.
                ''' </summary>
                Public Shared ReadOnly Property WaitListCriteriaDeleted() As String
                    Get
                        Return "Waiting List Criteria was deleted successfully."
                    End Get
                End Property

                ''' <summary>
                ''' This concerns the configuration as a whole, not the criteria.
                ''' </summary>
                Public Shared ReadOnly Property WaitingListConfigurationSaveSuccessfull() As String
                    Get
                        Return "Waiting List Configuration was saved successfully."
                    End Get
                End Property
                ''' <summary>
                ''' A question despite its class. It pairs with RemoveWaitListCriteria, and the two
                ''' differ only in the kind of criteria named.
                ''' </summary>
                Public Shared ReadOnly Property RemoveCallListCriteria() As String
                    Get
                        Return "You are about to delete this Caseload Restriction criteria. Do you want to continue?"
                    End Get
                End Property
                ''' <summary>
                ''' Same form as RemoveCallListCriteria.
                ''' </summary>
                Public Shared ReadOnly Property RemoveWaitListCriteria() As String
                    Get
                        Return "You are about to delete this Waiting List criteria. Do you want to continue?"
                    End Get
                End Property

                ''' <summary>
                ''' A one-slot template. String.Format with the text and "Jordan" yields 'Are you
                ''' sure want to send notification to Jordan?'
                ''' </summary>
                Public Shared ReadOnly Property ConfirmNotification() As String
                    Get
                        Return "Are you sure want to send notification to {0}?"
                    End Get
                End Property

                ''' <summary>
                ''' Same slot as ConfirmNotification. It applies when a communication is already
                ''' queued for that recipient.
                ''' </summary>
                Public Shared ReadOnly Property AlreadyNotified() As String
                    Get
                        Return "There is already a communication queued for {0}."
                    End Get
                End Property


                ''' <summary>
                ''' A one-slot template; the argument names who is being activated.
                ''' </summary>
                Public Shared ReadOnly Property ConfirmActivation() As String
                    Get
                        Return "Are you sure you want to activate {0}?"
                    End Get
                End Property

            End Class

            Partial Public Class ValidationErrorMessages
                Public Sub New()

                End Sub

                ''' <summary>
                ''' Only the values 1 and 2 are accepted by this wording; 0 and 3 are the cases
                ''' described.
                ''' </summary>
                Public Shared ReadOnly Property Priority() As String
                    Get
                        Return "Value for priority must be 1 or 2."
                    End Get
                End Property

                ''' <summary>
                ''' The same two-value rule as Priority.
                ''' </summary>
                Public Shared ReadOnly Property ParticipantCategory() As String
                    Get
                        Return "Value for participation category must be 1 or 2."
                    End Get
                End Property

                Public Shared ReadOnly Property RiskScore() As String
                    Get
                        Return "Value for Risk Score must be greater than 1 or 2."
                    End Get
                End Property

                Public Shared ReadOnly Property Age() As String
                    Get
                        Return "Value for Age must be greater than 1 or 2."
                    End Get
                End Property

                Public Shared ReadOnly Property HighRisk() As String
                    Get
                        Return "Value for High Risk must be greater than 1 or 2."
                    End Get
                End Property

                ''' <summary>
                ''' At least one of the two must be selected, and either one alone is enough.
                ''' </summary>
                Public Shared ReadOnly Property PriorityOrCategoryChecked() As String
                    Get
                        Return "Priority or Participant Category must be selected."
                    End Get
                End Property

                ''' <summary>
                ''' Required-field text for the effective date.
                ''' </summary>
                Public Shared ReadOnly Property NoEffectiveDate() As String
                    Get
                        Return "Effective Date is a required field."
                    End Get
                End Property

                ''' <summary>
                ''' By this wording today passes and only earlier dates fail.
                ''' </summary>
                Public Shared ReadOnly Property InvalidEffectiveDate() As String
                    Get
                        Return "Effective Date cannot be earlier than today."
                    End Get
                End Property

                ''' <summary>
                ''' This text has no closing period, unlike its neighbours.
                ''' </summary>
                Public Shared ReadOnly Property CategoryNotSelected() As String
                    Get
                        Return "WIC Category is a required field"
                    End Get
                End Property

                ''' <summary>
                ''' This sets an order of steps: a priority must be chosen before an estimate is
                ''' calculated.
                ''' </summary>
                Public Shared ReadOnly Property PriorityNotSelected() As String
                    Get
                        Return "Priority must be selected to calculate estimated value."
                    End Get
                End Property

                ''' <summary>
                ''' The text names the three levels of a location, State, LA and Clinic, and they
                ''' share this one message.
                ''' </summary>
                Public Shared ReadOnly Property LocationRequired() As String
                    Get
                        Return "Location (State/LA/Clinic) is a required field."
                    End Get
                End Property

                ''' <summary>
                ''' The bounds are inclusive by this wording: 0 and 65 pass, and 66 fails.
                ''' </summary>
                Public Shared ReadOnly Property YearOutOfRange() As String
                    Get
                        Return "Year must be between 0 and 65."
                    End Get
                End Property

                ''' <summary>
                ''' The bounds are inclusive: 11 passes and 12 fails, so an age of one year and
                ''' twelve months is the case described.
                ''' </summary>
                Public Shared ReadOnly Property MonthOutOfRange() As String
                    Get
                        Return "Month must be between 0 and 11."
                    End Get
                End Property

                ''' <summary>
                ''' The bounds are inclusive: 31 passes and 32 fails.
                ''' </summary>
                Public Shared ReadOnly Property DayOutOfRange() As String
                    Get
                        Return "Day must be between 0 and 31."
                    End Get
                End Property

                ''' <summary>
                ''' The boundary is strict: an age of exactly 1 year fails as an infant and falls
                ''' into ChildAgeOutOfRange's range instead.
                ''' </summary>
                Public Shared ReadOnly Property InfantAgeOfRange() As String
                    Get
                        Return "Infant age must be less than 1 year."
                    End Get
                End Property

                ''' <summary>
                ''' The range is inclusive by this wording, so 1 and 5 pass and 6 fails. Infants
                ''' under 1 are covered by InfantAgeOfRange.
                ''' </summary>
                Public Shared ReadOnly Property ChildAgeOutOfRange() As String
                    Get
                        Return "Child age must be between 1 and 5 years."
                    End Get
                End Property
            End Class
        End Class

    End Class

End Class
