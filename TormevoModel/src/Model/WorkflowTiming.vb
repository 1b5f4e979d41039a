Namespace Tormevo.Model
    ''' <summary>
    ''' Workflow Timing record, as the view models read it.
    ''' </summary>
    Public Class WorkflowTiming
        Public Property DateRange As Date
        Public Property Results As String
        Public Property DateShuffle As Date
        Public Property NavPageName As String
        Public Property NavPageStartDateTime As Date
        Public Property NavPageEndDateTime As Date
        Public Property FunctionExecutionCount As Integer
        Public Property WaitTimeBetweenFunctions As String
        Public Property FunctionExecutedByAppUser As AppUser
    End Class
End Namespace
