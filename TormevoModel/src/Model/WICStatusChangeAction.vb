Namespace Tormevo.Model

    ''' <summary>
    ''' Why an individual's certification status is being reset (Individual.ResetCertificationStatus).
    ''' </summary>
    Public Enum WICStatusChangeAction
        LevelOfCareChange
        RemoveFromFamily
        NonCertifiableSystemDetermination
    End Enum

End Namespace
