' Ordered process stages, valued 0 to 99 with gaps between the stages.
Namespace Network.FileTransfer
Public Enum ProcessState

    Initializing = 0
    Initialized = 10

    PreProcessing = 20
    PreProcessed = 30

    Processing = 50
    Processed = 60

    PostProcessing = 90
    Complete = 99

End Enum
End Namespace
