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
    End Class
End Namespace
