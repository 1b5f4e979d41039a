' Supplies the message and caption for a delete-comment confirmation prompt, both as fixed
' literals returned by Shared ReadOnly getters.
Partial Public Class StringTable
    Partial Public Class ThreadedComments
        Partial Public Class MessageBoxPrompt
            Public Shared ReadOnly Property DeleteMessage As String
                Get
                    ' The {0} sits right after "comment", so String.Format(DeleteMessage, "s")
                    ' reads "...delete the comments?" and an empty-string argument gives the
                    ' singular form.
                    Return "Are you sure you want to delete the comment{0}?"
                End Get
            End Property
            Public Shared ReadOnly Property DeleteMessageTitle As String
                Get
                    Return "Delete?"
                End Get
            End Property
        End Class
    End Class
End Class
