' Status message kinds in the Events namespace, with Informational as zero and Warning as one.
Namespace Events
    Public Enum StatusMessageTypeEnum
        Informational = 0
        Warning
    End Enum
End Namespace
