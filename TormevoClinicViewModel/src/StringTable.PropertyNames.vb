Partial Public Class StringTable

    ''' <summary>
    ''' Property names that screens validate and raise change notices for by name, so each value is
    ''' the exact name of the property it stands for.
    ''' </summary>
    Public Class PropertyNames
        Public Const CardNumber As String = "CardNumber"
        Public Const SelectedMember As String = "SelectedMember"
    End Class

    Partial Public Class Security
        Partial Public Class LoginValidationStatusMessage
            Public Shared ReadOnly Property SecurityQuestionValidationSuccessful As String
                Get
                    Return "Security Question Response is validated successfully."
                End Get
            End Property
        End Class
    End Class

End Class
