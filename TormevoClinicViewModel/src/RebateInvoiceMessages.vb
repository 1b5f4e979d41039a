' Supplies the texts for generating rebate invoices and their adjustments: required selections of
' last redemption date, formula supplier and contract, a required adjustment amount, cancel and
' delete prompts, and generation results. Each member is a Shared ReadOnly property returning a
' literal under StringTable.Finance.RebateInvoiceMessages.
Partial Public Class StringTable
    Partial Public Class Finance


        Public Class RebateInvoiceMessages
            ''' <summary>
            ''' ValidationErrorMessages error messages
            ''' </summary>
            Public Class ValidationErrorMessages
                Public Shared ReadOnly Property LastRedemptiondate As String
                    Get
                        Return "Please select a last redemption date"
                    End Get
                End Property


                ''' <summary>
                ''' The property is named for a manufacturer, but the text asks the user to select a
                ''' formula supplier.
                ''' </summary>
                Public Shared ReadOnly Property ManufacturerSelection As String
                    Get
                        Return "Please select a formula supplier"
                    End Get
                End Property
                Public Shared ReadOnly Property ContractSelection As String
                    Get
                        Return "Please select a contract ID"
                    End Get
                End Property
                ''' <summary>
                ''' Named for a zero amount, while the text simply asks the user to enter one.
                ''' </summary>
                Public Shared ReadOnly Property ZeroAdjusmentAmount As String
                    Get
                        Return "Please enter the adjustment amount"
                    End Get
                End Property
                ''' <summary>
                ''' Confirms that an adjustment was added, although it sits under
                ''' ValidationErrorMessages.
                ''' </summary>
                Public Shared ReadOnly Property AdjustmentSave As String
                    Get
                        Return "Adjustment amount added to the rebate invoice."
                    End Get
                End Property
            End Class
            ''' <summary>
            ''' PromptMessages
            ''' </summary>
            Public Class PromptMessages
                ''' <summary>
                ''' Worded differently from Finance.Common.CancelMessage, which warns that changes
                ''' will be lost; each caller gets only the text of the property it reads.
                ''' </summary>
                Public Shared ReadOnly Property CancelMessage As String
                    Get
                        Return "Are you sure you want to Cancel?"
                    End Get
                End Property

                Public Shared ReadOnly Property DeleteAdjustment As String
                    Get
                        Return "Are you sure you want to delete the adjustment?"
                    End Get
                End Property
            End Class
            ''' <summary>
            ''' InformationalMessages
            ''' </summary>
            Public Class InformationalMessages
                Public Shared ReadOnly Property SaveSuccess As String
                    Get
                        Return "Invoice generation was successful."
                    End Get
                End Property
                Public Shared ReadOnly Property SaveFailed As String
                    Get
                        Return "Invoice generation failed."
                    End Get
                End Property
                ''' <summary>
                ''' Phrased as a yes/no question, although it is grouped with informational
                ''' messages.
                ''' </summary>
                Public Shared ReadOnly Property DefineAdjustment As String
                    Get
                        Return "Do you wish to define adjustments for this invoice?"
                    End Get
                End Property
            End Class
        End Class
    End Class
End Class
