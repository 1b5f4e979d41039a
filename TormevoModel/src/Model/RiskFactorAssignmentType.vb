Namespace Tormevo.Model

    ''' <summary>
    ''' How a risk factor is assigned (RiskFactor.RiskFactorAssignmentTypeID): by the system, by the
    ''' CPA, by the system with a CPA override, or either way.
    ''' </summary>
    Public Enum RiskFactorAssignmentType
        System = 1
        CPA = 2
        Override = 3
        Both = 4
    End Enum

End Namespace
