' Provides the validation and success texts for an FI override payment, where a reason, an amount
' and a set of food instruments must be chosen before saving. Unlike most classes here, it is
' nested straight under StringTable rather than Finance, so it is reached as
' StringTable.FIOverridePayment.
Partial Public Class StringTable
    Public Class FIOverridePayment

        Public Class ValidationErrorMessages
            Public Shared ReadOnly Property ReasonSelected As String
                Get
                    Return "Please select a reason."
                End Get
            End Property
            Public Shared ReadOnly Property Amount As String
                Get
                    Return "Please enter the amount."
                End Get
            End Property
            Public Shared ReadOnly Property FoodInstrumentSelection As String
                Get
                    Return "Please select the food instruments."
                End Get
            End Property
            ''' <summary>
            ''' The limit of 4 is written into the literal, so it does not change with any run-time
            ''' value.
            ''' </summary>
            Public Shared ReadOnly Property FoodInstrumentSelectionMaximum As String
                Get
                    Return "You can select a maximum of 4 food instruments to force pay."
                End Get
            End Property
        End Class
        Public Class InformationalMessages
            Public Shared ReadOnly Property OverridePaymentSuccess As String
                Get
                    Return "FI Override Payment Information was saved successfully."
                End Get
            End Property
        End Class

    End Class
End Class
