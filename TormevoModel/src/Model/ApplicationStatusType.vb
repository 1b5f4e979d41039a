Namespace Tormevo.Model

    ''' <summary>
    ''' IDs of the application statuses (Application.ApplicationStatusID) the screens compare with.
    ''' </summary>
    Public Enum ApplicationStatusType
        Open = 1
        InEligible = 3
    End Enum

End Namespace
