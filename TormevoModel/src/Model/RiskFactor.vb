Namespace Tormevo.Model
    ''' <summary>
    ''' Risk Factor record, as the view models read it.
    ''' </summary>
    Public Class RiskFactor
        Inherits ModelBase

        Public Property RiskFactorAssignmentTypeID As Integer
        Public Property RiskCode As RiskCode
        Public Property PriorityLevel As Lookup.PriorityLevel
        Public Property RiskFactorAssignmentType As Lookup.RiskFactorAssignmentType
    End Class
End Namespace
