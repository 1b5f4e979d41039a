Namespace Tormevo.Model.Lookup

    ''' <summary>
    ''' The area an algorithm is written for.
    ''' </summary>
    Public Class AlgorithmDomain
        Inherits LookupBase

        ''' <summary>
        ''' The domains the calculation screens ask for by name.
        ''' </summary>
        Public Enum Domain
            CaseloadCalculation = 1
            ClinicAssignment = 2
            Rebate = 3
            FORECAST_COMPONENT_REBATE = 4
        End Enum

    End Class

End Namespace
