Namespace Tormevo.Model

    ''' <summary>
    ''' Risk vocabulary kept in a module so that its names reach callers as Tormevo.Model.X without
    ''' hiding the screens' Lookup types of the same name.
    ''' </summary>
    Public Module RiskModule

        ''' <summary>
        ''' How a risk factor is assigned (RiskFactor.RiskFactorAssignmentTypeID): by the system, by
        ''' the CPA, by the system with a CPA override, or either way.
        ''' </summary>
        Public Enum RiskFactorAssignmentType
            System = 1
            CPA = 2
            Override = 3
            Both = 4
        End Enum

    End Module

End Namespace
