Namespace Tormevo.Model.Lookup
    ''' <summary>
    ''' PotentialEligibleTypeEnum values the view models compare against.
    ''' </summary>
    Public Enum PotentialEligibleTypeEnum
        State
        LocalAgency
        Clinic
        County
        ZipCode
        ZipPlusFour
        ZipCodeTabulationArea
        CensusTract
    End Enum
End Namespace
