' Supplies fixed user-facing text for the food benefit screens as Shared ReadOnly properties
' grouped in nested classes. The groups cover prescription validation, issuance day and frequency
' settings, NTE calculation rules, approved foods, distribution rules, formula exchange and
' increase, and pricing tiers. Each getter returns a string literal and reads or writes no state,
' so the properties need no instance and can be read in any order. StringTable and several nested
' classes are Partial, so their members combine with same-named declarations in the other
' StringTable files. A few texts are built by concatenation or carry \n sequences; their notes say
' what reaches the caller.
Partial Public Class StringTable

    Partial Public Class Food


#Region "FI Management"

        Partial Public Class FoodPrescription

            Partial Public Class ValidationErrorMessages

                ''' <summary>
                ''' The text gives two ways out of one condition, formula prescribed over the Full
                ''' Nutrition Benefit: zero out the infant foods or select an Alternate Funding
                ''' source. Any rewording should keep both options, since the message offers the
                ''' user no other remedy.
                ''' </summary>
                Public Shared ReadOnly Property InfantFoodsAndExcessFormulaSelectAlternateFundingSource() As String
                    Get
                        Return "Formula has been prescribed over the Full Nutrition Benefit.  Infant foods must be zeroed out or an Alternate Funding source must be selected."
                    End Get
                End Property

            End Class

        End Class

        ''' <summary>
        ''' Groups the texts for changing a family's issuance day into outcome notices and input
        ''' errors. Sibling classes reuse the same nested names (InformationMessages,
        ''' ValidationErrorMessages), so a reference has to name the outer class to reach the right
        ''' one.
        ''' </summary>
        Class FamilyIssuanceDayConfiguration

            Class InformationMessages

                Public Shared ReadOnly Property IssuanceDayUpdateSuccess() As String
                    Get
                        Return "Family Issuance Day was updated successfully."
                    End Get
                End Property

                Public Shared ReadOnly Property IssuanceDayUpdateFail() As String
                    Get
                        Return "Family Issuance Day update failed."
                    End Get
                End Property

                ''' <summary>
                ''' The wording covers issued and redeemed benefits alike and uses a strict "greater
                ''' than today". As worded, a benefit whose Last Date to Use is today does not block
                ''' the change, while one ending tomorrow does.
                ''' </summary>
                Public Shared ReadOnly Property FamilyHasIssuedBenefitsLDTUGreateThanToday() As String
                    Get
                        Return "Cannot change Family Issuance Day if the family has any issued or redeemed food benefits with a Last Date to Use greater than today."
                    End Get
                End Property
            End Class

            Class ValidationErrorMessages
                ''' <summary>
                ''' The two validation texts separate an empty issuance day from one that is present
                ''' but outside the allowed range, so each case gets its own wording.
                ''' </summary>
                Public Shared ReadOnly Property IssuanceDayRequired() As String
                    Get
                        Return "Family Issuance Day is a required field."
                    End Get
                End Property
                ''' <summary>
                ''' The range 1 to 28 is written into the sentence and is not linked to any value
                ''' here, so the text must be edited by hand if the allowed range changes. Under
                ''' this wording 28 is accepted and 29 is rejected.
                ''' </summary>
                Public Shared ReadOnly Property InValidIssuanceDay() As String
                    Get
                        Return "Please enter a valid value from 1-28 for Family Issuance Day."
                    End Get
                End Property
            End Class

        End Class

        ''' <summary>
        ''' Frequency changes have only success and failure texts. Unlike the issuance day settings
        ''' above, this class has no validation group.
        ''' </summary>
        Class IssuanceFrequencyConfiguration

            Class InformationMessages

                Public Shared ReadOnly Property IssuanceFrequencyUpdateSuccess() As String
                    Get
                        Return "Issuance frequency was updated successfully."
                    End Get
                End Property

                Public Shared ReadOnly Property IssuanceFrequencyUpdateFail() As String
                    Get
                        Return "Issuance frequency update failed."
                    End Get
                End Property
            End Class
        End Class

        ''' <summary>
        ''' Holds the texts for the NTE calculation screens in four nested groups: validation
        ''' errors, outcome notices, confirmation prompts and static labels.
        ''' </summary>
        Class NTECalculation

            ''' <summary>
            ''' Several fields are covered twice, once as a "Please select" prompt and once as a
            ''' "required field" error. SelectType pairs with TypeNotSelected, and
            ''' SelectEffectiveDate pairs with EffectiveDateNotProvided.
            ''' </summary>
            Class ValidationErrorMessages

                Public Shared ReadOnly Property SelectFoodCategory() As String
                    Get
                        Return "Please select a Food Category."
                    End Get
                End Property

                Public Shared ReadOnly Property SelectType() As String
                    Get
                        Return "Please select a Type."
                    End Get
                End Property

                Public Shared ReadOnly Property SelectPeerGroup() As String
                    Get
                        Return "Please select a Peer Group."
                    End Get
                End Property

                Public Shared ReadOnly Property SelectEffectiveDate() As String
                    Get
                        Return "Please select an Effective Date."
                    End Get
                End Property

                ''' <summary>
                ''' This property and the four that follow share the form "A Value for ... Must be
                ''' Provided". They cover the typed numeric rule inputs: algorithm, span in days,
                ''' percentage threshold and minimum count. IntervalNotProvided further down uses
                ''' the same form.
                ''' </summary>
                Public Shared ReadOnly Property AlgorithmValueNotProvided() As String
                    Get
                        Return "A Value for Algorithm Must be Provided."
                    End Get
                End Property

                Public Shared ReadOnly Property SpanValueNotProvided() As String
                    Get
                        Return "A Value for Span in Days Must be Provided."
                    End Get
                End Property

                Public Shared ReadOnly Property PercentageThresholdNotProvided() As String
                    Get
                        Return "A Value for Percentage Threshold Must be Provided."
                    End Get
                End Property

                Public Shared ReadOnly Property MinimumCountNotProvided() As String
                    Get
                        Return "A Value for Minimum Count Must be Provided."
                    End Get
                End Property

                Public Shared ReadOnly Property RuleNameNotProvided() As String
                    Get
                        Return "A Rule Set Name Must be Provided."
                    End Get
                End Property

                ''' <summary>
                ''' Covers a rule name that is entered but already taken. RuleNameNotProvided above
                ''' covers the empty name, so a name field can fail either way.
                ''' </summary>
                Public Shared ReadOnly Property NTERuleNameExist() As String
                    Get
                        Return "The Rule Name Typed Already Exists."
                    End Get
                End Property

                Public Shared ReadOnly Property IntervalNotProvided() As String
                    Get
                        Return "A Value for Interval Must be Provided."
                    End Get
                End Property

                ''' <summary>
                ''' These two say "Must be Selected" rather than "Provided" because they refer to
                ''' choices, an input option and an algorithm factor, rather than typed values.
                ''' </summary>
                Public Shared ReadOnly Property SelectedNTEDataInputNotProvided() As String
                    Get
                        Return "A Value for Input Option Must be Selected."
                    End Get
                End Property

                Public Shared ReadOnly Property SelectedNTEAlgorithmNotProvided() As String
                    Get
                        Return "A Value for Algorithm Factor Must be Selected."
                    End Get
                End Property

                Public Shared ReadOnly Property RuleSetNotSelected() As String
                    Get
                        Return "Select a NTE Rule to Edit."
                    End Get
                End Property

                Public Shared ReadOnly Property TypeNotSelected() As String
                    Get
                        Return "Item Type is a required field."
                    End Get
                End Property

                Public Shared ReadOnly Property EffectiveDateNotProvided() As String
                    Get
                        Return "Effective Date is a required field."
                    End Get
                End Property

                ''' <summary>
                ''' Distinct from EffectiveDateNotProvided: that text covers a missing date, while
                ''' this one covers a date that is present but rejected.
                ''' </summary>
                Public Shared ReadOnly Property EffectiveDateInvalid() As String
                    Get
                        Return "Effective Date is a invalid."
                    End Get
                End Property

                Public Shared ReadOnly Property PercentageNotProvided() As String
                    Get
                        Return "Percentage is a required field."
                    End Get
                End Property

                ''' <summary>
                ''' The wording requires a value strictly above zero. An entry of 0 is rejected and
                ''' 0.01 passes. PercentageNotProvided covers an empty entry.
                ''' </summary>
                Public Shared ReadOnly Property PercentageNotGreaterThanZero() As String
                    Get
                        Return "Percentage must be greater than zero."
                    End Get
                End Property

            End Class

            ''' <summary>
            ''' Outcome notices for NTE saves. NTEsUpdated and NTEsNotUpdated give the two results
            ''' of a bulk update: some values changed, or none did.
            ''' </summary>
            Class InformationMessages

                Public Shared ReadOnly Property NTEUPCUpdated() As String
                    Get
                        Return "NTE UPC's were updated."
                    End Get
                End Property

                Public Shared ReadOnly Property NTEsUpdated() As String
                    Get
                        Return "NTEs updated successfully."
                    End Get
                End Property

                Public Shared ReadOnly Property NTEsNotUpdated() As String
                    Get
                        Return "No NTE values were updated."
                    End Get
                End Property

                Public Shared ReadOnly Property NTEFITypeUpdated() As String
                    Get
                        Return "NTE Food Instrument Types were updated."
                    End Get
                End Property

                ''' <summary>
                ''' Success and failure texts for the Recalculate All action that the ReCalculateNTE
                ''' question in PromptMessages asks the user to confirm.
                ''' </summary>
                Public Shared ReadOnly Property NTERecalcAllSuccess() As String
                    Get
                        Return "NTE Recalculate All was successful."
                    End Get
                End Property

                Public Shared ReadOnly Property NTERecalcAllFailed() As String
                    Get
                        Return "NTE Recalculate All failed."
                    End Get
                End Property

            End Class

            ''' <summary>
            ''' Yes/no questions, each phrased so that answering yes goes ahead with a sweeping
            ''' step: recalculating every NTE amount, or discarding all entered data.
            ''' </summary>
            Class PromptMessages

                Public Shared ReadOnly Property ReCalculateNTE() As String
                    Get
                        Return "Are you sure you want to recalculate all NTE amounts?"
                    End Get
                End Property

                Public Shared ReadOnly Property ConfirmCancel() As String
                    Get
                        Return "All entered data will be lost. Are you sure you want to cancel?"
                    End Get
                End Property

            End Class

            ''' <summary>
            ''' Plain labels rather than sentences. Their subjects match NTEFITypeUpdated and
            ''' NTEUPCUpdated above.
            ''' </summary>
            Class StaticMessages

                Public Shared ReadOnly Property FoodInstrumentTypes() As String
                    Get
                        Return "Food Instrument Types"
                    End Get
                End Property

                Public Shared ReadOnly Property UPCs() As String
                    Get
                        Return "UPCs"
                    End Get
                End Property

            End Class

        End Class

#End Region

#Region "Maintain Approved Foods"

        ''' <summary>
        ''' The only text here reports that a distribution rule was deleted, the same subject as the
        ''' DistributionRules group below.
        ''' </summary>
        Class MaintainApprovedFoods

            Class InformationalMessages

                Public Shared ReadOnly Property DeleteSuccess() As String
                    Get
                        Return "Distribution rule was deleted successfully"
                    End Get
                End Property

            End Class

        End Class

#End Region

#Region "Distribution Rules"
        ''' <summary>
        ''' Splits distribution rule text into InformationalMessages and PromptMessages. Both are
        ''' Partial, so members declared under the same names elsewhere in
        ''' StringTable.Food.DistributionRules join them.
        ''' </summary>
        Class DistributionRules


            Partial Class InformationalMessages


                ''' <summary>
                ''' Reads as a heading ("... confirmation") rather than a sentence. It pairs with
                ''' the DeleteConfirmation question in PromptMessages below as caption and body.
                ''' </summary>
                Public Shared ReadOnly Property DeleteDistributionRule() As String
                    Get
                        Return "Delete Distribution Rule confirmation"
                    End Get
                End Property

                Public Shared ReadOnly Property UpdateSuccessful() As String
                    Get
                        Return "Food Subcategory was updated successfully."
                    End Get
                End Property

            End Class

            Partial Class PromptMessages

                Public Shared ReadOnly Property DeleteConfirmation() As String
                    Get
                        Return "Do you want to delete this distribution rule?"
                    End Get
                End Property

            End Class
        End Class
