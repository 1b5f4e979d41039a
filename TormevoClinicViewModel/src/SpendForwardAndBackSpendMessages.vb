' Supplies the texts for the spend-forward and back-spend screens. Validation texts check back
' spend against the obligation amount and the maximum available, check NSA-to-NSA and NSA-to-MIS
' conversion amounts against their maximums, and cover zero amounts that make an action
' impossible. Save, delete and prompt texts follow. Each member is a Shared ReadOnly property
' returning a literal under StringTable.Finance.SpendForwardAndBackSpendMessages. The two save
' confirmations carry a {0} placeholder for the fiscal year and must be formatted with one
' argument before display.
Partial Public Class StringTable
    Partial Public Class Finance

        Public Class SpendForwardAndBackSpendMessages
            Public Class ValidationErrorMessages
                ''' <summary>
                ''' Both back-spend limits are worded as strictly less than. With an obligation
                ''' amount of 1000, a back spend of 1000 already gets this text, while 999.99 does
                ''' not.
                ''' </summary>
                Public Shared ReadOnly Property ObligationAmount As String
                    Get
                        Return "Back spend amount must be less than Obligation Amount"
                    End Get
                End Property
                ''' <summary>
                ''' Uses the same strict wording, but against the maximum available back spend
                ''' amount instead of the obligation amount.
                ''' </summary>
                Public Shared ReadOnly Property ConversionAmount As String
                    Get
                        Return "Back spend Amount must be less than maximum available back spend amount"
                    End Get
                End Property
                ''' <summary>
                ''' Asks for a value greater than zero, so 0 and negative amounts both fall under
                ''' it.
                ''' </summary>
                Public Shared ReadOnly Property BackSpendZeroAmount As String
                    Get
                        Return "Please enter a Total Back Spend Amount which is greater than zero"
                    End Get
                End Property

                Public Shared ReadOnly Property ForwardSpendZeroAmount As String
                    Get
                        Return "Please enter the spend forward amount"
                    End Get
                End Property
                Public Shared ReadOnly Property NSAConversion As String
                    Get
                        Return "Please enter the NSA-to-NSA Conversion Amount"
                    End Get
                End Property
                Public Shared ReadOnly Property ZeroMISActualConversion As String
                    Get
                        Return "Please enter the NSA-to-MIS Conversion Amount"
                    End Get
                End Property

                ''' <summary>
                ''' Covers a nonzero NSA-to-MIS amount entered without prior approval. Rather than
                ''' asking for an amount, the text tells the user to set it to $0.00.
                ''' </summary>
                Public Shared ReadOnly Property NotZeroMISActualConversion As String
                    Get
                        Return "NSA-to-MIS Conversion is not possible as prior approval is not received.Please change the  NSA-to-MIS Conversion Amount to $0.00"
                    End Get
                End Property

                Public Shared ReadOnly Property TotalConversionAmount As String
                    Get
                        Return "Please enter the Total Conversion Amount"
                    End Get
                End Property

                ''' <summary>
                ''' Conversion ceilings are worded separately: GreaterTotalConversionAmount covers
                ''' the total, and GreaterNSAConversion and GreaterMISConversion cover each part.
                ''' ActualConversion and InvalidTotalConversionAmount are further wordings of the
                ''' total rule.
                ''' </summary>
                Public Shared ReadOnly Property GreaterTotalConversionAmount As String
                    Get
                        Return "Total Conversion Amount cannot be greater than Maximum Allowed"
                    End Get
                End Property

                Public Shared ReadOnly Property GreaterNSAConversion As String
                    Get
                        Return "Actual NSA Conversion Amount cannot be greater than NSA Maximum Available Amount"
                    End Get
                End Property

                Public Shared ReadOnly Property GreaterMISConversion As String
                    Get
                        Return "Actual MIS Conversion Amount cannot be greater than MIS Maximum Available Amount"
                    End Get
                End Property


                ''' <summary>
                ''' ZeroObligationAmount, ZeroGrantAmount and MaxAllowedConversionAmount each
                ''' describe a stored value of $0.00 that rules the action out entirely, rather than
                ''' an entry the user can correct.
                ''' </summary>
                Public Shared ReadOnly Property ZeroObligationAmount As String
                    Get
                        Return "Back Spend is not possible as the obligation amount is $0.00."
                    End Get
                End Property

                Public Shared ReadOnly Property ZeroGrantAmount As String
                    Get
                        Return "Grant Amount is $0.00D , back spend is not allowed."
                    End Get
                End Property


                Public Shared ReadOnly Property ActualConversion As String
                    Get
                        Return "total conversion cannot be greater than maximum conversion"
                    End Get
                End Property

                Public Shared ReadOnly Property InvalidTotalConversionAmount As String
                    Get
                        Return "Total conversion amount cannot be greater than maximum allowed conversion amount."
                    End Get
                End Property
                Public Shared ReadOnly Property MaxAllowedConversionAmount As String
                    Get
                        Return "Spend forward not possible as maximum allowed conversion amount is $0.00."
                    End Get
                End Property

            End Class
            Public Class InformationalMessages
                Public Shared ReadOnly Property ForwardSpendSaveSuccess As String
                    Get
                        ' Formatted with the fiscal year as its one argument: an argument "X"
                        ' gives "Forward Spend for fiscal year X was saved successfully."
                        ' BackSpendSaveSuccess works the same way.
                        Return "Forward Spend for fiscal year {0} was saved successfully."
                    End Get
                End Property
                Public Shared ReadOnly Property BackSpendSaveSuccess As String
                    Get
                        Return "Back Spend for fiscal year {0} was saved successfully."
                    End Get
                End Property
                Public Shared ReadOnly Property SaveFailed As String
                    Get
                        Return "Save Failed."
                    End Get
                End Property
                ''' <summary>
                ''' Ties spend forward to a closed fiscal year, giving that as the reason the action
                ''' is refused.
                ''' </summary>
                Public Shared ReadOnly Property ForwardSpendNotPossible As String
                    Get
                        Return "Spend forward is not possible because the fiscal year is not closed."
                    End Get
                End Property
                Public Shared ReadOnly Property DeletionError As String
                    Get
                        Return "Record cannot be deleted."
                    End Get
                End Property
                Public Shared ReadOnly Property DeletionSuccess As String
                    Get
                        Return "Record was deleted successfully."
                    End Get
                End Property
                ''' <summary>
                ''' Names a missing setup of the prior fiscal year as the reason the action cannot
                ''' go on.
                ''' </summary>
                Public Shared ReadOnly Property PreviousFYNotDefined As String
                    Get
                        Return "Prior fiscal year has not been defined."
                    End Get
                End Property

            End Class
            Public Class PromptMessages
                Public Shared ReadOnly Property CancelMessage As String
                    Get
                        Return "Are you sure you want to cancel?"
                    End Get
                End Property
                ''' <summary>
                ''' Although grouped with prompts, this is a plain confirmation, not a question.
                ''' NavigateAwayMessage is the question asked before leaving with unsaved changes.
                ''' </summary>
                Public Shared ReadOnly Property SaveMessage As String
                    Get
                        Return "Information was saved successfully."
                    End Get
                End Property
                Public Shared ReadOnly Property NavigateAwayMessage As String
                    Get
                        Return "Do you want to save changes before continuing?"
                    End Get
                End Property
            End Class
        End Class
    End Class
End Class
