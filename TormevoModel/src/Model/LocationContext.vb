Namespace Tormevo.Model
    ''' <summary>
    ''' LocationContext values the view models compare against.
    ''' </summary>
    Public Enum LocationContext
        None
        State
        Local
        Clinic
        StateAgency
        LocalAgency
        StateLevelContext
        LocalAgencyLevelContext
        ClinicLevelContext
    End Enum
End Namespace
