' Provides one literal cancel-confirmation question, read as
' StringTable.Finance.Common.CancelMessage without creating an instance.
Partial Public Class StringTable
    Partial Public Class Finance
  Public Class Common
            Public Shared ReadOnly Property CancelMessage As String
                Get
                    Return "All the changes will be lost. Do you want to cancel?"
                End Get
            End Property

        End Class

    End Class
End Class
