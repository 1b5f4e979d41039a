Namespace Tormevo.Model
    ''' <summary>
    ''' The workflow a navigation dashboard belongs to (a dashboard group's DashboardTypeID).
    ''' </summary>
    Public Enum WorkflowTypeEnum
        ''' <summary>The finance dashboard.</summary>
        Finance = 2
    End Enum
End Namespace
