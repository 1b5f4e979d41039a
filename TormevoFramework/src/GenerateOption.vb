''' <summary>
''' Two generation modes, valued 0 without repetition and 1 with.
''' </summary>
Public Enum GenerateOption
    WithoutRepetition = 0
    WithRepetition = 1

End Enum
