''' <summary>
''' Erratum is 1, Warning is 2 and Informational is 3; member order sets these numbers.
''' </summary>
Public Enum MessageType
    Erratum = 1
    ' CAB-1840 - moved to top
    Warning
    Informational
    ClearValidation
End Enum
