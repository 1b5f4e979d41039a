''' <summary>
''' Erratum is 1, Warning is 2 and Informational is 3; member order sets these numbers.
''' </summary>
Public Enum MessageType
    Erratum = 1
    ' Moved to top
    Warning
    Informational
    ClearValidation
End Enum
