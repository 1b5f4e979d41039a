' Holds the confirmation prompts and success texts for closing and reopening a year for other
' funds. PromptMessages pairs each question, such as CloseYear, with a dialog title, such as
' CloseYearConfirmation. Each member is a Shared ReadOnly property returning a literal.
Partial Public Class StringTable
    Partial Public Class Finance

    Public Class FundYearEndClosingOtherFunds
            Public Class PromptMessages
                ''' <summary>
                ''' The same question texts also appear in MonthEndClose.PromptMessages as separate
                ''' literals, so editing one does not change the other.
                ''' </summary>
                Public Shared ReadOnly Property ReopenYear As String
                    Get
                        Return "Do you want to reopen this Year?"
                    End Get
                End Property
                Public Shared ReadOnly Property CloseYear As String
                    Get
                        Return "Do you want to close this Year?"
                    End Get
                End Property
                Public Shared ReadOnly Property ReopenYearConfirmation As String
                    Get
                        Return "Reopen a Year Confirmation"
                    End Get
                End Property
                Public Shared ReadOnly Property CloseYearConfirmation As String
                    Get
                        Return "Close a Year Confirmation"
                    End Get
                End Property

            End Class

            Public Class InformationalMessages
                ''' <summary>
                ''' Unlike MonthEndClose.MonthReopenSuccess, these texts have no placeholder, so
                ''' they can be shown without String.Format.
                ''' </summary>
                Public Shared ReadOnly Property ReopenYearSuccessfully As String
                    Get
                        Return "Year reopen successfully."
                    End Get
                End Property
                Public Shared ReadOnly Property CloseYearSuccessfully As String
                    Get
                        Return "Year closed successfully."
                    End Get
                End Property
                
            End Class

        End Class
    End Class
End Class
