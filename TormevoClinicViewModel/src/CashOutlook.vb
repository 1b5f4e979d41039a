' Supplies the two prompts that ask for a missing entry on the cash outlook screen: the current
' cash balance and the forecast model choice. Both are Shared ReadOnly properties that return
' literals.
Partial Public Class StringTable
    Partial Public Class Finance
        ''' <summary>
        ''' Validation messages shown for cash outlook
        ''' </summary>
        Public Class CashOutlook

            Public Class ValidationErrorMessages

                Public Shared ReadOnly Property CashBalance As String
                    Get
                        Return "Please Enter the Current Cash Balance."
                    End Get
                End Property

                Public Shared ReadOnly Property SelectedForecastModel As String
                    Get
                        Return "Please Select a Forecast Model."
                    End Get
                End Property

            End Class
        End Class
    End Class
End Class
