' Holds the texts for closing and reopening months and years. There is one close-failure message,
' information texts for results and for rules that block a close or reopen, and prompt texts that
' pair each yes/no question with a dialog title. Each member is a Shared ReadOnly property
' returning a literal under StringTable.Finance.MonthEndClose. Two information texts carry a {0}
' placeholder and must be passed through String.Format with one argument before display.
Partial Public Class StringTable
    Partial Public Class Finance
        ''' <summary>
        ''' MonthEndClose Messages
        ''' </summary>
        Public Class MonthEndClose
            ''' <summary>
            ''' Validation Error Messages
            ''' </summary>
            Public Class ValidationErrorMessages
                ''' <summary>
                ''' Sits under ValidationErrorMessages but reports a failed month close rather than
                ''' a field error.
                ''' </summary>
                Public Shared ReadOnly Property SaveFail As String
                    Get
                        Return "Error occurred attempting to close the month."
                    End Get
                End Property
            End Class

            ''' <summary>
            ''' Information and error messages - primarily used as a confirmation on save.
            ''' </summary>
            Public Class InformationMessages
                Public Shared ReadOnly Property MonthCloseSuccess As String
                    Get
                        Return "Month was closed successfully."
                    End Get
                End Property
                ''' <summary>
                ''' Takes the name of the reopened month as its one argument: "March" gives "March
                ''' was reopened successfully." YearEndClose.InformationMessages.YearReopenSuccess
                ''' holds the same literal separately.
                ''' </summary>
                Public Shared ReadOnly Property MonthReopenSuccess As String
                    Get
                        Return "{0} was reopened successfully."
                    End Get
                End Property
                ''' <summary>
                ''' Closing a year requires every month of that fiscal year to be closed first, so a
                ''' single open month is enough to block it.
                ''' </summary>
                Public Shared ReadOnly Property AllMonthsMustBeClosed As String
                    Get
                        Return "All months need to be closed in this fiscal year before the year can be closed."
                    End Get
                End Property
                ''' <summary>
                ''' The 90-day wait is written into the text, so it does not follow any run-time
                ''' value.
                ''' </summary>
                Public Shared ReadOnly Property MonthCannotBeClosedUntil90Days As String
                    Get
                        Return "The month cannot be closed until 90 days after the end of the month."
                    End Get
                End Property
                ''' <summary>
                ''' Its {0} names what must be reopened first: "fiscal year" gives "The fiscal year
                ''' must be re-opened before this month can be re-opened."
                ''' </summary>
                Public Shared ReadOnly Property YearMustBeReopenedBeforeMonthReopen As String
                    Get
                        Return "The {0} must be re-opened before this month can be re-opened."
                    End Get
                End Property
            End Class

            Public Class PromptMessages
                ''' <summary>
                ''' The Alert texts are the questions and the Confirmation texts are the dialog
                ''' titles, paired per action. YearCloseAlert goes with YearCloseConfirmation, and
                ''' the same holds for year reopen, month close and month reopen.
                ''' </summary>
                Public Shared ReadOnly Property YearCloseAlert As String
                    Get
                        Return "Do you want to close this Year?"
                    End Get
                End Property
                Public Shared ReadOnly Property YearCloseConfirmation As String
                    Get
                        Return "Close A Year Confirmation"
                    End Get
                End Property
                Public Shared ReadOnly Property ReopenYearAlert As String
                    Get
                        Return "Do you want to reopen this Year?"
                    End Get
                End Property
                Public Shared ReadOnly Property ReopenYearConfirmation As String
                    Get
                        Return "Reopen a Year Confirmation"
                    End Get
                End Property
                Public Shared ReadOnly Property MonthCloseAlert As String
                    Get
                        Return "Do you want to close this month?"
                    End Get
                End Property
                Public Shared ReadOnly Property MonthCloseConfirmation As String
                    Get
                        Return "Close a Month Confirmation"
                    End Get
                End Property
                Public Shared ReadOnly Property ReopenMonthAlert As String
                    Get
                        Return "Do you want to reopen this Month?"
                    End Get
                End Property
                Public Shared ReadOnly Property ReopenMonthConfirmation As String
                    Get
                        Return "Reopen a Month Confirmation"
                    End Get
                End Property

            End Class
        End Class
    End Class
End Class
