' Holds the two fixed messages for the bank draw down funds screen as Shared ReadOnly properties
' under StringTable.Finance.BankDrawDownFundsMessages, each returning a literal.
Partial Public Class StringTable
    Partial Public Class Finance


        Public Class BankDrawDownFundsMessages
            ''' <summary>
            ''' Validation Error Messages
            ''' </summary>
            Public Class ValidationErrorMessages
                Public Shared ReadOnly Property HistoryEndDate As String
                    Get
                        Return "End Date must be greater than the start date"
                    End Get
                End Property
                ''' <summary>
                ''' Although it sits in ValidationErrorMessages, the text reports a successful save.
                ''' </summary>
                Public Shared ReadOnly Property SaveSuccess As String
                    Get
                        Return "Bank Draw Down Funds were saved successfully."
                    End Get
                End Property
            End Class
        End Class
    End Class
End Class
