''' <summary>
''' Three dispatcher states, valued 0 to 2: current thread, another thread, inaccessible.
''' </summary>
Public Enum DispatcherStates

    OnCurrentThread = 0
    OnAnotherThread = 1
    InAccessible = 2

End Enum
