Namespace Tormevo.Model
    ''' <summary>
    ''' SystemAlert values the view models compare against.
    ''' </summary>
    Public Enum SystemAlert
        ChangeEstimatedDeliveryDate
        DeleteParticipation
        UpdateCustomerDOB
        UpdateCertificationEndDate
        UpdateApplicantCategory
        UpdatePregnancyHistory
        GenderChangeExecuted
    End Enum
End Namespace
