' Holds the task-management texts: a prompt to pick a target status, a save confirmation and a
' notice that an unmodified page has nothing to save. Each is returned unchanged by a Shared
' ReadOnly getter.
Partial Public Class StringTable
    Partial Public Class TaskMangement
        Partial Public Class ValidationErrorMessages
            Public Shared ReadOnly Property StatusChange As String
                Get
                    Return "Please select the status you want to change to."
                End Get
            End Property
            Public Shared ReadOnly Property SaveSuccess As String
                Get
                    ' The "(s)" wording lets one fixed text cover both single-task and multi-task
                    ' saves without a count argument.
                    Return "Task(s) was saved successfully."
                End Get
            End Property
            ''' <summary>
            ''' Page is not dirty and need to be saved
            ''' </summary>
            Public Shared ReadOnly Property PageNotDirtySaveMessage As String
                Get
                    Return "The page has not been modified and there is nothing to save."
                End Get
            End Property
        End Class

    End Class
End Class
