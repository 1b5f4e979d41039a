' Holds the texts for fund conversion. Validation texts cover the required approvals and check the
' total conversion amount against a maximum or against the available grant balance. Information
' texts cover save results and cases where conversion cannot start. Each member is a Shared
' ReadOnly property returning a literal under StringTable.Finance.FundConversionMessages.
Partial Public Class StringTable
    Partial Public Class Finance


        Public Class FundConversionMessages
            Public Class ValidationErrorMessages


                ''' <summary>
                ''' Despite the ApprovalReceived name, the text states that the approval is
                ''' required; the USDA message below follows the same pattern.
                ''' </summary>
                Public Shared ReadOnly Property FNSApprovalReceived As String
                    Get
                        Return "FNS Approval required for Fund Conversion."
                    End Get
                End Property
                Public Shared ReadOnly Property USDAApprovalReceived As String
                    Get
                        Return "USDA Approval required for Fund Conversion."
                    End Get
                End Property

                Public Shared ReadOnly Property TotalConversionZeroAMount As String
                    Get
                        Return "Please enter the Total Conversion Amount"
                    End Get
                End Property
                ''' <summary>
                ''' Two caps are worded separately: TotalConversiontoAllowableForTypeII tests
                ''' against a maximum allowed, and AllowableConversionAmountForOtherTypeConversions
                ''' tests against the available grant balance. InValidConversionAmount lets the
                ''' caller name the cap instead.
                ''' </summary>
                Public Shared ReadOnly Property TotalConversiontoAllowableForTypeII As String
                    Get
                        Return "Total conversion amount cannot be greater than the maximum allowed."
                    End Get
                End Property

                ''' <summary>
                ''' The trailing space is part of the returned value, so exact string comparisons
                ''' must include it.
                ''' </summary>
                Public Shared ReadOnly Property AllowableConversionAmountForOtherTypeConversions As String
                    Get
                        Return "Total conversion amount cannot be greater than the available grant balance. "
                    End Get
                End Property

                ''' <summary>
                ''' Takes one argument through String.Format. With "maximum allowed" it returns
                ''' "Total conversion amount cannot be greater than the maximum allowed .", keeping
                ''' the space before the period.
                ''' </summary>
                Public Shared ReadOnly Property InValidConversionAmount As String
                    Get
                        Return "Total conversion amount cannot be greater than the {0} ."
                    End Get
                End Property

            End Class

            Public Class InformationalMessages
                Public Shared ReadOnly Property FundConversionSaveSuccess As String
                    Get
                        Return "Fund conversion was saved successfully."

                    End Get
                End Property
                Public Shared ReadOnly Property FundConversionSaveFail As String
                    Get
                        Return "Fund conversion save has failed."
                    End Get
                End Property
                Public Shared ReadOnly Property FundConversionNotPossible As String
                    Get
                        Return "fund amount must be less than the threshold value to convert funds."
                    End Get
                End Property
                Public Shared ReadOnly Property ZeroUnfundedParticipants As String
                    Get
                        Return "Fund conversion is not available because there are no unfunded participants."
                    End Get
                End Property
                Public Shared ReadOnly Property ChartOfAccountsNotDefined As String
                    Get
                        Return "Chart of accounts not defined to perform the request."
                    End Get
                End Property
            End Class
        End Class
    End Class
End Class
