''' <summary>
''' Two access levels, View as 1 and Update as 2, so the default zero value matches neither.
''' </summary>
Public Enum AccessLevelEnum
    View = 1
    Update
End Enum