#End Region

#Region "Formula Return"


        ''' <summary>
        ''' Holds the texts for the formula exchange and increase screen: outcome pairs, two
        ''' blocking notices and long help texts. Fourteen of its twenty properties form
        ''' body-and-Header pairs, so every notice and help body has a short caption partner.
        ''' </summary>
        Class FormulaReturn

            Partial Class InformationalMessages

                ''' <summary>
                ''' Three operations each get a success and failure pair: exchange, increase, and
                ''' exchange plus increase together. Each pair's wording names its own operation.
                ''' </summary>
                Public Shared ReadOnly Property FormulaReturnSuccess() As String
                    Get
                        Return "Formula exchanged successfully."
                    End Get
                End Property


                Public Shared ReadOnly Property FormulaReturnFail() As String
                    Get
                        Return "Formula exchange failed."
                    End Get
                End Property


                Public Shared ReadOnly Property FormulaIncreaseSuccess() As String
                    Get
                        Return "Increase in Formula quantity issued successfully."
                    End Get
                End Property


                Public Shared ReadOnly Property FormulaIncreaseFail() As String
                    Get
                        Return "Increase in Formula issuance failed."
                    End Get
                End Property

                Public Shared ReadOnly Property FormulaIncreaseAndExchangeSuccess() As String
                    Get
                        Return "Increase and Exchange of Formula issued successfully."
                    End Get
                End Property


                Public Shared ReadOnly Property FormulaIncreaseAndExchangeFail() As String
                    Get
                        Return "Increase and Exchange of Formula failed."
                    End Get
                End Property

                ''' <summary>
                ''' According to the text, the limit is counted over the youngest infant's
                ''' Certification Period. The limit value itself does not appear in this text, so it
                ''' cannot be shown to the user from here.
                ''' </summary>
                Public Shared ReadOnly Property MidMonthIncreaseLimitReachedMessage() As String
                    Get
                        Return "Too many Mid Month Increases have already been done during the youngest Infant's Certification Period"
                    End Get
                End Property

                Public Shared ReadOnly Property MidMonthIncreaseLimitReachedHeader() As String
                    Get
                        Return "Mid Month Increase Limit Notification"
                    End Get
                End Property

                ''' <summary>
                ''' Sends the user to the Issue Food Instruments screen instead. As worded, exchange
                ''' and increase require a Food Instrument Issuance earlier in the same month.
                ''' </summary>
                Public Shared ReadOnly Property NoIssuanceYetInCurrentMonth() As String
                    Get
                        Return "The Family has not had any Food Instrument Issuance within the current month. The Exchange/Increase screen is not appropriate in this situation. Please use the Issue Food Instruments screen to issue this month's Food Benefits."
                    End Get
                End Property

                Public Shared ReadOnly Property NoIssuanceYetHeader() As String
                    Get
                        Return "Exchange/Increase is not allowed"
                    End Get
                End Property

                ''' <summary>
                ''' Ends with a question, so it asks for confirmation rather than stopping the user.
                ''' It lists three cases: exchange needs a return quantity, while add and pure
                ''' increase need none. VB string literals have no escape sequences, so each \n
                ''' stays a backslash followed by n unless the displaying code replaces it.
                ''' </summary>
                Public Shared ReadOnly Property ExchangeQuantityMissing() As String
                    Get
                        Return "To Exchange Formula, a value is required in either the ‘Quantity’, the ‘Quantity from EBT Account’, or both.\nTo Add Formula, no return quantity should be entered.\nTo Increase Formula, no return quantity should be entered unless the desired outcome is a combined Exchange AND Increase.\n\nDo you want to continue with no return quantity specified?"
                    End Get
                End Property


                Public Shared ReadOnly Property ExchangeQuantityMissingHeader() As String
                    Get
                        Return "Select the Formula Being Returned"
                    End Get
                End Property

                ''' <summary>
                ''' Help text for the increase case. The returned-formula panel is grayed out, and
                ''' issued cans come from Cans Originally Issued, RFO Newly Prescribed, Cans Newly
                ''' Prescribed and Cans After Proration, counting earlier exchanges or increases in
                ''' the benefit period. Its \n sequences are literal characters, as noted above.
                ''' </summary>
                Public Shared ReadOnly Property IncreaseFormula() As String
                    Get
                        Return "When the WIC user is increasing the amount of formula the infant already has, the \n'Select Formula Being Returned' should be grayed out. The 'Select Formula Being Issued' \nshould be active and the dropdown for the Food Category and Subcategory will list the \nformula in the prescription for the participant highlighted in the family carousel that is effective \ntoday. \n\nThe Current Month EBT Benefit Balance will show the current benefit balance for the \nformula selected in the 'Formula Being Issued' container. The code will compute the Cans \nOriginally Issued, RFO Newly Prescribed, Cans Newly Prescribed, and Cans After Proration. \nThese computed values will then determine the Total Replaced (Issued) cans. The calculations \nwill need to consider previous exchange/increase transactions during the current benefit period.  \n\nThe Formula Wizard button will be active if the formula to be issued is in stock in the clinic."
                    End Get
                End Property

                Public Shared ReadOnly Property IncreaseFormulaHeader() As String
                    Get
                        Return "Increase Current Formula"
                    End Get
                End Property


                ''' <summary>
                ''' Differs from the increase text in which prescription feeds each dropdown. The
                ''' returned side lists the latest prescription effective before today, the issued
                ''' side lists the one effective today, and the EBT balance shown follows the
                ''' returned formula.
                ''' </summary>
                Public Shared ReadOnly Property ExchangeFormula() As String
                    Get
                        Return "When the WIC user is exchanging formula, the infant has already been issued for a different formula, the 'Select Formula Being Returned' will be active and the \ndropdown for the Food Category will list the formula in the prescription for the participant in the highlighted in the family carousel that was the latest prescription \neffective before today. The 'Select Formula Being Issued' should be active and the dropdown for the Food Category will list the formula in the prescription \nfor the participant highlighted in the family carousel that is effective today. The Current Month EBT Benefit Balance will show the current benefit balance \nfor the formula selected in the 'formula being returned' container. The user will enter the Quantity in Hand and the Quantity from EBT Account they wish to \nreturn (This is to support twins or multiple infants with the same formula issued). The code will compute the Cans Originally Issued, RFO Newly Prescribed, \nCans Newly Prescribed, and Cans After Proration. These values will then determine the Total Replaced (Issued) cans. The calculations will need to consider previous \nexchange/increase transactions during the current benefit period. \n\nThe Formula Wizard button should be active if the formula to be issued is in stock in the clinic."
                    End Get
                End Property

                Public Shared ReadOnly Property ExchangeFormulaHeader() As String
                    Get
                        Return "Exchange Current Formula For the Same Amount of Different Formula"
                    End Get
                End Property

                ''' <summary>
                ''' Uses the same screen rules as ExchangeFormula, worded for an exchange that also
                ''' raises the amount. Entering both a quantity in hand and a quantity from the EBT
                ''' account lets one return cover several infants on the same formula.
                ''' </summary>
                Public Shared ReadOnly Property ExchangeAndIncreaseFormula() As String
                    Get
                        Return "When the WIC user is exchanging formula, the infant has already been issued for a different formula, the 'Select Formula Being Returned' will be active and the \ndropdown for the Food Category will list the formula in the prescription for the participant in the highlighted in the family carousel that was the latest prescription \neffective before today. The 'Select Formula Being Issued' should be active and the dropdown for the Food Category will list the formula in the prescriptription \nfor the participant highlighted in the family carousel that is effective today. The Current Month EBT Benefit Balance will show the current benefit balance \nfor the formula selected in the 'formula being returned' container. \n\nThe user will enter the Quantity in Hand And the Quantity from EBT Account they wish to return (This Is to support twins Or multiple infants with the same formula issued). \nThe code will compute the Cans Originally Issued, RFO Newly Prescribed, Cans NewPrescribed, And Cans After Proration. These values will then determine the Total \nReplaced (Issued) cans. The calculations will need to consider previously exchange/increase transactions during the current benefit period. \n\nThe Formula Wizard button should be active if the formula to be issued Is in stock in the clinic."
                    End Get
                End Property


                Public Shared ReadOnly Property ExchangeAndIncreaseFormulaHeader() As String
                    Get
                        Return "Exchange Current Formula For an Increase Amount of a Different Formula"
                    End Get
                End Property

                ''' <summary>
                ''' The add case: nothing is returned, so, per the text, the Total Replaced (Issued)
                ''' cans equal the newly prescribed WEN.
                ''' </summary>
                Public Shared ReadOnly Property AddFormulatoParticpantWhoCurrentlyDoesNotReceiveFormula() As String
                    Get
                        Return "When the WIC user Is issuing a New WEN Or Infant Formula to a participant the \n'Select Formula Being Returned' will be grayed out. The 'Select Formula Being Issued'  \nshould be active and the dropdown for the Food Category will list the formula in the \nprescription for the participant highlighted in the family carousel that is effective today. \nThe code will compute the Cans Originally Issued, RFO Newly Prescribed,  \nCans Newly Prescribed, and Cans After Proration. These computed values will then \ndetermine the Total Replaced (Issued) cans, which will be the newly prescribed WEN. \n\nThe Formula Wizard button will be active if the formula to be issued is in stock in the clinic."
                    End Get
                End Property

                Public Shared ReadOnly Property AddFormulatoParticpantWhoCurrentlyDoesNotReceiveFormulaHeader() As String
                    Get
                        Return "Add Formula to Particpant Who Currently Doesn't Receive Formula"
                    End Get
                End Property

            End Class

        End Class
#End Region

        ''' <summary>
        ''' Provides static strings related to Pricing Tier.
        ''' </summary>
        Partial Class PricingTier

            ''' <summary>
            ''' Four literals are joined with &amp; across continued lines into one string, so the
            ''' trailing spaces and \n at each join set the layout, and \n stays two literal
            ''' characters. The text states that UPCs on the deleted tier move to their
            ''' subcategory's Default Pricing Tier.
            ''' </summary>
            Public Shared ReadOnly Property DeleteConfirmationPrompt() As String
                Get
                    Return "YOU ARE ABOUT TO DELETE A PRICING TIER!\n\nIf there are any UPCs currently assigned to this Pricing Tier\n" _
                            & "they will be moved to the Default Pricing Tier for their subcatergory.\n\n" _
                            & "If you wish to proceed with deleting the Pricing Tier and moving\n" _
                            & "any assigned UPCs to the Default Tier, PRESS OK. If not PRESS CANCEL."
                End Get
            End Property

            ''' <summary>
            ''' Success message for Deleting Pricing Tier information.
            ''' </summary>
            Public Shared ReadOnly Property DeleteSuccessful() As String
                Get
                    Return "Selected Pricing Tier was deleted successfully."
                End Get
            End Property

            ''' <summary>
            ''' Error message for Deleting Pricing Tier information.
            ''' </summary>
            Public Shared ReadOnly Property DeleteFailed() As String
                Get
                    Return "Pricing Tier delete failed."
                End Get
            End Property


            ''' <summary>
            ''' Success message for Saving Pricing Tier information.
            ''' </summary>
            Public Shared ReadOnly Property SaveSuccess() As String
                Get
                    Return "Pricing Tier was saved successfully."
                End Get
            End Property

            ''' <summary>
            ''' Error message for Saving Pricing Tier information.
            ''' </summary>
            Public Shared ReadOnly Property SaveFail() As String
                Get
                    Return "Error occurred saving Pricing Tier information."
                End Get
            End Property

        End Class
    End Class
End Class
