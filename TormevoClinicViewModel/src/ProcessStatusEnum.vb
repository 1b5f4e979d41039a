''' <summary>
''' How a step of a file exchange ended. Zero is left for a step that was not evaluated.
''' </summary>
Public Enum ProcessStatusEnum
    NOT_YET_RUN = 1
    SUCCESSFUL = 2
    FAILED = 3
End Enum
