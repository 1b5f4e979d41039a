' Supplies validation texts for the fiscal year and available funds inputs of year-end fund
' closing, plus information texts for empty results and a successful close, all as Shared ReadOnly
' properties returning literals.
Partial Public Class StringTable
    Partial Public Class Finance


        Public Class FundYearEndClosing
            Public Class ValidationErrorMessages
                Public Shared ReadOnly Property FiscalYearRequired As String
                    Get
                        Return "Fiscal Year is a required field."
                    End Get
                End Property
                Public Shared ReadOnly Property AvailableFundsRequired As String
                    Get
                        Return "Available Funds is a required field."
                    End Get
                End Property
            End Class

            Public Class InformationalMessages

                Public Shared ReadOnly Property NoClosedYear As String
                    Get
                        Return "No Years Closed."
                    End Get
                End Property
                Public Shared ReadOnly Property NoResultFound As String
                    Get
                        Return "No Results Found."
                    End Get
                End Property
                ''' <summary>
                ''' Needs String.Format with one argument naming the year: "The fiscal year" yields
                ''' "The fiscal year was closed successfully."
                ''' </summary>
                Public Shared ReadOnly Property YearClosedSuccessfully As String
                    Get
                        Return "{0} was closed successfully."
                    End Get
                End Property
            End Class


        End Class
    End Class
End Class
