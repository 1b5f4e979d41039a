Namespace Tormevo.Model
    ''' <summary>
    ''' LocationContext values the view models compare against.
    ''' </summary>
    Public Enum LocationContext
        None
        State
        Local
        Clinic
        ' The level a user works at is one value under each of its names: the location screens set
        ' StateAgency/LocalAgency, the sign-in and the shell read State/Local.
        StateAgency = State
        LocalAgency = Local
        StateLevelContext = State
        LocalAgencyLevelContext = Local
        ClinicLevelContext = Clinic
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
        ' The contexts a signed-in user works in (AppUser.GetWorkLocation sets State, Local or Clinic), by the names the sign-in screens use.
        StateContext = State
        LocalAgencyContext = Local
        ClinicContext = Clinic
        SA = State
        LA = Local
        CL = Clinic
        StateAgencyLevel = State
        LocalAgencyLevel = Local
        ClinicLevel = Clinic
        Local_Office = Clinic
    End Enum
End Namespace
