''' <summary>
''' Duplicate search outcome where NotRun is zero, and Continue is bracketed because it is a
''' keyword.
''' </summary>
Public Enum DuplicateSearchResultStatus
    NotRun
    [Continue]
    OpenSelected
End Enum
