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
        BusinessUnit
        Region
        Vendor
        ParticipantServices
        ' Other names some screens use for the contexts above.
        NoLocationContext = None
        StateLocation = State
        StateWide = State
        Central = State
        State_Agency = StateAgency
        Local_Agency = LocalAgency
        LocalHealthAgency = LocalAgency
        Agency = LocalAgency
        ClinicLocation = Clinic
    End Enum
End Namespace
