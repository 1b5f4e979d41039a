Namespace Tormevo.Model

    ''' <summary>
    ''' IDs of the ways a risk factor is assigned (RiskFactor.RiskFactorAssignmentTypeID).
    ''' </summary>
    Public Enum RiskFactorAssignmentType
        System = 1
        CPA = 2
        Override = 3
        Both = 4
    End Enum

End Namespace
