' Holds the texts for creating, adjusting and configuring EBCI invoices, in two groups.
' ValidationMessages covers required fields and failed generation. InformationMessages covers
' headers, confirmations, and preconditions such as closed months and a food chart of accounts.
' Each member is a Shared ReadOnly property returning a fixed literal, so reading one has no side
' effects and needs no setup. Header and EBTHeader give the two titles that set the paper invoice
' flow apart from the EBT invoice flow.
Partial Public Class StringTable
    Partial Public Class Finance
        Public Class EBCI
            Public Class ValidationMessages
                ''' <summary>
                ''' Names no field, unlike the field-specific messages that follow, so the same text
                ''' fits any required input.
                ''' </summary>
                Public Shared ReadOnly Property RequiredField As String
                    Get
                        Return "This is a Required Field."
                    End Get
                End Property
                Public Shared ReadOnly Property PerItemFeeNC As String
                    Get
                        Return "Per-Item Fee Charged by NC is a required field."
                    End Get
                End Property
                Public Shared ReadOnly Property BankProcessingFee As String
                    Get
                        Return "Bank Processing Fee per Item is a required field."
                    End Get
                End Property
                Public Shared ReadOnly Property CheckStock As String
                    Get
                        Return "Check Stock is a required field."
                    End Get
                End Property
                Public Shared ReadOnly Property CostPerBoxCheckStock As String
                    Get
                        Return "Cost per Box of Check Stock is a required field."
                    End Get
                End Property
                ''' <summary>
                ''' Covers the case where the selected date yields zero billable items, so no
                ''' invoice is produced at all.
                ''' </summary>
                Public Shared ReadOnly Property NoDataGenerated As String
                    Get
                        Return "An invoice cannot be generated because no billable items were found for the selected date."
                    End Get
                End Property
                Public Shared ReadOnly Property AmountRequired As String
                    Get
                        Return "Amount is a required field."
                    End Get
                End Property
            End Class
            Public Class InformationMessages
                Public Shared ReadOnly Property SaveSuccess As String
                    Get
                        Return "EBCI was saved successfully."
                    End Get
                End Property
                ''' <summary>
                ''' Title text rather than a sentence, so it has no closing period; EBTHeader is its
                ''' counterpart for the EBT flow.
                ''' </summary>
                Public Shared ReadOnly Property Header As String
                    Get
                        Return "Generate Paper Invoice EBCI"
                    End Get
                End Property
                Public Shared ReadOnly Property EBTHeader As String
                    Get
                        Return "Generate EBT Invoice EBCI"
                    End Get
                End Property
                Public Shared ReadOnly Property CreateInvoice As String
                    Get
                        Return "Create an EBCI Invoice."
                    End Get
                End Property
                Public Shared ReadOnly Property AdjustmentSuccess As String
                    Get
                        Return "EBCI adjustment saved."
                    End Get
                End Property
                Public Shared ReadOnly Property ConfigRequirementsSaved As String
                    Get
                        Return "EBCI configuration settings saved."
                    End Get
                End Property
                ''' <summary>
                ''' Describes a blocking precondition rather than a result. Together with
                ''' NoChartofAccounts, it gives the two setup reasons named here for not generating
                ''' an invoice.
                ''' </summary>
                Public Shared ReadOnly Property NoClosedMonth As String
                    Get
                        Return "Months need to be closed to generate an EBCI Invoice."
                    End Get
                End Property
                Public Shared ReadOnly Property NoChartofAccounts As String
                    Get
                        Return "EBCI Invoice cannot be generated. Please setup Chart of Accounts for food."
                    End Get
                End Property

            End Class
        End Class
    End Class
End Class
