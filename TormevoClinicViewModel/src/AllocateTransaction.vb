' Supplies the fixed texts shown when a finance transaction is allocated or deleted, in two
' groups: validation errors and informational or confirmation messages. Every member is a Shared
' ReadOnly property whose getter returns a string literal, so callers read it through the nested
' path, for example StringTable.Finance.AllocateTransaction.ValidationErrorMessages.MonthClosed,
' with no instance and no state kept between calls. StringTable and Finance are Partial, so the
' AllocateTransaction branch joins those shared containers.
Partial Public Class StringTable
    Partial Public Class Finance
        Public Class AllocateTransaction
            Public Class ValidationErrorMessages
                ''' <summary>
                ''' The text requires the total assigned to equal the amount exactly.
                ''' TotalGreaterThanTransactionAmount states a looser rule that only forbids going
                ''' above the amount.
                ''' </summary>
                Public Shared ReadOnly Property TotalAssignedNotEqualToAmount As String
                    Get
                        Return "Total Assigned must be equal to Amount."
                    End Get
                End Property
                Public Shared ReadOnly Property TotalGreaterThanTransactionAmount As String
                    Get
                        Return "Total allocated amount cannot be greater than the transaction amount."
                    End Get
                End Property
                Public Shared ReadOnly Property TotalAllocatedZero As String
                    Get
                        Return "Total allocated amount cannot be zero."
                    End Get
                End Property
                Public Shared ReadOnly Property NoLevelInfo As String
                    Get
                        Return "The selections contain invalid accounting codes."
                    End Get
                End Property
                Public Shared ReadOnly Property FiscalYearClosed As String
                    Get
                        Return "The Fiscal Year is Closed for this time frame."
                    End Get
                End Property
                Public Shared ReadOnly Property MonthClosed As String
                    Get
                        Return "The month associated to this transaction is closed in the Finance Module. Please reopen the corresponding month in Finance to allow this posting."
                    End Get
                End Property
            End Class
            Public Class InformationMessages
                Public Shared ReadOnly Property TransactionAllocated As String
                    Get
                        Return "Transaction was allocated successfully"
                    End Get
                End Property
                ''' <summary>
                ''' Phrased as a question, so it suits a yes/no confirmation rather than a plain
                ''' notice.
                ''' </summary>
                Public Shared ReadOnly Property DeleteTransaction As String
                    Get
                        Return "You are about to delete a transaction. Do you want to continue?"
                    End Get
                End Property


            End Class

        End Class
    End Class
End Class
