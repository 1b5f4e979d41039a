' Holds the two validation texts for a sanction payment adjustment, a missing reason and a missing
' amount, as Shared ReadOnly properties returning literals under
' StringTable.Finance.SanctionPayment.
Partial Public Class StringTable
    Partial Public Class Finance

        Public Class SanctionPayment
            Public Class ValidationErrorMessages
                Public Shared ReadOnly Property SelectedAdjustmentReason As String
                    Get
                        Return "No adjustment reason selected."
                    End Get
                End Property
                Public Shared ReadOnly Property AdjustmentAmount As String
                    Get
                        Return "Adjustment amount is required."
                    End Get
                End Property
            End Class
        End Class
    End Class
End Class
