Namespace Tormevo.Model
    ''' <summary>
    ''' Risk Factor record, as the view models read it.
    ''' </summary>
    Public Class RiskFactor
        Inherits ModelBase

        Public Property RiskFactorAssignmentTypeID As Integer
        Public Property RiskFactorAssignmentType As Lookup.RiskFactorAssignmentType
        Public Property RiskCode As RiskCode
        Public Property PriorityLevel As Lookup.PriorityLevel
        ''' <summary>Which of the assignment engine's categories the factor belongs to.</summary>
        Public Property RiskFactorCategory As RiskFactorCategory
        ''' <summary>When the system assigns the factor (see RiskFactorAssignmentEngine); Nothing when it never does.</summary>
        Public Property AssignmentThreshold As RiskFactorAssignmentThreshold
        ''' <summary>True for the factor that makes a pregnant woman presumptively eligible.</summary>
        Public Property IsPresumptive As Boolean
    End Class
End Namespace
