Namespace Tormevo.Model

    ''' <summary>
    ''' The state of one batch process step as the process pictures colour it.
    ''' </summary>
    Public Enum ProcessStatusEnum
        NOT_YET_RUN
        SUCCESSFUL
        FAILED
    End Enum

End Namespace
